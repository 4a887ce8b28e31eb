''' <summary>
''' Holds general project data; the constructor starts every string empty and the date at today, so
''' no property begins as Nothing.
''' </summary>
Public Class Settaggi_DatiGeneraliProgetto
    Public Property Progettista As String
    Sub New()
        Progettista = ""
        Descrizione = ""
        Luogo = ""
        Data = Date.Today
    End Sub
    Public Property Luogo As String
    Public Property Data As Date
    Public Property Descrizione As String
        Get
            Return _descrizione
        End Get
        Set(value As String)
            ' Each platform newline sequence becomes a space, so the stored description stays on a
            ' single line.
            If value.Contains(Environment.NewLine) Then
                value = value.Replace(Environment.NewLine, " ")
            End If
            _descrizione = value
        End Set
    End Property
    Private _descrizione As String
End Class
