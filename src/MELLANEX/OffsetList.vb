' Keeps at most one OffsetItem per ID, holding the move and scale factors for
' DiagramObject.ApplyOffset to apply to related items. Most Add overloads return an existing entry
' unchanged, so the first offset recorded for an ID wins. GetByID hands back a fresh empty item
' when an ID is unknown.
Imports System.Collections.Generic

Namespace MELLANEX
Class OffsetList
    Private ReadOnly _list As Dictionary(Of Integer, OffsetItem)

    Sub New()
        _list = New Dictionary(Of Integer, OffsetItem)
    End Sub

    ''' <summary>
    ''' Stored under the fixed key -1 and replaced on every call; its factors stay 0, so
    ''' DiagramObject.ApplyOffset given this item returns without moving the shape.
    ''' </summary>
    Public Function Add(ByVal left As Integer) As OffsetItem
        Dim offsetItem As New OffsetItem
        offsetItem.OffsetX = left
        If _list.ContainsKey(-1) Then
            _list(-1) = offsetItem
            Return offsetItem
        Else
            _list.Add(-1, offsetItem)
            Return offsetItem
        End If

    End Function

    ''' <summary>
    ''' The offsets are the shape's position minus the old rectangle's top-left corner, and the
    ''' factors are new size over old size, capped at 1.0 so items are only shrunk. For example, old
    ''' width 200 with shape width 100 gives 0.5, while shape width 300 gives 1.0.
    ''' </summary>
    Public Function Add(ByVal id As Integer, ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer, ByVal dgmObj As DiagramObject) As OffsetItem
        If _list.ContainsKey(id) Then
            Return _list(id)
        End If
        Dim offsetItem As New OffsetItem
        With offsetItem
            .OriginalX = left
            .OriginalY = top
            .OffsetX = dgmObj.Left - left
            .OffsetY = dgmObj.Top - top
            .FactorX = dgmObj.Width / (right - left)
            If .FactorX > 1.0 Then .FactorX = 1.0
            .FactorY = dgmObj.Height / (top - bottom)
            If .FactorY > 1.0 Then .FactorY = 1.0
        End With
        _list.Add(id, offsetItem)
        Return offsetItem
    End Function

    Public Function Add(ByVal id As Integer, ByVal baseOffset As OffsetItem) As OffsetItem
        If _list.ContainsKey(id) Then Return _list(id)
        ' A copy, so later changes to baseOffset do not reach the stored item.
        Dim offsetItem As New OffsetItem
        With offsetItem
            .OffsetX = baseOffset.OffsetX
            .OffsetY = baseOffset.OffsetY
            .FactorX = baseOffset.FactorX
            .FactorY = baseOffset.FactorY
            .OriginalX = baseOffset.OriginalX
            .OriginalY = baseOffset.OriginalY
        End With
        _list.Add(id, offsetItem)
        Return offsetItem
    End Function

    Public Function GetByID(ByVal id As Integer) As OffsetItem
        ' The fresh item is not stored and reports IsEmpty as True.
        If Not _list.ContainsKey(id) Then Return New OffsetItem
        Return _list.Item(id)
    End Function

    Public Sub DeleteIfExists(ByVal id As Integer)
        If _list.ContainsKey(id) Then
            _list.Remove(id)
        End If
    End Sub

End Class
End Namespace
