Imports System.Text

Namespace DiagramTools
''' <summary>
''' Container of AttributeItem
''' </summary>
Class KeyedEntryList
    Implements IEnumerable

#Region "Variables"

    Private ReadOnly _items As List(Of AttributeItem)

#End Region

#Region "Function"

#Region "1) Constructor"

    ''' <summary>
    ''' Create the list by parsing the given string
    ''' </summary>
    ''' <param name="as_this">string which defines the list</param>

    Public Sub New(ByVal as_this As String)
        _items = New List(Of AttributeItem)

        ' A string without "#" gives an empty list, so even a single entry must end with "#" to be
        ' read.
        If as_this.Length = 0 OrElse Not as_this.Contains("#") Then
            Return
        End If

        ' Every piece becomes an item, including the empty piece after a trailing "#".
        For Each buf As String In as_this.Split("#"c)
            _items.Add(New AttributeItem(buf))
        Next
    End Sub

#End Region

#Region "2) Public Functions"

    ''' <summary>
    ''' String representing the container
    ''' </summary>

    Public Overrides Function ToString() As String
        Dim buf As New StringBuilder
        For Each item As AttributeItem In _items
            ' Items with an empty Name are left out, so parsing and then ToString drops empty
            ' pieces.
            If item.Name = "" Then
                Continue For
            End If

            buf.Append(item.ToString)
        Next

        Return buf.ToString
    End Function

    ''' <summary>
    ''' Return the item corresponding to the name given
    ''' </summary>

    Public Function FindItem(ByVal as_this As String) As AttributeItem
        ' Returns the first item with that name, or Nothing when none matches.
        For Each item As AttributeItem In _items
            If item.Name = as_this Then
                Return item
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Remove the item corresponding to the name given
    ''' </summary>

    Public Sub RemoveItem(ByVal as_this As String)
        Dim index As Integer = _items.Count
        ' Only the first matching item is removed. Exit For also stops the loop before it indexes
        ' past the shortened list.
        For ind As Integer = 0 To index - 1
            Dim item As AttributeItem = _items(ind)
            If item.Name = as_this Then
                _items.RemoveAt(ind)
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Add an item
    ''' </summary>
    ''' <param name="infos">Item as text: Name:Target:Default:Options</param>
    ''' <returns>the created item</returns>
    Public Function AddItem(ByVal infos As String) As AttributeItem
        ' Parsing rules are those of AttributeItem: malformed text adds a nameless entry, and invalid
        ' characters throw before anything is added.
        Dim myAttribute = New AttributeItem(infos)
        _items.Add(myAttribute)
        Return myAttribute
    End Function

    ''' <summary>
    ''' Return the number of items of the container
    ''' </summary>
    ''' <param name="as_this">Target of the items</param>

    Public Function CountByTarget(Optional ByVal as_this As String = "") As Integer
        ' An empty target counts every item, so items whose Target is "" cannot be counted on
        ' their own.
        If as_this = "" Then
            Return _items.Count
        End If

        Dim count As Integer = 0
        For Each item As AttributeItem In _items
            If item.Target = as_this Then
                count += 1
            End If
        Next
        Return count
    End Function

#End Region

#Region "3) Public Function Of IEnumerable"
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _items.GetEnumerator
    End Function

#End Region

#End Region

End Class
End Namespace
