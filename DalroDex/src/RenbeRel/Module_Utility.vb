Imports DalroDex
Namespace Global.RenbeRel
Module Module_Utility

    ''' <summary>
    ''' Shows a MessageBox for two exact style values only. YesNo plus Information gives Yes/No
    ''' buttons, mapping Yes to Yes, Cancel to Cancel and anything else to No. Information alone
    ''' gives an OK button, mapping OK to Ok and anything else to Cancel. Any other style, including
    ''' an added default-button flag, shows nothing and returns the enum's default 0.
    ''' </summary>
    Function MsgBox(testo As String, stile As MsgBoxStyle) As MsgBoxResult
        Select Case stile
            Case CType(MsgBoxStyle.YesNo + MsgBoxStyle.Information + 0, MsgBoxStyle)
                Dim list As Windows.Forms.DialogResult
                list = MessageBox.Show(testo, df.sf(83622), MessageBoxButtons.YesNo,
                        MessageBoxIcon.Information)

                Select Case list
                    Case Windows.Forms.DialogResult.Yes
                        Return MsgBoxResult.Yes
                    Case Windows.Forms.DialogResult.Cancel
                        Return MsgBoxResult.Cancel
                    Case Else
                        Return MsgBoxResult.No
                End Select
            Case MsgBoxStyle.Information
                Dim risposta As Windows.Forms.DialogResult
                risposta = MessageBox.Show(testo, df.sf(83622), MessageBoxButtons.OK,
                        MessageBoxIcon.Information)
                If risposta = Windows.Forms.DialogResult.OK Then
                    Return MsgBoxResult.Ok
                Else
                    Return MsgBoxResult.Cancel
                End If
            Case Else
                'rispNone
        End Select

    End Function

End Module
End Namespace
