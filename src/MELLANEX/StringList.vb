' Keeps an ordered list of distinct, non-empty strings and renders them as comma-joined text;
' adding an empty or repeated value does nothing.
Namespace MELLANEX
Friend Class StringList
    Implements IEnumerable
    Private ReadOnly _list As List(Of String)

    Public Sub New()
        _list = New List(Of String)
    End Sub

    Public Sub Add(value As String)
        If value = "" Then
            Return
        End If

        If Contains(value) Then
            Return
        End If

        _list.Add(value)
    End Sub

    Public Function Contains(value As String) As Boolean
        Return _list.Contains(value)
    End Function

    Public Function Count() As Integer
        Return _list.Count
    End Function

    Public Overrides Function ToString() As String
        Dim onReturn As String = ""
        For Each value As String In _list
            onReturn += String.Format("{0},", value)
        Next

        ' Commas at either end are trimmed, so "a" and "b" give "a,b" and an empty list gives an
        ' empty string.
        Return onReturn.Trim(","c)
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _list.GetEnumerator()
    End Function

End Class
End Namespace
