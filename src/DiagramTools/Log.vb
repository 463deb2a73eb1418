Namespace DiagramTools
Friend Class Log

	''' <summary>
	''' Does nothing when ShowOutputWindow is off; otherwise creates, shows and clears the MELLANEX tab.
	''' </summary>
	Public Shared Sub PrepareOutput()
		If Not AppState.Project.ShowOutputWindow Then Exit Sub
		AppState.Repository.CreateOutputTab("MELLANEX")
		AppState.Repository.EnsureOutputVisible("MELLANEX")
		AppState.Repository.ClearOutput("MELLANEX")
	End Sub

	''' <summary>
	''' The same option gates every write to the MELLANEX tab.
	''' </summary>
	Public Shared Sub WriteLog(message As String, Optional level As Integer = 0)
		If Not AppState.Project.ShowOutputWindow Then Exit Sub
		AppState.Repository.WriteOutput("MELLANEX", message, level)
	End Sub

End Class
End Namespace
