' Narrows what the open diagram shows by writing a set of element ids into its FilterElements, or
' clears that filter. The diagram to filter is remembered in _diagram by SetDiagram, which both
' selection routines call before they build a set, because ResetFilter and ApplySelection do
' nothing without it. SelectElementByGuid builds the set from one element and whatever is
' connected or grouped with it. SelectDiagramObjects builds it from object categories and an
' optional search text. Both finish through ApplySelection, where an empty set clears the filter.
Namespace DiagramTools
Partial Friend Class DiagramSelection

    Private _diagram As MellanexDiagram

    Public Sub New()

    End Sub

    Public Sub SetDiagram(ByRef diagram As MellanexDiagram)

        ' Selecting again on the same diagram keeps the remembered object; switching diagrams
        ' first clears the previous diagram's filter, because ResetFilter still sees the old
        ' _diagram at that point.
        If _diagram IsNot Nothing Then
            If diagram.DiagramId = _diagram.DiagramId Then
                ' We should keep datasynced
                Exit Sub
            End If

            'Throw away all old data
            ResetFilter()

        End If

        'Keep record of the new diagram
        _diagram = diagram
    End Sub

    Public Sub ResetFilter()
        If _diagram Is Nothing Then
            Exit Sub
        End If
        _diagram.FilterElements = ""
    End Sub

    Private Sub ApplySelection(elementIDs As IdSet)

        If _diagram Is Nothing Then
            Exit Sub
        End If

        ' Nothing and an empty set both remove the filter so the whole diagram shows; otherwise
        ' the set's string form becomes the filter.
        If elementIDs Is Nothing OrElse elementIDs.IsEmpty Then
            '  フィルターを外す
            _diagram.FilterElements = ""
            Exit Sub
        End If

        _diagram.FilterElements = elementIDs.ToString

    End Sub

    Public Sub SelectElementByGuid(ByVal id As String)
        Dim diagram As MellanexDiagram = MellanexDiagram.FromCurrentDiagram()

        If Not diagram.IsMellanexDiagram() Then Exit Sub

        ' An empty id clears the filter of the diagram remembered by the last SetDiagram, then
        ' reloads the diagram that is open now and warns; SetDiagram is not called on this path.
        If id = "" Then

            ' We're deselecting all packages
            ResetFilter()
            diagram.ReloadDiagram()
            Dialogs.ShowWarning(My.Resources.MsgSelectRequirement)

        Else

            'Set the current diagram
            SetDiagram(diagram)

            Dim element As EA.Element = AppState.Repository.GetElementByGuid(id)

            Dim isRequirementGroupInstance As Boolean = False
            ' An SRInstance element whose classifier has an NFSR stereotype is treated like the
            ' group itself below.
            If element.Stereotype.Contains("SRInstance") AndAlso element.ClassifierID <> 0 Then
                Dim classifier As EA.Element = AppState.GetCachedElement(element.ClassifierID)
                If classifier.Stereotype.Contains("NFSR") Then
                    isRequirementGroupInstance = True
                End If
            End If
            Dim selection As IdSet = New IdSet()
            selection.Add(element.ElementID)


            If (element.HasStereotype("MELLANEX::NFSR") Or isRequirementGroupInstance) Then
                'We are dealing with a NFRG
                Dim group As RequirementGroup = New RequirementGroup(element)

                ' The group's element and the ids of both sides are added with parents included,
                ' since False is passed for excludeParents.
                selection.Add(group.GetGroupElementId())
                selection.Add(group.GetFirstGroupIds(False))
                selection.Add(group.GetSecondGroupIds(False))
            Else
                'Recursively add all ancestors and descendants of this package
                AddConnectedElements(element, selection, "Source")
                AddConnectedElements(element, selection, "Target")
                AddConnectedElements(element, selection, "")
            End If


            'Now we add all the classes on the current diagram as well
            selection.Add(GetDiagramElementIds())

            ' Send the selection of each pakcage as the current selection
            ApplySelection(selection)

        End If
    End Sub


    'This routine gets all currently selected packages
    Private Function GetDiagramElementIds() As IdSet
        ' Without a remembered diagram there is nothing to query, so an empty set is returned.
        If _diagram Is Nothing Then Return New IdSet

        'Diagram has changed. Get the new selection
        Dim query As New QueryResult(String.Format("SELECT d.Object_ID FROM t_diagramobjects d, t_object o WHERE o.Object_ID = d.Object_ID AND ((o.Object_Type = 'Class' AND o.Stereotype LIKE '%Element') OR (o.Object_Type = 'Object' AND o.Stereotype LIKE '%ElementInstance')) AND d.Diagram_ID = {0}", _diagram.DiagramId))

        ' Only element classes (Class with a stereotype ending in Element) and their instances
        ' (Object with a stereotype ending in ElementInstance) placed on the diagram are returned.
        Return query.ToIdSet()
    End Function

    Private Sub AddConnectedElements(ByRef element As EA.Element, ByRef selection As IdSet, ByVal direction As String)

        ' Adding the element on entry is what ends the recursion: a connector whose far end is
        ' already in the set is skipped, so cycles are not followed again.
        selection.Add(element.ElementID)

        Dim connector As EA.Connector
        For Each connector In element.Connectors

            Dim traverse As Boolean = False
            ' Only requirement-like elements restrict the walk: their Interaction connectors are
            ' followed, and in the directional passes all their other connectors are skipped.
            If AppState.IsRequirementElement(element, False) OrElse
                element.HasStereotype("MELLANEX::ExternalRequirement") OrElse
                element.Stereotype = "DividedPoint" Then
                If connector.Stereotype = "Interaction" Then
                    traverse = True
                ElseIf direction <> "" Then
                    Continue For
                End If
            End If

            ' For any other element traverse stays False, so the directional passes neither add
            ' nor recurse. For example, requirement A with an Interaction connector from A to B,
            ' where B is not yet selected, makes the Source pass recurse into B, which adds B and
            ' continues from B's own connectors.
            If direction = "Source" And connector.ClientID = element.ElementID Then
                ' The new class is the actual owner of this class
                If selection.Contains(connector.SupplierID) Then Continue For
                If traverse Then
                    Dim newElement As EA.Element = AppState.GetCachedElement(connector.SupplierID)
                    AddConnectedElements(newElement, selection, direction)
                End If

            ElseIf direction = "Target" And connector.SupplierID = element.ElementID Then
                ' The new class is the actual owner of this class
                If selection.Contains(connector.ClientID) Then Continue For
                If traverse Then
                    Dim newElement As EA.Element = AppState.GetCachedElement(connector.ClientID)
                    AddConnectedElements(newElement, selection, direction)
                End If

            ElseIf direction = "" Then
                ' Add all elements with connections
                If Not selection.Contains(connector.ClientID) Then
                    ' The empty-direction pass adds both ends of each of the element's connectors,
                    ' without recursing.
                    selection.Add(connector.ClientID)
                End If
                If Not selection.Contains(connector.SupplierID) Then
                    selection.Add(connector.SupplierID)
                End If
            End If
        Next connector

    End Sub

    Public Sub SelectDiagramObjects(ByVal includeRequirements As Boolean, ByVal includeElements As Boolean, ByVal includeGroups As Boolean, ByVal includeNotes As Boolean, ByVal includeOthers As Boolean, ByVal searchText As String)
        Dim query As String
        Dim elements As QueryResult
        Dim selection As IdSet
        Dim diagram As MellanexDiagram = MellanexDiagram.FromCurrentDiagram()

        ' Without an open MELLANEX diagram nothing is remembered and the user is told.
        If Not diagram.IsMellanexDiagram() Then
            Dialogs.ShowWarning(My.Resources.MsgOpenTargetDiagram)
        Else
            'Set this diagram to the current dgm
            SetDiagram(diagram)
            If searchText = "" Then
                ' Without search text, every object on the diagram is a candidate.
                query = String.Format("SELECT o.Object_ID , o.Object_Type, o.Stereotype FROM t_object o, t_diagramobjects do WHERE o.Object_ID = do.Object_ID AND do.Diagram_ID = {0}", _diagram.DiagramId)
            Else
                ' Single quotes are doubled because the text is formatted into LIKE patterns.
                Dim safeText As String = Replace(searchText, "'", "''")
                query = String.Format("SELECT o.Object_ID, o.Object_Type, o.Stereotype FROM t_object o, t_object classifier, t_diagramobjects do WHERE o.Object_ID = do.Object_ID AND do.Diagram_ID = {0}", _diagram.DiagramId)
                ' Matches the text in the name or note of the object itself when it has no
                ' classifier, or in the name or note of its classifier otherwise.
                query += String.Format(" AND ((o.Classifier = 0 AND o.Name LIKE '%{0}%') OR (o.Classifier = classifier.Object_ID AND classifier.Name LIKE '%{1}%') OR (o.Classifier = 0 AND o.Note LIKE '%{2}%') OR (o.Classifier = classifier.Object_ID AND classifier.Note LIKE '%{3}%'))", safeText, safeText, safeText, safeText)
                ' The UNION adds the diagram objects whose ID property contains the text.
                query += String.Format(" UNION SELECT o.Object_ID, o.Object_Type, o.Stereotype FROM t_object o, t_diagramobjects do, t_objectproperties op WHERE op.Object_ID = o.Object_ID AND op.Property = 'ID' AND op.Value LIKE '%{0}%' AND o.Object_ID = do.Object_ID AND do.Diagram_ID = {1}", safeText, _diagram.DiagramId)
            End If
            elements = New QueryResult(query)

            ' A query with no rows clears the filter, so a search without hits shows the whole
            ' diagram.
            If elements.IsEmpty() Then
                ' Do nothing
                ApplySelection(Nothing)
            Else
                ' Build a list of packages in this diagram
                selection = New IdSet

                ' Each row's type and stereotype decide which include flag admits it; if no flag
                ' admits any row, the set stays empty and ApplySelection removes the filter rather
                ' than hiding everything.
                For Each element As Xml.XmlNode In elements

                    Select Case element("Object_Type").InnerText
                        Case "Class"
                            If element("Stereotype").InnerText.EndsWith("Element") Then
                                If includeElements Then selection.Add(element("Object_ID").InnerText)
                            ElseIf includeOthers Then
                                selection.Add(element("Object_ID").InnerText)
                            End If
                        Case "Requirement"
                            'Cover for legacy modeling style
                            If includeRequirements Then selection.Add(element("Object_ID").InnerText)
                        Case "Object"
                            ' ElementInstance is tested before SRInstance, and an Object that
                            ' matches neither counts under includeOthers.
                            If element("Stereotype").InnerText.EndsWith("ElementInstance") Then
                                If includeElements Then selection.Add(element("Object_ID").InnerText)
                            ElseIf element("Stereotype").InnerText.EndsWith("SRInstance") Then
                                'Cover for legacy modeling style
                                If includeRequirements Then selection.Add(element("Object_ID").InnerText)
                            ElseIf includeOthers Then
                                selection.Add(element("Object_ID").InnerText)
                            End If
                        Case "Note"
                            If includeNotes Then selection.Add(element("Object_ID").InnerText)
                        Case "UseCase"
                            If element("Stereotype").InnerText.EndsWith("RequirementGroup") Then
                                If includeGroups Then selection.Add(element("Object_ID").InnerText)
                            ElseIf includeOthers Then
                                selection.Add(element("Object_ID").InnerText)
                            End If
                        Case "Decision"
                            ' A Decision with any stereotype counts as a requirement; only one
                            ' without a stereotype falls under includeOthers.
                            If element("Stereotype").InnerText <> "" Then
                                If includeRequirements Then selection.Add(element("Object_ID").InnerText)
                            ElseIf includeOthers Then
                                selection.Add(element("Object_ID").InnerText)
                            End If
                        Case Else
                            If includeOthers Then selection.Add(element("Object_ID").InnerText)
                    End Select
                Next element

                ' Send the selection of each pakcage as the current selection
                ApplySelection(selection)
            End If
        End If

    End Sub
End Class
End Namespace
