' Passes an SQL string unchanged to the shared repository's Execute method.
Namespace MELLANEX
Friend Class SQLExecute

    Public Shared Sub Run(sql As String)
        g_repository.Execute(sql)

    End Sub
End Class
End Namespace
