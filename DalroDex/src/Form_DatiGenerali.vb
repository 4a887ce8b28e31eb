''' <summary>
''' Edits the project's general data (Module_Dati.datiGenerali): designer, description, place and
''' date. OK writes them back and marks the project modified; closing otherwise leaves them as they were.
''' </summary>
Public Class Form_DatiGenerali
    Inherits Form

    Private ReadOnly TB_Progettista As New TextBox With {.Dock = DockStyle.Fill}
    Private ReadOnly TB_Descrizione As New TextBox With {.Dock = DockStyle.Fill}
    Private ReadOnly TB_Luogo As New TextBox With {.Dock = DockStyle.Fill}
    Private ReadOnly DTP_Data As New DateTimePicker With {.Format = DateTimePickerFormat.Short}
    Private WithEvents B_Ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}

    Public Sub New()
        Text = Lr(TAG_DatiGenerali, "Dati generali")
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(420, 160)
        Dim griglia As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .Padding = New Padding(8)}
        ' Labels get a fixed 100-pixel column, and the fields fill the rest of the width through
        ' their Fill docking.
        griglia.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 100))
        griglia.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        ' Each field is cast to Control so all four rows share one anonymous type. The two-column
        ' panel then places them row by row: label first, field second.
        For Each riga In {New With {.Testo = "Progettista", .Campo = CType(TB_Progettista, Control)}, New With {.Testo = "Descrizione", .Campo = CType(TB_Descrizione, Control)},
                          New With {.Testo = "Luogo", .Campo = CType(TB_Luogo, Control)}, New With {.Testo = "Data", .Campo = CType(DTP_Data, Control)}}
            griglia.Controls.Add(New Label With {.Text = riga.Testo, .AutoSize = True, .Anchor = AnchorStyles.Left})
            griglia.Controls.Add(riga.Campo)
        Next
        ' The empty label takes the first column, so OK lands under the fields in the second
        ' column.
        griglia.Controls.Add(New Label)
        griglia.Controls.Add(B_Ok)
        Controls.Add(griglia)
        AcceptButton = B_Ok
        With datiGenerali
            TB_Progettista.Text = .Progettista
            TB_Descrizione.Text = .Descrizione
            TB_Luogo.Text = .Luogo
            DTP_Data.Value = .Data
        End With
        TranslateForm(Me)
    End Sub

    ''' <summary>
    ''' This runs before the dialog closes through the button's DialogResult, so the values are
    ''' written first.
    ''' </summary>
    Private Sub B_Ok_Click(sender As Object, e As EventArgs) Handles B_Ok.Click
        With datiGenerali
            .Progettista = TB_Progettista.Text
            .Descrizione = TB_Descrizione.Text
            .Luogo = TB_Luogo.Text
            ' Only the date part is kept; the time of day the picker carries is dropped.
            .Data = DTP_Data.Value.Date
        End With
        ' The project is marked modified on every OK, even when no field changed.
        MdiForm1.gestoreFileCorrente.FileModificato = True
    End Sub

End Class
