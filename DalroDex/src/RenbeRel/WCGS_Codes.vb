Imports DalroDex
Imports System.Security.Cryptography
Imports System.Text


Namespace Global.RenbeRel
''' <summary>
''' Generates random passwords and decodes license keys whose last dash-separated group is a base-36
''' CRC-32 of the joined earlier groups. The RNG is created in the constructor and released by
''' Dispose, so GeneratePassword must not run after Dispose.
''' </summary>
Friend NotInheritable Class WCGS_Codes
    Implements IDisposable

    ' Constants for password generation
    Private Const passwordChars As String = "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ!?@#$^&*~"
    Private Const base36Chars As String = "0123456789abcdefghijklmnopqrstuvwxyz"
    Private rng As RandomNumberGenerator
    Public Property TokenLen As Integer

    ''' <summary>
    ''' Decoding table indexed by the first byte of each pair, built once in the constructor. The
    ''' expression uses floating division; for example, i = 2 gives 2 + 6 + 1 = 9, and i = 20 gives
    ''' 261 Mod 256 = 5.
    ''' </summary>
    Public lookupTable(0 To 255) As Byte
    Sub New()
        rng = RandomNumberGenerator.Create()
        For i = 0 To 255
            lookupTable(i) = (i * i / 2 + 3 * i + 1) Mod 256
        Next
        TokenLen = 6
    End Sub

    ''' <summary>
    ''' Dispose the RNG
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        rng.Dispose()
    End Sub

    ''' <summary>
    ''' Generates a random password
    ''' </summary>
    ''' <param name="length">Generated password length</param>
    Public Function GeneratePassword(length As Integer) As String
        ' A length of 0 yields an empty string.
        If length < 0 Then
            Throw New ArgumentOutOfRangeException(df.sf(83819))
        End If
        Dim sb As New StringBuilder(length)
        For i = 0 To length - 1
            ' NextInt returns an index in [0, Length), so any character of passwordChars can be
            ' picked.
            Dim index = NextInt(0, passwordChars.Length)
            sb.Append(passwordChars(index))
        Next
        GeneratePassword = sb.ToString()
    End Function

    ''' <summary>
    ''' Check license key validity and return original key
    ''' </summary>
    ''' <param name="licenseKey">License Key to be checked.</param>
    Public Function ValidateLicenseKey(licenseKey As String) As String
        If licenseKey Is Nothing Then
            Throw New ArgumentNullException(df.sf(97569))
        End If

        ' Without a dash, the single group is the checksum and the payload is empty, and the
        ' CRC-32 of an empty payload is 0.
        Dim parts = licenseKey.Split("-"c)
        Dim crcCode = parts.Last().ToLower()
        Dim keyStringCode = String.Join("", parts.Take(parts.Length - 1))
        ' The CRC is computed over the payload in its original case; only the checksum group is
        ' lower-cased before parsing. A mismatch throws InvalidOperationException.
        If Base36ToInt(crcCode) <> ComputeCRC32(keyStringCode) Then
            Throw New InvalidOperationException(df.sf(97683))
        End If

        Dim originalKey = ""
        ' Each payload character adds 5 bits, and the resulting bytes are read in pairs. A
        ' trailing odd byte is skipped by the Step 2 loop.
        Dim packed = UnpackBase36ToBytes(keyStringCode.ToLower())

        For i As Integer = 0 To packed.Length - 2 Step 2
            Dim enc_ch = packed(i)
            Dim enc_ch_diff = packed(i + 1)
            ' The second byte Xor the table entry for the first gives the character code minus 32,
            ' and decoded spaces are dropped. For example, the pair (2, 40) gives (40 Xor 9) + 32
            ' = 65, 'A'.
            Dim original_ch As Char = ChrW((enc_ch_diff Xor lookupTable(enc_ch)) + 32)
            If original_ch <> " "c Then
                originalKey += original_ch
            End If
        Next
        ValidateLicenseKey = originalKey
    End Function

    Public Function IsOldKeyFormat(activationCode As String) As Boolean
        ' True when the key splits into exactly four groups or every group is exactly five
        ' characters long.
        Return (activationCode.Split(df.sf(94723)).Length = 4) OrElse
            (activationCode.Split(df.sf(94723)).All(Function(t) t.Length = 5))


    End Function

    ''' <summary>
    ''' Decoded key content: Info is the text before the first '|'. Date and DateString are set only
    ''' when the next field is a valid eight-digit year-month-day value.
    ''' </summary>
    Public Class LicenseKeyInfo
        Public Property Info As String
        Public Property [Date] As DateTime?
        Public Property DateString As String
    End Class

    ''' <summary>
    ''' Check license key validity and return original key
    ''' </summary>
    ''' <param name="licenseKey">License Key to be checked.</param>
    Public Function ValidateLicenseKeyEx(licenseKey As String) As LicenseKeyInfo
        If licenseKey Is Nothing Then
            Throw New ArgumentNullException(df.sf(95039))
        End If

        ' Same checksum test and pair decoding as ValidateLicenseKey, followed by splitting the
        ' decoded text on '|'.
        Dim parts = licenseKey.Split("-"c)
        Dim crcCode = parts.Last().ToLower()
        Dim keyStringCode = String.Join("", parts.Take(parts.Length - 1))
        If Base36ToInt(crcCode) <> ComputeCRC32(keyStringCode) Then
            Throw New InvalidOperationException(df.sf(95231))
        End If

        Dim originalKey = ""
        Dim packed = UnpackBase36ToBytes(keyStringCode.ToLower())

        For i As Integer = 0 To packed.Length - 2 Step 2
            Dim enc_ch = packed(i)
            Dim enc_ch_diff = packed(i + 1)
            Dim original_ch As Char = ChrW((enc_ch_diff Xor lookupTable(enc_ch)) + 32)
            If original_ch <> " "c Then
                originalKey += original_ch
            End If
        Next

        Dim splittedInfo = originalKey.Split("|"c)
        Dim result As New LicenseKeyInfo() With {
            .Info = splittedInfo(0)
        }
        ' The field is read as four digits of year, two of month and two of day. Non-digit
        ' characters make Integer.Parse throw FormatException to the caller.
        If splittedInfo.Length > 1 AndAlso splittedInfo(1).Length = 8 Then
            Dim dt As String = splittedInfo(1)
            Dim year = Integer.Parse(dt.Substring(0, 4))
            Dim month = Integer.Parse(dt.Substring(4, 2))
            Dim day = Integer.Parse(dt.Substring(6, 2))
            ' An impossible date such as month 13 throws ArgumentOutOfRangeException. It is
            ' caught, leaving Date and DateString as Nothing.
            Try
                result.Date = New DateTime(year, month, day)
                result.DateString = dt
            Catch ex As ArgumentOutOfRangeException
            End Try

        End If

        Return result
    End Function

    ''' <summary>
    ''' Unpack a Base36 string into bytes
    ''' – Each character contributes 5 bits
    ''' </summary>
    ''' <param name="str">Base36 string in lower case characters</param>
    ''' <returns>A byte array</returns>
    Private Shared Function UnpackBase36ToBytes(ByVal str As String) As Byte()
        ' Bits are consumed most significant first, so 8 characters give 40 bits and thus 5 bytes.
        ' Bits left over after the last full byte are dropped. Only the low bitsLen bits of the
        ' buffer are needed, so older bits shifted off the top of the UInt32 are not missed.
        Dim data As New List(Of Byte)()
        Dim buffer As UInt32 = 0
        Dim bitsLen As Integer = 0

        ' Fill the buffer until at least 8 bits are loaded
        For Each value In str
            ' One character gives 0 to 35; anything outside lower-case 0-9 and a-z throws.
            Dim intValue As UInt32 = Base36ToInt(CStr(value))
            buffer = (buffer << 5) Or intValue
            bitsLen += 5
            ' Extract bytes from the buffer
            While bitsLen >= 8
                bitsLen -= 8
                Dim b As Byte = CByte(buffer >> bitsLen And &HFF)
                ' Add byte to the result
                data.Add(b)
            End While
        Next

        Return data.ToArray()
    End Function

    ''' <summary>
    ''' Horner evaluation in base 36 over lower-case digits; for example, "1z" gives 1*36 + 35 = 71.
    ''' An empty string gives 0, and any other character throws ArgumentException.
    ''' </summary>
    Private Shared Function Base36ToInt(input As String) As UInteger
        Dim result As UInteger = 0
        For Each c As Char In input
            result *= 36
            If c >= "0"c AndAlso c <= "9"c Then
                result += CUInt(AscW(c) - AscW("0"c))
            ElseIf c >= "a"c AndAlso c <= "z"c Then
                result += CUInt(AscW(c) - AscW("a"c) + 10)
            Else
                Throw New ArgumentException(df.sf(94289))
            End If
        Next
        Base36ToInt = result
    End Function

    ''' <summary>
    ''' Standard reflected CRC-32 with polynomial EDB88320, initial value FFFFFFFF and a final
    ''' inversion; the 256-entry table is rebuilt on every call. Text goes through ASCII encoding,
    ''' so any non-ASCII character counts as '?'.
    ''' </summary>
    Private Shared Function ComputeCRC32(keyString As String) As UInteger
        ' Initialize table
        Dim crcTable(0 To 255) As UInteger
        For i As UInteger = 0 To 255
            Dim crc As UInteger = i
            For j As Integer = 0 To 7
                If (crc And 1UL) = 1UL Then
                    crc = (crc >> 1) Xor &HEDB88320UL
                Else
                    crc = crc >> 1
                End If
            Next
            crcTable(i) = crc
        Next

        ' Compute CRC32
        Dim crcValue As UInteger = &HFFFFFFFFUL
        Dim bytes As Byte() = Encoding.ASCII.GetBytes(keyString)
        For Each byteValue As Byte In bytes
            crcValue = crcTable((crcValue Xor byteValue) And &HFFUL) Xor (crcValue >> 8)
        Next

        Return Not crcValue
    End Function

    ''' <summary>
    ''' Returns a value in [min, max) from a new Random built on each call and seeded with four
    ''' non-zero random bytes.
    ''' </summary>
    Private Function NextInt(min As Integer, max As Integer) As Integer
        Dim buffer(0 To 3) As Byte
        rng.GetNonZeroBytes(buffer)
        Dim seed = BitConverter.ToInt32(buffer, 0)
        Dim random As New Random(seed)
        NextInt = random.Next(min, max)
    End Function
End Class
End Namespace
