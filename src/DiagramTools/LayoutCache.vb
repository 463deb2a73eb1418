Namespace DiagramTools
''' <summary>
''' Objekt, das die Layoutdaten aller zu exportierenden Elemente aufnimmt.
''' </summary>
Friend Class LayoutCache
    ''' <summary>
    ''' Keyed by element ID, with at most one node per key. Key -1 holds the entry set by
    ''' SetCurrent.
    ''' </summary>
    Private ReadOnly _nodes As Dictionary(Of Integer, LayoutNode)

    Public Sub New()
        _nodes = New Dictionary(Of Integer, LayoutNode)
    End Sub
    ''' <summary>
    ''' Aktuellen Eintrag (Schlüssel -1) mit X-Offset setzen
    ''' </summary>
    ''' <param name="offsetX">X-Offset vom Type Integer</param>
    ''' <returns>der gesetzte LayoutNode</returns>
    Public Function SetCurrent(ByVal offsetX As Integer) As LayoutNode
        Dim node As New LayoutNode
        node.OffsetX = offsetX
        ' Replaces any earlier -1 entry with a fresh node that has only OffsetX set.
        If _nodes.ContainsKey(-1) Then
            _nodes(-1) = node
            Return node
        End If
        _nodes.Add(-1, node)
        Return node
    End Function

    ''' <summary>
    ''' Hinzufügen LayoutNode mit Parameter
    ''' </summary>
    ''' <param name="elementID">Element-ID vom Type Integer (Objekt ID)</param>
    ''' <param name="left">X-Position vom Type Integer</param>
    ''' <param name="top">Y-Position vom Type Integer</param>
    ''' <param name="right">rechte Kante vom Type Integer</param>
    ''' <param name="bottom">untere Kante vom Type Integer</param>
    ''' <param name="diagramm">Diagramm-Objekt</param>
    ''' <returns>Object vom Type LayoutNode</returns>
    Public Function Create(ByVal elementID As Integer, ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer, ByVal diagramm As DiagramObjectData) As LayoutNode
        Dim node As New LayoutNode

        ' The first node stored for an ID wins. Later calls return it and ignore the new geometry.
        If _nodes.ContainsKey(elementID) Then
            Return _nodes.Item(elementID)
        Else
            With node
                .X = left
                .Y = top
                ' Offset from the element position to the diagram object, e.g. diagram Left 150
                ' and left 100 give OffsetX 50.
                .OffsetX = diagramm.Left - left
                .OffsetY = diagramm.Top - top
                ' Capped at 1, so the factor only shrinks, e.g. Width 200 over a span of 400 gives
                ' 0.5, and Width 500 gives 1. Equal edges give Infinity, which the cap turns into
                ' 1 when Width is positive.
                .ScaleX = CDbl(diagramm.Width) / (right - left)
                If .ScaleX > 1 Then
                    .ScaleX = 1
                End If
                ' Uses top minus bottom, so top must be the larger value for a positive factor.
                .ScaleY = CDbl(diagramm.Height) / (top - bottom)
                If .ScaleY > 1 Then
                    .ScaleY = 1
                End If
            End With
            _nodes.Add(elementID, node)
            Return node
        End If
    End Function
    ''' <summary>
    ''' Hinzufügen einer Kopie eines LayoutNode
    ''' </summary>
    ''' <param name="elementID">Element-ID vom Type Integer (Objekt ID)</param>
    ''' <param name="elem">Daten-Objekt LayoutNode</param>
    ''' <returns>Das hinzugefügte Daten-Objekt</returns>
    Public Function Clone(elementID As Integer, elem As LayoutNode) As LayoutNode

        ' An existing entry is kept and elem is not copied. A new entry copies the field values,
        ' so later changes to elem do not reach it.
        If _nodes.ContainsKey(elementID) Then
            Return _nodes.Item(elementID)
        Else
            Dim node As New LayoutNode
            With node
                .OffsetX = elem.OffsetX
                .OffsetY = elem.OffsetY
                .ScaleX = elem.ScaleX
                .ScaleY = elem.ScaleY
                .X = elem.X
                .Y = elem.Y
            End With
            _nodes.Add(elementID, node)
            Return node

        End If
    End Function
    ''' <summary>
    ''' Daten-Objekt LayoutNode zurückgeben
    ''' </summary>
    ''' <param name="elementID">Element-ID vom Type Integer (Objekt ID)</param>
    ''' <returns>Daten-Objekt LayoutNode</returns>
    Public Function [Get](elementID As Integer) As LayoutNode
        ' An unknown ID yields a new empty node that is not stored, so changes to it are lost.
        If Not _nodes.ContainsKey(elementID) Then
            Return New LayoutNode
        Else
            Return _nodes.Item(elementID)
        End If
    End Function
    ''' <summary>
    ''' Daten-Objekt LayoutNode aus der Liste entfernen
    ''' </summary>
    ''' <param name="elementID">Element-ID vom Type Integer (Objekt ID)</param>
    Public Sub Remove(ByVal elementID As Integer)

        ' Removing an unknown ID does nothing.
        If Not _nodes.ContainsKey(elementID) Then
            Exit Sub
        Else
            _nodes.Remove(elementID)
        End If


    End Sub
End Class
End Namespace
