Namespace MELLANEX
''' <summary>
''' Raises an element's ASIL from its children and carries the result up to its parents. Each
''' element is handled at most once per run.
''' </summary>
Class DetermineASIL

    Private _updatedElementIDList As IDList

    Public Sub UpdateElementASIL(ByRef elem As EA.Element)
        _updatedElementIDList = New IDList
        UpdateASIL(elem, New ASIL, 0, False)
    End Sub

    Public Sub UpdateDiagramASIL(ByRef dgm As Diagram)
        If Not dgm.IsValid Then Exit Sub
        ' Elements are handled in descending diagram sequence. An element already refreshed as a
        ' descendant is skipped when its own turn comes.
        Dim query = String.Format("SELECT o.Object_ID FROM t_object o, t_diagramobjects d WHERE o.Object_ID = d.Object_ID AND ((o.Object_Type = 'Class' AND o.Stereotype LIKE '%Element') OR (o.Object_Type = 'Object' AND o.Stereotype LIKE '%ElementInstance')) AND d.Diagram_ID = {0} ORDER BY d.Sequence DESC", dgm.ID)
        Dim ds As New SQLQuery(query)
        If ds.IsEmpty Then Exit Sub
        _updatedElementIDList = New IDList
        For Each item As Xml.XmlNode In ds
            Dim elem = MyGetElementByID(CInt(item.Item("Object_ID").InnerText))
            If elem.Locked Then
                Continue For
            End If
            UpdateASIL(elem, New ASIL, 0, True)
        Next
    End Sub

    ''' <summary>
    ''' Ruft sich rekursiv auf!
    ''' </summary>
    ''' UpdateASIL setzt den ASIL einen Elements auf den höchsten Wert.
    ''' UpdateASIL kann ein Element angeheftet werden, welcher aber ignoriert wird.
    ''' 
    ''' <param name="elem">Das zu untersuchende Element</param>
    ''' <param name="childASIL">Kind element in rekrusiven Aufruf</param>
    ''' <param name="childElementID">Kind element in rekrusiven Aufruf</param>
    ''' <param name="updateChildren">Flag, die angibt, ob Kind Elemente auch aktualisiert werden sollen</param>
    ''' <remarks> </remarks>
    Private Sub UpdateASIL(ByRef elem As EA.Element, childASIL As ASIL, childElementID As Integer, updateChildren As Boolean)
        ' Besides repeats, this also stops the walk from looping when parent links form a cycle.
        If _updatedElementIDList.Contains(elem.ElementID) Then
            ' Element wurde bereits aktualisert
            Exit Sub
        End If
        Dim updateASILElement As ASIL = ReturnMyASIL(elem)
        Dim calculateASIL As ASIL = GetBestASIL(elem, childElementID, updateChildren)
        ' For an MELLANEX element with no children, the passed child ASIL is taken even when it is
        ' lower.
        If childASIL > calculateASIL Or (IsMELLANEXElement(elem) And elem.Elements.Count = 0) Then
            calculateASIL = childASIL
        End If

        ' Berechneten ASIL übertragen
        If IsASILObject(elem) Then
            If calculateASIL > updateASILElement Then updateASILElement = calculateASIL
        Else
            updateASILElement.SetASILFrom(calculateASIL)
        End If

        If (IsMELLANEXElement(elem)) Then
            If updateASILElement.Update Then    ' if Attribute have changed
                AdviseElementChange(elem.ElementID)
            End If
        End If

        ' Parent-Element aktualisieren
        If elem.ParentID <> 0 And Not updateChildren Then
            Dim parent = MyGetElementByID(elem.ParentID)
            UpdateASIL(parent, updateASILElement, elem.ElementID, False)
        End If
        _updatedElementIDList.Add(elem.ElementID)
    End Sub

    ''' <summary>
    ''' Findet den besten ASIL und gibt den Wert zurück. 
    ''' </summary>
    ''' <param name="elem">Das zu untersuchende Element</param>
    ''' <param name="ignoreElementID">Ein ElementId welcher ignoriert wird</param>
    ''' <returns>Der Beste ASIL für das angegebene Element</returns>
    ''' <remarks></remarks>
    Private Function GetBestASIL(ByRef elem As EA.Element, ignoreElementID As Integer, updateChildren As Boolean) As ASIL
        ' ASIL objects report their own value, and their children are not read.
        If IsASILObject(elem) Then Return ReturnMyASIL(elem)
        Dim bestASIL = New ASIL(elem)
        bestASIL.OriginalASIL = "undefined"
        For Each child As EA.Element In elem.Elements
            If child.ElementID = ignoreElementID Then Continue For ' Ignoriere das Element welches beim Rekrusiven aufruf übergeben wurde
            ' This tests elem, not child, so an isolated element skips every child.
            If TaggedValues.GetTaggedValue(elem, "isolated") = "true" Then Continue For
            ' Below a non-MELLANEX element, only ASIL-object children count.
            If Not IsASILObject(child) AndAlso Not IsMELLANEXElement(elem) Then Continue For
            Dim childBestASIL = GetBestASIL(child, 0, updateChildren)
            If childBestASIL > bestASIL Then
                bestASIL.SetASILFrom(childBestASIL)
            End If
        Next
        ' With updateChildren set, each non-ASIL-object descendant stores its children's maximum
        ' and is marked done here.
        If Not updateChildren Then
            ' Kind Elemente nicht aktualisieren
            Return bestASIL
        ElseIf IsASILObject(elem) Then
            Return bestASIL
        End If
        If bestASIL.Update Then
            AdviseElementChange(elem.ElementID)
        End If
        _updatedElementIDList.Add(elem.ElementID)
        Return bestASIL
    End Function

    ''' <summary>
    ''' Gibt den eigentlichen ASIL eines Elements zurück, ignoriert dabei aber kinder.
    ''' Bei isolated = true wird ein ASIL beim Konstruktor mit 0 Initialisiert
    ''' </summary>
    ''' <param name="elem">Das zu untersuchende Element</param>
    ''' <returns>Der Eigentliche ASIL für das angegebene Element.</returns>
    Private Function ReturnMyASIL(ByRef elem As EA.Element) As ASIL
        ' Isolated elements report a default ASIL instead of their own.
        If (TaggedValues.GetTaggedValue(elem, "isolated") = "true") Then Return New ASIL
        Return New ASIL(elem)
    End Function
End Class

End Namespace
