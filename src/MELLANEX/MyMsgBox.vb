' Shows the add-in's message boxes under one shared title. Show and ShowError also copy the
' message to the output window, while Question writes nothing there and returns True only when Yes
' is clicked.
Namespace MELLANEX
Friend Class MyMsgBox
    Public Shared Sub Show(message As String)
        MsgBox(message, MsgBoxStyle.Information Or MsgBoxStyle.OkOnly,
            My.Resources.TITLE_MELLANEX_ADDIN)
        OutputWindow.PrintToOutputWindow(message, 0)
    End Sub

    Public Shared Sub ShowError(message As String)
        MsgBox(message, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly,
            My.Resources.TITLE_MELLANEX_ADDIN)
        OutputWindow.PrintToOutputWindow(message, 0)
    End Sub

    Public Shared Function Question(message As String) As Boolean
        Return MsgBox(message, MsgBoxStyle.Question Or MsgBoxStyle.YesNo,
            My.Resources.TITLE_MELLANEX_ADDIN) = MsgBoxResult.Yes
    End Function

End Class
End Namespace
