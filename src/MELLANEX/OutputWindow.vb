' Writes messages to the MELLANEX output tab, doing nothing when ShowOutputWindow is off;
' EnsureVisible creates, shows and clears the tab before writing.
Namespace MELLANEX
Class OutputWindow

    Shared Sub EnsureVisible()
        If Not g_option.ShowOutputWindow Then Exit Sub
        g_repository.CreateOutputTab("MELLANEX")
        g_repository.EnsureOutputVisible("MELLANEX")
        g_repository.ClearOutput("MELLANEX")
    End Sub

    Shared Sub PrintToOutputWindow(text As String, Optional id As Integer = 0)
        If Not g_option.ShowOutputWindow Then Exit Sub
        g_repository.WriteOutput("MELLANEX", text, id)
    End Sub

End Class
End Namespace
