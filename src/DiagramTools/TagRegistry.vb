' Entries live in a dictionary keyed by name, which the indexer, Contains, AddIfMissing, Remove
' and UpdateTag read and change directly. Load clears that dictionary and rebuilds it from the
' "#"-separated string, while ToString and GetKeysString write its current contents back out as
' strings. The constructor must run Load before any lookup, because the dictionary starts out
' empty.
Imports System.Drawing

Namespace DiagramTools
''' <summary>
''' Named entries kept as one string of "name=color=idprefix#" items. Load reads this form and
''' ToString writes it back.
''' </summary>
Friend Class TagRegistry

#Region "Component Fields & Server Variables..."

    Private ReadOnly _entries As Dictionary(Of String, NamedEntry)

    Default Public Property Item(ByVal key As String) As NamedEntry
        Get
            ' A blank key returns Nothing without a lookup, but a non-blank key that is not stored
            ' throws from the dictionary.
            If key = "" Then Return Nothing
            Return _entries.Item(key)
        End Get
        Set(ByVal value As NamedEntry)
            ' Writes with a blank key are dropped silently.
            If key = "" Then Exit Property
            _entries.Item(key) = value
        End Set
    End Property

#End Region

#Region "Constructor..."

    Public Sub New(key As String)
        _entries = New Dictionary(Of String, NamedEntry)
        ' A blank or whitespace-only string falls back to the default group resource.
        If key.Trim = "" Then key = My.Resources.StringDefaultReqGroup
        Load(key)
    End Sub

#End Region

#Region "Properties..."

    Public Overrides Function ToString() As String
        Dim result As String = ""
        For Each v As NamedEntry In _entries.Values
            result &= $"{v.Name}={v.Color}={v.IdPrefix}#"
        Next
        Return result
    End Function

    Public Sub Load(key As String)
        _entries.Clear()
        For Each item As String In key.Split("#"c)
            ' Empty items, such as the one after the trailing "#", and items with no "=" are
            ' skipped.
            If item.Trim = "" Or Not item.Contains("=") Then Continue For
            Dim itemParts() = item.Trim.Split("="c)
            Dim entryName = itemParts(0)
            Dim entry As New NamedEntry(entryName)
            entry.Color.Parse(itemParts(1))
            entry.IdPrefix = itemParts(2)
            ' A repeated name in the string makes Add throw.
            _entries.Add(entryName, entry)
        Next
    End Sub

#End Region

#Region "Public Functions & Methods..."

    Public Function GetKeysString() As String
        Dim akeys As String = ""
        For Each ky As String In _entries.Keys
            ' Each key is followed by ";", so keys A and B give "A;B;".
            akeys &= $"{ky};"
        Next
        Return akeys
    End Function

    Public Function Contains(key As String) As Boolean
        Return _entries.ContainsKey(key)
    End Function


    Public Sub AddIfMissing(key As String)
        ' An existing entry keeps its color and prefix.
        If _entries.ContainsKey(key) Then Exit Sub
        Dim v As New NamedEntry(key)
        _entries.Add(key, v)
    End Sub

    Public Sub Remove(key As String)
        If Not _entries.ContainsKey(key) Then Exit Sub
        _entries.Remove(key)
    End Sub

    Public Sub UpdateTag(key As String, color As Color, idPrefix As String)
        ' An unknown key is ignored and not added.
        If Not _entries.ContainsKey(key) Then Exit Sub
        With _entries.Item(key)
            .Color = color
            .IdPrefix = idPrefix
        End With
    End Sub

#End Region

End Class
End Namespace
