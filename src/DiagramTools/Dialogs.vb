' Shows modal message boxes titled with the add-in name from resources. Info and warning messages
' are also written to Log at level 0, while ConfirmYesNo only reports whether Yes was chosen.
Namespace DiagramTools
Friend Class Dialogs

    Public Shared Sub ShowInfo(ac_message As String)
        MsgBox(ac_message, vbInformation, My.Resources.Resources.TitleMellanexAddin)

        Call Log.WriteLog(ac_message, 0)
    End Sub

    Public Shared Sub ShowWarning(ac_message As String)
        MsgBox(ac_message, vbExclamation, My.Resources.Resources.TitleMellanexAddin)

        Call Log.WriteLog(ac_message, 0)
    End Sub

    Public Shared Function ConfirmYesNo(ac_message As String) As Boolean
        Return MsgBox(ac_message, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, My.Resources.Resources.TitleMellanexAddin) = MsgBoxResult.Yes
    End Function


End Class
End Namespace
