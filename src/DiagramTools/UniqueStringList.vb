' Keeps strings in insertion order without duplicates, compared by exact string equality, and
' joins them with commas for display.
Imports System.Collections
Imports System.Collections.Generic

Namespace DiagramTools
Friend Class UniqueStringList
    Implements IEnumerable

    Private ReadOnly _items As List(Of String)

    Public Sub New()
        _items = New List(Of String)
    End Sub

    Public Sub Add(ByVal id As String)

        ' VB compares Nothing as equal to an empty string, so both Nothing and "" are ignored.
        If id = "" Then Exit Sub

        If Contains(id) Then
            Exit Sub
        End If
        _items.Add(id)
    End Sub

    Public Function Contains(ByVal id As String) As Boolean
        Return _items.Contains(id)
    End Function

    Public Function Count() As Integer
        Return _items.Count
    End Function

    Public Overrides Function ToString() As String
        Dim value As String = ""
        For Each id As String In _items
            value += String.Format("{0},", id)
        Next

        ' Drops the trailing comma, e.g. a and b give "a,b"; an empty list gives an empty string.
        Return value.Trim(","c)
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _items.GetEnumerator()
    End Function
End Class
End Namespace
