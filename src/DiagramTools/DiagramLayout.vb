' Arranges diagram content and edits the model behind it, mostly by reading and writing the
' repository tables (t_object, t_diagramobjects, t_connector, t_diagramlinks) through QueryResult
' and Database.ExecuteSql, with AppState supplying cached elements. LayoutDiagram renumbers draw
' order, then moves unplaced nodes into their parent containers or reparents placed nodes by which
' container encloses them. Nesting connectors, with the parent as supplier and the child as
' client, drive the recursive walks that copy ratings, clear IDs or renumber children.
' AddDividedPoint splits an interaction connector around a new element and InsertConnectorPoint
' redraws that split on each diagram showing both ends, while RemoveDividedPoint and
' RemoveConnectorPoints join such points back. Several edits end with ReloadDiagram so the open
' view shows the changed rows.
Imports System.Xml
Imports EA

Namespace DiagramTools
Friend Class DiagramLayout
    ''' <summary>
    ''' Containers are the class elements on the diagram, keyed by their freshly renumbered sequence
    ''' so the SortedList walks them in draw order. Every other diagram node is handled on its own.
    ''' A node with Top = 0 is taken as not yet placed and is moved into its parent container. A
    ''' placed node gets as parent the first container, in sequence order, that strictly encloses
    ''' it.
    ''' </summary>
    Public Sub LayoutDiagram(ByRef diagram As MellanexDiagram)
        ' Renumbering first makes every sequence distinct; otherwise containers sharing a sequence
        ' would be dropped by the ContainsKey check below.
        RenumberSequence(diagram)

        Dim containers As New SortedList(Of Integer, DiagramObjectData)
        Dim nodes As New List(Of DiagramObjectData)

        For Each diagramObject As DiagramObjectData In diagram.DiagramObjects
            Dim modelElement As Element = AppState.GetCachedElement(diagramObject.ElementId)
            If AppState.IsElementClass(modelElement) Then
                If Not containers.ContainsKey(diagramObject.Sequence) Then containers.Add(diagramObject.Sequence, diagramObject)
            ElseIf AppState.IsDiagramNode(modelElement) Then
                If Not nodes.Contains(diagramObject) Then nodes.Add(diagramObject)
            End If
        Next

        ' offset is shared by every node placed in this call, so successive placements cascade 20
        ' units right and down: with a container at Left 100, Top -50, the third placed node
        ' (offset 2) lands at Left 140, Top -90.
        Dim offset As Integer = 0
        For Each node As DiagramObjectData In nodes
            Dim nodeElement As Element = AppState.GetCachedElement(node.ElementId)
            ' Proxy connectors and external requirements keep both their position and their
            ' parent.
            If nodeElement.Type = "ProxyConnector" Or nodeElement.Stereotype = "ExternalRequirement" Then
                Continue For
            ElseIf node.Top = 0 Then
                ' An unplaced node without a parent has no container to go to and is left as it
                ' is.
                If nodeElement.ParentID = 0 Then
                    Continue For
                End If

                For Each container As DiagramObjectData In containers.Values
                    If Not container.ElementId = nodeElement.ParentID Then
                        Continue For
                    Else
                        ' Size is measured before moving. Since Top is 0 in this branch, height is
                        ' simply -Bottom, and Right and Bottom are rebuilt from width and height
                        ' so the node keeps its extent.
                        Dim width As Integer = node.Right - node.Left
                        Dim height As Integer = node.Top - node.Bottom

                        node.Left = container.Left + (offset * 20)
                        node.Top = container.Top - (offset * 20)

                        node.Right = node.Left + width
                        node.Bottom = node.Top - height

                        ' Only nodes that were actually moved advance offset; skipped nodes leave
                        ' the cascade unchanged.
                        node.Save()
                        offset += 1
                        Exit For
                    End If
                Next
            Else
                Dim parentId As Integer = -1

                For Each container As DiagramObjectData In containers.Values
                    ' The comparisons are strict, so a node touching a container edge is not
                    ' inside it. Because Top lies above Bottom, being inside means a lower Top and
                    ' a higher Bottom than the container.
                    If node.Top < container.Top And node.Bottom > container.Bottom And node.Left > container.Left And node.Right < container.Right Then
                        parentId = container.ElementId
                        Exit For
                    End If
                Next

                ' Nothing changes when no container encloses the node or it already has that
                ' parent; a node outside every container keeps whatever parent it had.
                If parentId = -1 Then Continue For

                If nodeElement.ParentID = parentId Then Continue For

                nodeElement.ParentID = parentId
                nodeElement.Update()
            End If
        Next node
    End Sub

    Private Sub RenumberSequence(diagram As MellanexDiagram)
        ' Objects are read in their current sequence order and given 1, 2, 3 and so on in that
        ' order, so relative draw order is kept while gaps and duplicates disappear.
        Dim result As New QueryResult("SELECT Object_ID FROM t_diagramobjects WHERE Diagram_ID = " & diagram.DiagramId & " ORDER BY Sequence ASC")
        If result.IsEmpty Then Return

        Dim sequence As Integer = 1
        For Each row As XmlNode In result
            Dim diagramObject As DiagramObjectData = diagram.GetObjectWrapper(CInt(row.InnerText))

            diagramObject.Sequence = sequence
            diagramObject.Save()

            sequence += 1
        Next row
    End Sub

    ''' <summary>
    ''' Pushes rating down to every Nesting child of target. A child already at the same level is
    ''' skipped unless force is set, and its own children are then not visited either. The original
    ''' rating, not the child's, is passed down the recursion.
    ''' </summary>
    Public Sub SyncNestedElements(ByRef target As Element, rating As AsilRating, Optional force As Boolean = False)
        For Each link As Connector In target.Connectors
            If Not link.Type = "Nesting" Then Continue For

            If Not (link.SupplierID = target.ElementID) Then Continue For
            Dim child As Element = AppState.GetCachedElement(link.ClientID)

            Dim childRating As New AsilRating(child, Nothing)

            ' Not binds looser than =, so this reads Not (SameLevel = False): the branch is taken
            ' when the levels already match.
            If Not rating.SameLevel(childRating) = False Then
                If Not force Then Continue For
            End If
            childRating.CopyFrom(rating)

            ' The cache entry is dropped only when tagged values were really saved, so later
            ' GetCachedElement calls see the new values.
            If childRating.SaveTaggedValues Then
                AppState.InvalidateElement(child.ElementID)
            End If

            ' With "-1", UpdateInstances skips copying name, alias and notes and passes an empty
            ' ID value on to the instance tags.
            If AppState.Project.IsInstanceModel Then Call UpdateInstances(child, "-1")
            Call SyncNestedElements(child, rating, force)
        Next link
    End Sub

    ''' <summary>
    ''' Propagates target to its instances, the t_object rows of type Object whose Classifier is
    ''' target. A value of "-1" skips copying name, alias and notes; any other value triggers that
    ''' copy, with quotes escaped.
    ''' </summary>
    Public Sub UpdateInstances(ByRef target As Element, value As String)
        If value <> "-1" Then
            Call Database.ExecuteSql("UPDATE t_object SET " &
                   "Name = '" & AppState.EscapeQuotes(target.Name) & "', " &
                   "Alias = '" & AppState.EscapeQuotes(target.Alias) & "', " &
                   "Note = '" & AppState.EscapeQuotes(target.Notes) & "' " &
                   "WHERE Object_Type = 'Object' AND Classifier = " & target.ElementID)
        End If

        ' "-1" becomes an empty string, which leaves the instances' ID tags as they are. Any other
        ' value is passed as it is: UpdateInstanceTags quotes it itself.
        Dim sqlValue As String = value
        If value = "-1" Then sqlValue = ""
        ' Tagged values are refreshed before AsilRating reads them, so the rating reflects what
        ' was last saved.
        target.TaggedValues.Refresh()

        Dim rating As AsilRating = New AsilRating(target, Nothing)
        ElementTagHelper.UpdateInstanceTags(target, sqlValue, rating, ElementTagHelper.GetTaggedValue(target, "isolated", ""))
    End Sub

    ''' <summary>Recursively clears the ID of nested child elements</summary>
    ''' <param name="target">Element whose nested children are updated</param>
    ''' <param name="visited">List of updated Elements</param>
    Public Sub ClearNestedIds(ByRef target As Element, visited As IdSet)
        ' visited keeps any element from being processed twice, so a cycle or a shared child in
        ' the nesting graph cannot recurse forever.
        If visited.Contains(target.ElementID) Then Return
        visited.Add(target.ElementID)

        ' Loop through connectors to find element's nested children
        For Each link As Connector In target.Connectors
            If Not link.Type = "Nesting" Then Continue For

            If Not (link.SupplierID = target.ElementID) Then Continue For
            Dim child As Element = AppState.GetCachedElement(link.ClientID)

            ' Descent stops at a child whose ID tag could not be set; that child's own children
            ' keep their IDs.
            If Not ElementTagHelper.SetTaggedValue(child, "ID", "", False) Then Continue For

            Call ClearNestedIds(child, visited)
        Next link
    End Sub

    ''' <summary>Recursively assigns new IDs to nested child elements</summary>
    ''' <param name="target">Element whose nested children are updated</param>
    ''' <param name="visited">List of updated Elements</param>
    Public Sub RenumberNestedElements(ByRef target As Element, visited As IdSet)
        If visited.Contains(target.ElementID) Then Return
        visited.Add(target.ElementID)

        ' Each call creates its own RequirementIdGenerator, shared by the direct children of this
        ' one element.
        Dim generator As New RequirementIdGenerator

        ' Loop through connectors to find element's nested children
        For Each link As Connector In target.Connectors
            If Not link.Type = "Nesting" Then Continue For

            If Not (link.SupplierID = target.ElementID) Then Continue For
            Dim child As Element = AppState.GetCachedElement(link.ClientID)

            ' Children that receive no number are neither invalidated nor descended into.
            If Not generator.TryAssignNumber(child) Then Continue For

            Call AppState.InvalidateElement(child.ElementID)
            Call RenumberNestedElements(child, visited)
        Next link
    End Sub

    ''' <summary>Checks whether the given ID identifier already exists in the model or not</summary>
    ''' <param name="elementId">Object ID of the checked element</param>
    ''' <param name="id">Unique ID</param>
    ''' <returns>ID already exists or not (True if the identifier is unique, False if already present in model)</returns>
    Public Function IsIdUnique(elementId As Integer, id As String) As Boolean
        ' An empty ID is never checked against the model and counts as unique.
        If id = "" Then Return True

        ' Find other elements which already use the ID
        Dim query As String = "SELECT o.Object_ID FROM t_object o, t_objectproperties op " &
                        "WHERE o.Object_ID = op.Object_ID " &
                        "AND op.Property = 'ID' " &
                        "AND op.Value = '" & AppState.EscapeQuotes(id) & "' " &
                        "AND NOT o.Object_ID = " & elementId

        ' Get data
        Dim result As New QueryResult(query)
        ' Any row is another element already holding this ID; the element itself is excluded in
        ' the query, so re-saving its own ID is not a clash.
        If Not result.HasRows Then Return True

        ' Identifier already in use!
        If Dialogs.ConfirmYesNo(My.Resources.MsgSpecifyId) Then
            ' Answering yes to the prompt returns False; answering no accepts the duplicate and
            ' returns True.
            Return False
        End If

        Return True
    End Function

    ''' <summary>Checks the group subtype and highlights the participating elements</summary>
    Public Function ApplyParticipationColors(group As Element, subtype As String) As Boolean
        ' Returns False without touching the database when the subtype is empty or not among the
        ' project's group types; otherwise it colors and returns True, whether or not any row
        ' actually changed.
        If subtype = "" Then Return False
        If AppState.Project.GroupTypes Is Nothing Then Return False
        If Not AppState.Project.GroupTypes.Contains(subtype) Then Return False

        ' The group type's color is converted with ToBgr before it is written to BorderColor and
        ' LineColor.
        Dim highlightColor As Integer = AppState.Project.GroupTypes.Item(subtype).Color.ToBgr()
        Dim objectIds As New IdSet
        Dim connectorIds As New IdSet

        ' Get all object which are connected and highlight them
        For Each link As Connector In group.Connectors
            If Not link.Stereotype = "Participation" Then Continue For

            Dim otherId As Integer
            ' Participation links may point either way, so the end that is not the group is taken.
            If link.ClientID = group.ElementID Then
                otherId = link.SupplierID
            Else
                otherId = link.ClientID
            End If

            objectIds.Add(otherId)
            connectorIds.Add(link.ConnectorID)
        Next link
        ' Adding the group itself guarantees a non-empty IN list for the object update and
        ' highlights the group's own border too.
        objectIds.Add(group.ElementID)

        ' Highlight objects
        Dim sql As String
        ' The NOT BorderColor filter leaves rows that already carry the highlight color untouched.
        sql = "UPDATE t_object SET BorderColor = " & highlightColor & ", BorderWidth = 2 " &
                "WHERE NOT BorderColor = " & highlightColor & " " &
                "AND Object_ID in (" & objectIds.ToString() & ")"
        Database.ExecuteSql(sql)
        ' connectorIds is empty when the group has no participation links; the connector update is
        ' skipped then, as its IN list would be empty.
        If connectorIds.IsEmpty Then Return True

        sql = "UPDATE t_connector SET LineColor = " & highlightColor & " " &
             "WHERE NOT LineColor = " & highlightColor & " " &
             "AND Connector_ID in (" & connectorIds.ToString() & ")"
        Database.ExecuteSql(sql)

        Return True
    End Function

    ''' <summary>
    ''' With resetColors, every object and connector on the diagram first gets color -1 and objects
    ''' get border width 1. Then each RequirementGroup re-applies its participation colors. The
    ''' diagram reloads only when something was reset or colored.
    ''' </summary>
    Public Sub ColorDiagramElements(diagram As MellanexDiagram, resetColors As Boolean)
        Dim changed As Boolean = False

        If resetColors Then
            Dim sql As String
            sql = "UPDATE t_object SET Bordercolor = -1, BorderWidth = 1 " &
                        "WHERE NOT Bordercolor = -1 " &
                        "AND EXISTS (SELECT do.Object_ID FROM t_diagramobjects do WHERE do.Diagram_ID = " & diagram.DiagramId & " AND t_object.Object_ID = do.Object_ID)"
            Database.ExecuteSql(sql)
            sql = "UPDATE t_connector SET LineColor = -1 " &
                        "WHERE NOT LineColor = -1 " &
                        "AND EXISTS (SELECT dl.ConnectorID FROM t_diagramlinks dl WHERE t_connector.Connector_ID = dl.ConnectorID AND dl.DiagramID = " & diagram.DiagramId & ")"
            Database.ExecuteSql(sql)
            changed = True
        End If

        For Each diagramObject As DiagramObjectData In diagram.DiagramObjects
            Dim groupElement As Element = AppState.GetCachedElement(diagramObject.ElementId)
            If groupElement Is Nothing Then Continue For

            If Not groupElement.Stereotype = "RequirementGroup" Then Continue For
            ' Or, unlike OrElse, still calls ApplyParticipationColors for every group after
            ' changed is already True.
            changed = changed Or ApplyParticipationColors(groupElement, ElementTagHelper.GetTaggedValue(groupElement, "subtype", ""))
        Next

        If changed Then diagram.ReloadDiagram()
    End Sub

    ''' <summary>
    ''' Finds ConnectorPoint and ExternalRequirement objects on this diagram that sit on exactly two
    ''' connectors whose stereotype ends in Interaction, and joins each pair through
    ''' ElementEditor.JoinInteractions.
    ''' </summary>
    Public Sub RemoveConnectorPoints(diagram As MellanexDiagram)
        Dim query As String
        query = "SELECT o.Object_ID FROM t_object o, t_diagramobjects do, t_connector c " &
             "WHERE (o.Stereotype = 'ConnectorPoint' OR o.Stereotype = 'ExternalRequirement') " &
             "AND o.Object_ID = do.Object_ID " &
             "AND do.Diagram_ID = " & diagram.DiagramId & " " &
             "AND c.Stereotype LIKE '%Interaction' " &
             "AND (c.Start_Object_ID = o.Object_ID OR c.End_Object_ID = o.Object_ID) " &
             "GROUP BY o.Object_ID " &
             "HAVING COUNT(c.Connector_ID) = 2"

        Dim result As New QueryResult(query)
        If result.IsEmpty Then Return

        For Each row As XmlNode In result
            Dim objectId As Integer
            ' Rows whose Object_ID does not parse as an integer are skipped.
            If Not Integer.TryParse(row("Object_ID").InnerText, objectId) Then Continue For

            Dim editor As New ElementEditor(AppState.GetCachedElement(objectId))
            Call editor.JoinInteractions()
        Next row
    End Sub

    ''' <summary>
    ''' The element must have one interaction in each direction; otherwise only a warning is shown
    ''' and nothing changes.
    ''' </summary>
    Public Sub RemoveDividedPoint(editor As ElementEditor)
        If Not editor.HasOneInteractionEachWay() Then
            Dialogs.ShowWarning(My.Resources.ErrorInvalidElement)
            Return
        End If

        If Not Dialogs.ConfirmYesNo(My.Resources.MsgConnectInteraction) Then Return

        Dim diagram As MellanexDiagram = MellanexDiagram.FromCurrentDiagram
        ' The diagram is saved before editing and reloaded afterwards, and only for MELLANEX diagrams.
        If diagram.IsMellanexDiagram Then diagram.SaveDiagram()

        Call editor.JoinInteractions()

        If Not diagram.IsMellanexDiagram() Then Return
        Call diagram.ReloadDiagram()
    End Sub

    ''' <summary>
    ''' Add the Divided Point element in the selected connector
    ''' </summary>
    ''' <param name="incomingConn">The connector which intends to learn the divided point added</param>
    Public Function AddDividedPoint(ByRef incomingConn As ConnectorWrapper) As Boolean
        ' Turns client to supplier into client to divided point to supplier: a new DividedPoint
        ' element is created beside the client, a new Interaction connector runs from it to the
        ' old supplier, and the incoming connector is redirected to it. Returns False only when
        ' the user declines or the element cannot be added.
        If Not Dialogs.ConfirmYesNo(My.Resources.MsgInsertDividedPoint) Then Return False

        '   Create new element
        Dim contextElement As EA.Element = AppState.GetCachedElement(incomingConn.ClientId)
        Dim eaElems As EA.Collection
        ' The new element goes where the client lives: under its parent element when nested,
        ' otherwise in its package.
        If Not contextElement.ParentID = 0 Then
            Dim parentElement As EA.Element = AppState.GetCachedElement(contextElement.ParentID)
            eaElems = parentElement.Elements
        Else
            Dim contextPackage As New PackageHandle(contextElement.PackageID)
            eaElems = contextPackage.PackageElements
        End If

        '   Create New Divided Point Element
        Dim dividedElement As EA.Element
        ' A failure in AddNew or Update is reported as a locked element, and no connector is
        ' touched.
        Try
            dividedElement = eaElems.AddNew("", "MELLANEX::DividedPoint")
            dividedElement.Update()
        Catch ex As Exception
            Call Dialogs.ShowWarning(My.Resources.ErrorElementLocked)
            Return False
        End Try

        '   Set volatile ID if type is "white"
        If AppState.Project.DividedPointType = "white" Then
            dividedElement.TaggedValues.Refresh()
            Call ElementTagHelper.SetTaggedValue(dividedElement, "type", "volatile", False)
        End If

        '   Create new connector
        Dim outgoingConn As ConnectorWrapper = New ConnectorWrapper(dividedElement, "MELLANEX::Interaction")
        With outgoingConn
            .ClientId = dividedElement.ElementID
            ' The outgoing connector copies the old supplier before incomingConn.SupplierId is
            ' overwritten below; reversing these steps would point the new connector back at the
            ' divided point.
            .SupplierId = incomingConn.SupplierId
            .CommitChanges()
        End With

        '   Update previous connector
        incomingConn.SupplierId = dividedElement.ElementID
        incomingConn.CommitChanges()

        '   Add divided point element
        '     No preferred proces on locked diagram
        Dim qt As String
        ' Only diagrams showing both the client and the old supplier get the point drawn; each is
        ' opened as a MellanexDiagram from the Diagram_ID text.
        qt = String.Format("SELECT d.Diagram_ID FROM t_diagram d WHERE EXISTS (SELECT 1 FROM t_diagramobjects do1 WHERE do1.Diagram_ID = d.Diagram_ID AND do1.Object_ID = {0}) AND EXISTS (SELECT 1 FROM t_diagramobjects do2 WHERE do2.Diagram_ID = d.Diagram_ID AND do2.Object_ID = {1})", incomingConn.ClientId, outgoingConn.SupplierId)
        Dim q As QueryResult = New QueryResult(qt)

        ' Returns True even when no diagram shows both ends; the model change stands without a
        ' drawing.
        If q.IsEmpty() Then Return True
        For Each node As XmlNode In q
            Dim dgm As MellanexDiagram = New MellanexDiagram(node.InnerText)
            Call InsertConnectorPoint(dgm, dividedElement.ElementID, incomingConn, outgoingConn)
        Next
        Return True
    End Function

    ''' <summary>
    ''' Places the divided point at the middle bend of the first connector's link, or at the
    ''' midpoint between the two end objects when there is none. Then it splits the link: the first
    ''' connector keeps the bends before the point and now ends on it, and the second connector
    ''' starts at the point and takes the bends after it. Ends are referenced by the DUID values in
    ''' the objects' style strings.
    ''' </summary>
    Private Sub InsertConnectorPoint(diagram As MellanexDiagram, elementId As Integer, firstConnector As ConnectorWrapper, secondConnector As ConnectorWrapper)
        diagram.SaveDiagram()

        Dim pointX As Integer = 0
        Dim pointY As Integer = 0
        Dim link As DiagramLinkWrapper = Nothing
        Dim startDuid As String = ""
        Dim endDuid As String = ""

        Dim startX As Integer, startY As Integer
        Dim endX As Integer, endY As Integer

        For Each diagramObject As DiagramObjectData In diagram.DiagramObjects
            If diagramObject.ElementId = firstConnector.ClientId Then
                ' Centres are the average of the bounds, rounded by CInt.
                startX = CInt((diagramObject.Left + diagramObject.Right) / 2)
                startY = CInt((diagramObject.Top + diagramObject.Bottom) / 2)

                startDuid = GetDuid(diagramObject.Style)
            End If

            If diagramObject.ElementId = secondConnector.SupplierId Then
                endX = CInt((diagramObject.Left + diagramObject.Right) / 2)
                endY = CInt((diagramObject.Top + diagramObject.Bottom) / 2)

                endDuid = GetDuid(diagramObject.Style)
            End If
        Next diagramObject

        Dim remainingPath As String = ""
        For Each diagramLink As DiagramLinkWrapper In diagram.DiagramLinks
            If Not diagramLink.ConnectorId = firstConnector.ConnectorId Then Continue For
            link = diagramLink

            If diagramLink.Path = "" Then Exit For

            ' Path holds bends as x:y separated by ';'. The element at index CInt(n/2)-1 becomes
            ' the point, earlier ones stay, and later ones move to the new link. For
            ' "10:-20;30:-40;50:-60", n = 3 and CInt(1.5) = 2, so 10:-20 stays, the point is
            ' (30,-40) and remainingPath is "50:-60;".
            Dim points() As String = diagramLink.Path.Split(";"c)
            link.Path = ""

            For index As Integer = 0 To points.Length - 1
                If index < CInt(points.Length / 2) - 1 Then
                    link.Path &= String.Format("{0};", points(index))
                Else
                    If index = CInt(points.Length / 2) - 1 Then
                        ' An empty middle element leaves pointX at 0, so the midpoint fallback
                        ' below applies.
                        If points(index) = "" Then Continue For
                        pointX = CInt(points(index).Split(":"c)(0))
                        pointY = CInt(points(index).Split(":"c)(1))
                    Else
                        remainingPath &= String.Format("{0};", points(index))
                    End If
                End If
            Next

            Exit For
        Next diagramLink

        ' When the first connector has no link on this diagram, nothing is drawn.
        If link Is Nothing Then Return

        If pointX = 0 Then
            ' For example, a start centre of (100,-50) and an end centre of (300,-150) give a
            ' point at (200,-100).
            pointX = CInt((startX + endX) / 2)
            pointY = CInt((startY + endY) / 2)
        End If

        Dim pointObject As DiagramObjectData = diagram.AddObject
        With pointObject
            .ElementId = elementId
            ' A 15 by 15 box around the point: for (200,-100) it spans Left 193, Right 208, Top
            ' -93 and Bottom -108.
            .Left = pointX - 7
            .Right = pointX + 8
            .Top = pointY + 7
            .Bottom = pointY - 8
            .Sequence = 1
            .Save()
        End With

        ' The DUID is read from the saved object's style so the new link can name the point as its
        ' start.
        Dim pointDuid As String = GetDuid(pointObject.Style)
        Dim newLink As DiagramLinkWrapper = diagram.AddLink
        With newLink
            .ConnectorId = secondConnector.ConnectorId
            .Geometry = String.Format("{0}SX=0;SY=0;EX=0;EY=0;", newLink.BuildEdgeStyle(pointX, pointY, endX, endY))
            ' Identifiers are stripped from the copied style so the EOID and SOID written here are
            ' the only ones in it.
            .Style = String.Format("EOID={0};SOID={1};{2}", endDuid, pointDuid, AppState.StripIdentifiers(link.Style))
            .Path = remainingPath
            .Save()
        End With

        ' Zeroing EX and EY resets the end anchor of the original link, which now ends on the
        ' point.
        Dim geometryParts As String() = link.Geometry.Split(";"c)
        link.Geometry = ""
        For Each part As String In geometryParts
            If part.StartsWith("EX=") Then part = "EX=0"
            If part.StartsWith("EY=") Then part = "EY=0"
            link.Geometry &= String.Format("{0};", part)
        Next
        link.Style = String.Format("EOID={0};SOID={1};{2}", pointDuid, startDuid, AppState.StripIdentifiers(link.Style))
        link.Save()

        diagram.ReloadDiagram()
    End Sub

    ''' <summary>
    ''' Returns the text after the first '=' of the first DUID= entry, or an empty string when the
    ''' style has none.
    ''' </summary>
    Private Function GetDuid(style As String) As String
        Dim parts() As String = style.Split(";"c)
        For Each part As String In parts
            If Not part.StartsWith("DUID=") Then Continue For
            Return part.Split("="c)(1)
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Creates an NFSR element named after requirement and places it on the diagrams of the
    ''' classifier used by the first other non-NFSR requirement on diagram. It then moves the NFSR
    ''' to the package of one of those diagrams and turns requirement into an Object instance
    ''' classified by it. Always returns True.
    ''' </summary>
    Public Function CreateNfsrInstance(ByRef requirement As Element, ByRef diagram As MellanexDiagram) As Boolean
        ' Create satisfying requirement element within the package
        Dim ownerPackage As New PackageHandle(requirement.PackageID),
            nfsr As Element = ownerPackage.AddElement(requirement.Name, "MELLANEX::NFSR")

        ' The new element is saved before its ElementID is used below.
        nfsr.Update()

        ' Find satisfying requirementgroup
        Dim classifierId As Integer
        For Each diagramObject As DiagramObjectData In diagram.DiagramObjects
            If diagramObject.ElementId = requirement.ElementID Then Continue For
            Dim other As Element = AppState.GetCachedElement(diagramObject.ElementId)

            If Not AppState.IsRequirementElement(other, False) Then Continue For
            If other.Stereotype.Contains("NFSR") Then Continue For
            ' The first qualifying element decides; when none qualifies, classifierId stays 0 and
            ' is passed on as it is.
            If other.ClassifierID = 0 Then Continue For

            classifierId = other.ClassifierID
            Exit For
        Next

        ' Place the satisfying requirement element on the diagrams of the requirementgroup
        Dim targetPackageId As Integer = AddToClassifierDiagrams(classifierId, nfsr.ElementID)
        ' A result of 0 means no diagram was found, and nfsr stays in the requirement's package.
        If Not targetPackageId = 0 Then
            nfsr.PackageID = targetPackageId
            nfsr.Update()
        End If

        ' Change to requirement instance
        requirement.Type = "Object"
        requirement.Stereotype = "MELLANEX::NFSRInstance" 'MELLANEX::NFSRInstance
        requirement.StereotypeEx = "MELLANEX::NFSRInstance" 'MELLANEX::NFSRInstance
        requirement.ClassifierID = nfsr.ElementID
        requirement.Update()

        Return True
    End Function

    ''' <summary>
    ''' Adds elementId to every diagram that shows classifierId and returns the package of the last
    ''' diagram processed, or 0 when no diagram shows it. Each new object gets Right 150, Bottom -70
    ''' and sequence 1; its other bounds are left as AddObject sets them.
    ''' </summary>
    Public Function AddToClassifierDiagrams(classifierId As Integer, elementId As Integer) As Integer
        ' Find a diagram with the old element
        Dim query As String = "SELECT Diagram_ID FROM t_diagramobjects WHERE Object_ID = " & classifierId
        Dim result As New QueryResult(query)
        If result.IsEmpty Then Return 0

        ' Add the element to these diagrams
        Dim packageId As Integer = 0
        For Each row As XmlNode In result
            Dim rowDiagram As New MellanexDiagram(row.InnerText)

            packageId = rowDiagram.PackageId
            Dim diagramObject As DiagramObjectData = rowDiagram.AddObject
            With diagramObject
                .ElementId = elementId
                .Right = 150
                .Bottom = -70
                .Sequence = 1
                .Save()
            End With
        Next row

        Return packageId
    End Function
End Class
End Namespace
