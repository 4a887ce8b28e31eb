' Stands in for the translation library (namespace Geostru.Translation), written from DalroDex's callers (the Lr calls,
' Module_Utility's translateForm and language choice), not from the library: no language files here, so each
' id gives the Italian text the program supplies with it (as fallback text or as the Text of a control whose Tag is
' the id), else the id itself. Also the Integer.Lr extension.
Namespace Geostru.Translation

    Public Class ClassTranslate
        Private Shared istanza As ClassTranslate
        Private ReadOnly testi As New Dictionary(Of String, String)
        ' The chosen language is kept in the user's settings folder, so that it holds after the restart that applies it.
        Private Shared ReadOnly FileLingua As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "DalroDex", "Lingua.txt")
        Private lingua As String = If(IO.File.Exists(FileLingua), IO.File.ReadAllText(FileLingua).Trim(), "Italiano")

        Public Property CurrentLanguage As String
            Get
                Return lingua
            End Get
            Set(value As String)
                lingua = value
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(FileLingua))
                IO.File.WriteAllText(FileLingua, value)
            End Set
        End Property

        Public Shared Function Translate() As ClassTranslate
            If istanza Is Nothing Then istanza = New ClassTranslate
            Return istanza
        End Function

        ''' <summary>The fallback text, remembered for the id; with none, the text last given with the id, or the id.</summary>
        Public Function Lr(id As Object, Optional testo As String = "") As String
            Dim k As String = If(CStr(id), "")
            SyncLock testi
                If Not String.IsNullOrEmpty(testo) Then
                    testi(k) = testo
                    Return testo
                End If
                Dim t As String = Nothing
                Return If(testi.TryGetValue(k, t), t, k)
            End SyncLock
        End Function

        ''' <summary>Texts stay as designed (Italian); each control with a numeric Tag lends its Text to that id.</summary>
        Public Sub translateForm(f As Form)
            Registra(f)
        End Sub

        Private Sub Registra(c As Control)
            If c.Tag IsNot Nothing AndAlso IsNumeric(c.Tag) AndAlso c.Text <> "" Then Lr(c.Tag, c.Text)
            For Each figlio As Control In c.Controls
                Registra(figlio)
            Next
        End Sub

        Public Sub showFormSelectLanguage()
            Using f As New Form With {.Text = "Lingua", .FormBorderStyle = FormBorderStyle.FixedDialog, .StartPosition = FormStartPosition.CenterParent,
                                      .ClientSize = New Size(220, 72), .MinimizeBox = False, .MaximizeBox = False, .ShowInTaskbar = False}
                Dim cb As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(10, 10), .Width = 200}
                cb.Items.AddRange({"Italiano", "Inglese", "Spagnolo", "Portoghese"})
                cb.SelectedItem = CurrentLanguage
                Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(135, 40)}
                f.Controls.AddRange({cb, ok})
                f.AcceptButton = ok
                If f.ShowDialog() = DialogResult.OK AndAlso cb.SelectedItem IsNot Nothing Then CurrentLanguage = CStr(cb.SelectedItem)
            End Using
        End Sub
    End Class

End Namespace

''' <summary>Integer.Lr: the text of a translation id (global, as the callers import nothing for it).</summary>
Public Module TranslationExtensions
    <System.Runtime.CompilerServices.Extension>
    Public Function Lr(id As Integer) As String
        Return Geostru.Translation.ClassTranslate.Translate().Lr(id)
    End Function
End Module
