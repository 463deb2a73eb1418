' Passes raw SQL text straight to the repository's Execute call.
Namespace DiagramTools
Friend Class Database

	Public Shared Sub ExecuteSql(sql As String)
		AppState.Repository.Execute(sql)
	End Sub

End Class
End Namespace
