''' <summary>
''' Lists the keyboard shortcuts of the drawing tab and of the results tab: key and command, the
''' command named by its ribbon id through Lr.
''' </summary>
Public Class Form_Shortcut
    Inherits Form

    Public Sub New(shortcutDisegno As Dictionary(Of Keys, Integer), shortcutPlotRisultati As Dictionary(Of Keys, Integer))
        Text = Lr(TAG_Shortcut, "Shortcut")
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(420, 460)
        Dim lista As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True}
        lista.Columns.Add(Lr("Tasto", "Tasto"), 130)
        lista.Columns.Add(Lr("Comando", "Comando"), 260)
        Dim tasti As New KeysConverter
        For Each tabella In {New With {.Nome = Lr("Disegno", "Disegno"), .Voci = shortcutDisegno}, New With {.Nome = Lr(TAG_PlotRisultati, "Risultati"), .Voci = shortcutPlotRisultati}}
            Dim gruppo = lista.Groups.Add(tabella.Nome, tabella.Nome)
            For Each voce In tabella.Voci
                lista.Items.Add(New ListViewItem({tasti.ConvertToString(voce.Key), Lr(voce.Value)}, gruppo))
            Next
        Next
        Controls.Add(lista)
    End Sub

End Class
