' Stands in for the modelling host's API (namespace EA) over a SQLite model file: the host's
' collection. Each access re-reads its rows from the model file, except that after
' DeleteAt(index, False) the collection keeps its indices until Refresh is called.
Namespace EA

    Public Class Collection
        Implements IEnumerable

        Private ReadOnly _load As Func(Of IEnumerable(Of Object))
        Private ReadOnly _add As Func(Of String, String, Object)
        Private ReadOnly _delete As Action(Of Object)
        Private _items As List(Of Object)
        Private _hold As Boolean

        Friend Sub New(load As Func(Of IEnumerable(Of Object)), add As Func(Of String, String, Object), delete As Action(Of Object))
            _load = load
            _add = add
            _delete = delete
        End Sub

        Private Function Items() As List(Of Object)
            If _items Is Nothing OrElse Not _hold Then _items = _load().ToList()
            Return _items
        End Function

        Public ReadOnly Property Count As Short
            Get
                Return CShort(Items().Count)
            End Get
        End Property

        Public Function GetAt(index As Short) As Object
            Return Items()(index)
        End Function

        ''' <summary>A new object that is not saved; its Update writes it.</summary>
        Public Function AddNew(name As String, type As String) As Object
            If _add Is Nothing Then Throw New NotSupportedException("This collection takes no new items.")
            Return _add(name, type)
        End Function

        ''' <summary>An index outside the collection deletes nothing.</summary>
        Public Sub DeleteAt(index As Short, refresh As Boolean)
            If _delete Is Nothing Then Throw New NotSupportedException("This collection deletes no items.")
            Dim list As List(Of Object) = Items()
            If index >= 0 AndAlso index < list.Count Then _delete(list(index))
            _hold = Not refresh
        End Sub

        ''' <summary>The first item with this name, else Nothing.</summary>
        Public Function GetByName(name As String) As Object
            For Each item As Object In Items()
                If item.Name = name Then Return item
            Next
            Return Nothing
        End Function

        Public Sub Refresh()
            _hold = False
            _items = Nothing
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items().GetEnumerator()
        End Function
    End Class

End Namespace
