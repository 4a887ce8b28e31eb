''' <summary>
''' Converts a hexadecimal string to an Integer, returning 0 if conversion fails.
''' </summary>
Module UtilityDisegnoRisultati
    Function HextoDecimal(ByRef hexstring As String) As Integer

        Try
            HextoDecimal = CInt("&H" & hexstring)

        Catch ex As Exception
            HextoDecimal = 0
        End Try

    End Function
End Module
