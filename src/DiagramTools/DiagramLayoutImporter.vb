Imports System.Xml

Namespace DiagramTools
''' <summary>
''' Lays out the elements and links of an MELLANEX diagram.
''' </summary>
Friend Class DiagramLayoutImporter

#Region "Class members"

    'Top of the next row on the diagram, to avoid overlapping
    Private iRowTop As Integer
    ''' <summary>
    ''' In-memory copies of the diagram objects. Layout changes stay here until UpdateAll writes
    ''' them back at the end of ImportDiagram.
    ''' </summary>
    Private xDiagram As ElementCollection
    'Connector_ID --> position style of the parent element
    Private ReadOnly dctContainers As Hashtable
    ''' <summary>
    ''' IDs already placed in the current RTD run. It is recreated in ImportRtdDiagram, so each
    ''' element is placed once per run even if several Nesting connectors lead to it.
    ''' </summary>
    Private xBuffer As IdSet
    Private Const Diagram_Bottom As Integer = 20
    ''' <summary>
    ''' Stereotype -&gt; column index. Filled by ComputeStereotypeDepths and read during RTD
    ''' placement. It is empty when the project does not use stereotype levels.
    ''' </summary>
    Private dctStereotypes As Generic.Dictionary(Of String, Integer)
    ''' <summary>
    ''' Stereotype -&gt; deepest run of that stereotype nested directly under itself. It is used
    ''' only to reserve extra columns.
    ''' </summary>
    Private dctStereotypesLevels As Generic.Dictionary(Of String, Integer)

#End Region
#Region "Constructors"

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()

        dctContainers = New Hashtable

    End Sub

#End Region

#Region "Subs && functions for MELLANEX creation"

    ''' <summary>
    ''' Main procedure call.
    ''' </summary>
    ''' <param name="p_xDiagram">The diagram</param>
    ''' <returns>TRUE if everything is ok</returns>
    Public Function ImportDiagram(ByVal p_xDiagram As MellanexDiagram) As Boolean

        If Not p_xDiagram.IsMellanexDiagram() Then Return False

        AppState.IgnoreNextUpdate = True
        p_xDiagram.SaveDiagram()
        ' Attributes are not read here, so Name, Stereotype and TaggedId stay unset. Only
        ' geometry is needed for the layout.
        xDiagram = New ElementCollection(p_xDiagram, False)

        Dim l_bResult As Boolean
        Select Case p_xDiagram.DiagramKind
            Case "ELSD"
                l_bResult = ImportElsdDiagram(p_xDiagram.DiagramId)
            Case "RTD"
                l_bResult = ImportRtdDiagram(p_xDiagram)
            Case Else
                'Message can't create diagram from selected diagram
                Dialogs.ShowWarning(My.Resources.ErrorUnsupportedDiagram)
                Return False
        End Select

        ' A failed layout returns before UpdateAll, so none of the moved positions are saved.
        If Not l_bResult Then Return False

        'Save all elements placed on the diagram
        xDiagram.UpdateAll()

        Return True

    End Function

    ''' <summary>
    ''' Creates the diagram type "ELSD" based on given diagram ID.
    ''' </summary>
    ''' <param name="p_iDiagramID">Integer ID of the diagram. = DiagramId column in the
    ''' diagram table in the database.</param>
    ''' <returns>Returns TRUE if this actions is done successfully.</returns>
    ''' <remarks></remarks>
    Private Function ImportElsdDiagram(ByVal p_iDiagramID As Integer) As Boolean

        'get Level 0 elements on the diagram
        Dim xContainers As QueryResult
        Dim sRootQuery As String

        ' The ELSD layout needs exactly one top-level "Element" class (ParentID = 0) on the
        ' diagram to start from.
        sRootQuery = String.Format("SELECT o.Object_ID FROM t_object o, t_diagramobjects do WHERE o.Object_ID = do.Object_ID AND o.Object_Type = 'Class' AND (o.Stereotype = 'Element' OR o.Stereotype = 'MELLANEX::Element') AND o.ParentID = 0 AND do.Diagram_ID = {0}", p_iDiagramID)
        xContainers = New QueryResult(sRootQuery)
        If xContainers.IsEmpty() Then
            Dialogs.ShowWarning(My.Resources.ErrorCantFindToplevelElement)
            Return False
        Else
            If xContainers.RowCount > 1 Then
                Dialogs.ShowWarning(My.Resources.ErrorMultipleToplevelElement)
                Return False
            Else
                'place all elements one by one on the diagram
                Dim l_xDBMContainer As DiagramObjectData = xDiagram.GetElement(CInt(xContainers.ToString()))
                PlaceElementRecurs(p_iDiagramID, l_xDBMContainer)
                Return True
            End If
        End If

    End Function

    Private Sub PlaceElementRecurs(ByVal p_iDiagramID As Integer, ByRef p_xDBMContainer As DiagramObjectData)

        ' Ordering by RectLeft keeps the current left-to-right order of the children, with the ID
        ' property breaking ties. An element without an 'ID' property is not returned at all.
        Dim l_sSQLString As String = String.Format("SELECT o.Object_ID FROM t_object o, t_diagramobjects do, t_objectproperties p WHERE o.Object_ID = do.Object_ID AND o.Object_Type = 'Class' AND o.Stereotype LIKE '%Element' AND o.ParentID = {0} AND p.Object_ID = o.Object_ID AND p.Property = 'ID' AND do.Diagram_ID = {1} ORDER BY do.RectLeft, p.Value ASC", p_xDBMContainer.ElementId, p_iDiagramID)

        'Get the child elements of the container ordered by their position
        Dim l_xContainers As New QueryResult(l_sSQLString)

        If l_xContainers.IsEmpty() Then Exit Sub

        ' The slot count is the row count, so rows skipped below still take up width in every
        ' slot.
        Dim l_iCountOfElements As Integer = l_xContainers.RowCount
        Dim l_xDBMElement As DiagramObjectData

        Dim l_iIterationCount As Integer = 0

        'cycle by all elements one by one
        For Each l_xContainer As XmlNode In l_xContainers

            l_xDBMElement = xDiagram.GetElement(CInt(l_xContainer("Object_ID").InnerText))
            If l_xDBMElement Is Nothing Then Continue For

            ' The element is positioned before recursing, so its children are laid out inside its
            ' new bounds.
            SetUpElementPosition(l_xDBMElement, p_xDBMContainer, l_iCountOfElements, l_iIterationCount)
            PlaceElementRecurs(p_iDiagramID, l_xDBMElement)
            l_iIterationCount += 1

        Next

    End Sub

    Private Sub SetUpElementPosition(ByRef p_xDBMElement As DiagramObjectData, ByRef p_xDBMContainer As DiagramObjectData, ByVal p_iCountOfElements As Integer, ByVal p_iDBMElementIteration As Integer)

        ' Containers smaller than 25 in either direction keep their children where they are.
        If p_xDBMContainer.Width < 25 Then Exit Sub
        If p_xDBMContainer.Height < 25 Then Exit Sub

        Dim l_iDelta As Integer

        ' Wide containers get their children side by side. Tall ones get them stacked. Bottom lies
        ' below Top, so Y decreases downwards.
        If p_xDBMContainer.Width > p_xDBMContainer.Height Then

            'Place the element on the top of container 
            If p_xDBMContainer.Height > 120 Then
                p_xDBMElement.Top = p_xDBMContainer.Top - 80
                p_xDBMElement.Bottom = p_xDBMContainer.Bottom + 10
            Else
                p_xDBMElement.Top = p_xDBMContainer.Top - 10
                p_xDBMElement.Bottom = p_xDBMContainer.Bottom + 10
            End If

            ' Worked example: width 420 with 4 children gives a delta of 100. Child 1 gets Left =
            ' container.Left + 120 and width 80, leaving a 20 gap. Top and Bottom are already set
            ' if this exits.
            l_iDelta = (p_xDBMContainer.Width - 20) \ p_iCountOfElements
            If l_iDelta < 60 Then Exit Sub

            p_xDBMElement.Left = p_xDBMContainer.Left + 20 + (p_iDBMElementIteration * l_iDelta)
            p_xDBMElement.Right = p_xDBMElement.Left + l_iDelta - 20

        Else
            'Place the element in the central parts of the container 
            If p_xDBMContainer.Width > 100 Then
                p_xDBMElement.Left = p_xDBMContainer.Left + 20
                p_xDBMElement.Right = p_xDBMContainer.Right - 20
            Else
                p_xDBMElement.Left = p_xDBMContainer.Left + 10
                p_xDBMElement.Right = p_xDBMContainer.Right - 10
            End If

            ' Worked example: height 370 with 3 children gives a delta of 100. Child 2 gets Top =
            ' container.Top - 270 and Bottom = Top - 80, leaving a 20 gap.
            l_iDelta = (p_xDBMContainer.Height - 70) \ p_iCountOfElements
            If l_iDelta < 60 Then Exit Sub

            p_xDBMElement.Top = p_xDBMContainer.Top - 70 - (p_iDBMElementIteration * l_iDelta)
            p_xDBMElement.Bottom = p_xDBMElement.Top - l_iDelta + 20

        End If

    End Sub

    Private Function ImportRtdDiagram(ByRef pDiagram As MellanexDiagram) As Boolean

        ' Top of the first row. Each leaf moves this cursor further down.
        iRowTop = -35
        xBuffer = New IdSet
        ' This must run before placement because placement reads dctStereotypes.
        ComputeStereotypeDepths(pDiagram)
        If PlaceRequirementRecurs(pDiagram, Nothing, 0) = 0 Then
            Dialogs.ShowWarning(My.Resources.ErrorLayoutFailed)
            Return False
        End If
        ' This runs after placement because dctContainers is filled while placing.
        SyncDiagramLinks(pDiagram, "Nesting", "")
        Return True

    End Function

    ''' <summary>
    ''' Places the elements of the nested diagram recursively,
    ''' starting with the roots of the diagram containers.
    ''' </summary>
    ''' <param name="p_xEADiagram">Diagram object</param>
    ''' <param name="p_xDBMParentElement">Parent element (Nothing for the roots)</param>
    ''' <param name="p_iOffset">Horizontal offset of the current level</param>
    ''' <returns>Placed elements' count</returns>
    ''' <remarks></remarks>
    Private Function PlaceRequirementRecurs(ByRef p_xEADiagram As MellanexDiagram, _
                                             ByRef p_xDBMParentElement As DiagramObjectData, _
                                             ByVal p_iOffset As Integer) As Integer
        Dim l_sSQLString As String
        Dim l_iPlacedCount As Integer

        ' An offset of 0 marks only the root call, since child calls pass at least 120. Roots are
        ' elements with no outgoing Nesting connector.
        If p_iOffset = 0 Then
            l_sSQLString = String.Format("SELECT o.Object_ID, o.Stereotype, p.Value AS ID, o.Name FROM t_object o, t_diagramobjects do, t_objectproperties p WHERE o.Object_ID = do.Object_ID AND (o.Object_Type = 'Requirement' OR o.Stereotype LIKE '%SRInstance') AND do.Diagram_ID = {0} AND p.Object_ID = o.Object_ID AND p.Property = 'ID' AND NOT EXISTS (SELECT 1 FROM t_connector c WHERE c.Start_Object_ID = o.Object_ID AND c.Connector_Type = 'Nesting')", p_xEADiagram.DiagramId)
        Else
            l_sSQLString = String.Format("SELECT o.Object_ID, c.Connector_ID, o.Stereotype, o.Name, p1.Value AS ID FROM t_object o, t_diagramobjects do, t_connector c, t_objectproperties p1 WHERE o.Object_ID = do.Object_ID AND (o.Object_Type = 'Requirement'  OR o.Stereotype LIKE '%SRInstance') AND do.Diagram_ID = {0} AND p1.Object_ID = o.Object_ID AND p1.Property = 'ID'", p_xEADiagram.DiagramId)
            ' A Nesting connector starts at the child and ends at the parent.
            l_sSQLString &= String.Format(" AND c.Start_Object_ID = o.Object_ID AND c.End_Object_ID = {0} AND c.Connector_Type = 'Nesting'", p_xDBMParentElement.ElementId)
        End If

        'EA.Element level child-collection
        Dim l_xContainers As New QueryResult(l_sSQLString)

        If l_xContainers.IsEmpty() Then Return 0

        PlaceRequirementRecurs = 0

        For Each li_tmp As XmlNode In l_xContainers.GetSortedRows("ID", "Name")
            ' Skipping IDs already seen stops recursion on cyclic nesting. An element with several
            ' parents is placed under the first one reached.
            If xBuffer.Contains(CInt(li_tmp("Object_ID").InnerText)) Then Continue For
            xBuffer.Add(li_tmp("Object_ID").InnerText)

            Dim l_xDBMChildElement As DiagramObjectData = xDiagram.GetElement(CInt(li_tmp("Object_ID").InnerText))
            If l_xDBMChildElement Is Nothing Then Continue For

            Dim lChildElW As Integer = l_xDBMChildElement.Width
            Dim lChildElH As Integer = l_xDBMChildElement.Height

            Dim lElementWidth As Integer = 250
            Dim lChildLevel As Integer = p_iOffset

            With l_xDBMChildElement

                ' Each nesting level is one column further to the right, 250 wide by default.
                .Left = 20 + lChildLevel

                'On a top-level diagram move the element to the column of its stereotype level
                If p_xEADiagram.ParentId = 0 And dctStereotypes.ContainsKey(li_tmp("Stereotype").InnerText) Then
                    ' Worked example: stereotype column 2 gives 500. The element moves to Left 520
                    ' only if that is further right, and its children then start from 750.
                    Dim lPosition As Integer = dctStereotypes.Item(li_tmp("Stereotype").InnerText) * lElementWidth
                    If lPosition + 20 > .Left Then
                        .Left = lPosition + 20
                        lChildLevel = lPosition
                    End If
                End If

                ' A parent shares its row with its first child. Only leaves advance the row
                ' cursor.
                .Top = iRowTop
                'Give more "compact" width to "leave" elements (component)
                If lChildElH <= 40 And lChildElW <= 50 Then
                    .Top -= 15
                    .Left -= 40
                    lElementWidth = 120
                End If
                .Right = .Left + lChildElW
                .Bottom = .Top - lChildElH

            End With

            'Remember the parent position for the nesting link
            If li_tmp("Connector_ID") IsNot Nothing Then
                ' The key is the Connector_ID as text. SyncDiagramLinks looks it up with
                ' CStr(ConnectorId) and writes it to the link Path.
                dctContainers.Add(li_tmp("Connector_ID").InnerText, l_xDBMChildElement.BuildParentPath(p_xDBMParentElement))
            End If

            'Repeat the procedure for all selected diagram objects recursively
            l_iPlacedCount = PlaceRequirementRecurs(p_xEADiagram, l_xDBMChildElement, lChildLevel + lElementWidth)

            'if we have maintainer without attached lower level elements
            'we move to the next position
            If l_iPlacedCount = 0 Then iRowTop = iRowTop - lChildElH - 10

            ' The count includes this element and all of its descendants, so 0 means nothing was
            ' placed.
            PlaceRequirementRecurs = PlaceRequirementRecurs + (l_iPlacedCount + 1)

        Next

    End Function

    ''' <summary>
    ''' Updates the links between objects placed on a container diagram.
    ''' </summary>
    ''' <returns>TRUE if any link was updated or created</returns>
    Public Function SyncDiagramLinks(ByRef p_xDiagram As MellanexDiagram, _
                                     ByVal p_sType As String, _
                                     ByVal p_sStereotype As String) As Boolean

        'Link diagram.Links and SQL data
        Dim l_lstLinks As IdSet
        Dim l_xConnectorNodes As QueryResult
        Dim l_xLink As DiagramLinkWrapper
        Dim l_Result As Boolean = False
        Dim l_sQuery As String

        'Update links
        l_sQuery = String.Format("SELECT dl.ConnectorID FROM t_diagramlinks dl, t_connector c WHERE dl.ConnectorID = c.Connector_ID AND c.Connector_Type = '{0}' AND dl.DiagramID = {1}", Replace(p_sType, "'", "''"), p_xDiagram.DiagramId)
        If p_sStereotype <> "" Then
            l_sQuery &= String.Format(" AND c.Stereotype = '{0}'", Replace(p_sStereotype, "'", "''"))
        End If
        Dim l_xLinkNodes As New QueryResult(l_sQuery)
        l_lstLinks = l_xLinkNodes.ToIdSet()
        For Each l_xLink In p_xDiagram.DiagramLinks
            If l_lstLinks.Contains(l_xLink.ConnectorId) Then
                Select Case p_sType
                    Case "Nesting"
                        'Add Tree layout property
                        If Not l_xLink.Style.Contains("TREE=") Then l_xLink.Style &= "TREE=H;"
                        'Apply the stored parent position
                        If dctContainers.ContainsKey(CStr(l_xLink.ConnectorId)) Then
                            l_xLink.Path = CStr(dctContainers(CStr(l_xLink.ConnectorId)))
                        End If
                    Case "Association"
                        ' Links that are already hidden are neither saved nor counted as updated.
                        If Not l_xLink.IsHidden Then
                            l_xLink.IsHidden = True
                        Else
                            Continue For
                        End If
                End Select
                l_xLink.Save()
                l_Result = True
            End If
        Next

        'Create connectors (only for non-nesting types)
        If p_sType <> "Nesting" Then
            ' The new links are created hidden, only for Association connectors not yet on this
            ' diagram.
            l_sQuery = String.Format("SELECT c.Connector_ID FROM t_connector c WHERE c.Connector_Type = 'Association' AND NOT EXISTS (SELECT 1 FROM t_diagramlinks dl WHERE dl.ConnectorID = c.Connector_ID AND dl.DiagramID = {0})", p_xDiagram.DiagramId)
            l_xConnectorNodes = New QueryResult(l_sQuery)
            If l_xConnectorNodes.IsEmpty() Then Return l_Result
            For Each l_xConnectorNode As XmlNode In l_xConnectorNodes

                'create connector
                l_xLink = p_xDiagram.AddLink()
                l_xLink.ConnectorId = CInt(l_xConnectorNode("Connector_ID").InnerText)
                l_xLink.IsHidden = True
                l_xLink.Save()

            Next
            l_Result = True
        End If

        Return l_Result

    End Function

    ''' <summary>
    ''' Computes the level of each stereotype on the diagram, used to place
    ''' elements of the same stereotype in the same column.
    ''' </summary>
    ''' <returns>Dictionary of stereotype levels</returns>
    ''' <remarks></remarks>
    Public Function ComputeStereotypeDepths(ByRef pDiagram As MellanexDiagram) As Dictionary(Of String, Integer)

        dctStereotypes = New Dictionary(Of String, Integer)
        dctStereotypesLevels = New Dictionary(Of String, Integer)

        ' When the project does not use stereotype levels, placement falls back to nesting depth
        ' alone.
        If Not AppState.Project.LayoutByType Then Return dctStereotypes

        Dim buffer As IdSet = New IdSet

        'Collect the levels of all stereotypes on the diagram
        CollectStereotypeLevels(pDiagram, 0, 0, "", 0, buffer)

        'Assign the final level of every stereotype
        AssignStereotypeLevels()

        Return dctStereotypes

    End Function

    ''' <summary>
    ''' Recursive function that collects the nesting levels of the stereotypes of the elements on the diagram
    ''' </summary>
    ''' <param name="p_xDiagram">Diagram object</param>
    ''' <param name="p_iLevel">Current nesting level</param>
    ''' <param name="p_iParentID">Object_ID of the parent element</param>
    ''' <param name="p_StereotypeParent">Stereotype of the parent element</param>
    ''' <param name="p_iStereotypeLevel">Repetition level of the parent stereotype</param>
    ''' <param name="p_xBuffer">Elements already visited</param>
    ''' <remarks></remarks>
    Private Sub CollectStereotypeLevels(ByRef p_xDiagram As MellanexDiagram, _
                   ByVal p_iLevel As Integer, _
                   ByRef p_iParentID As Integer, _
                   ByVal p_StereotypeParent As String, _
                   ByVal p_iStereotypeLevel As Integer, _
                   ByRef p_xBuffer As IdSet)

        Dim l_sSQLString As String

        If p_iLevel = 0 Then
            l_sSQLString = String.Format("SELECT o.Object_ID, o.Stereotype FROM t_object o, t_diagramobjects do WHERE o.Object_ID = do.Object_ID AND (o.Object_Type = 'Requirement' OR o.Stereotype LIKE '%SRInstance') AND do.Diagram_ID = {0} AND NOT EXISTS (SELECT Connector_ID FROM t_connector c WHERE c.Start_Object_ID = o.Object_ID AND c.Connector_Type = 'Nesting')", p_xDiagram.DiagramId)
        Else
            l_sSQLString = String.Format("SELECT o.Object_ID, o.Stereotype FROM t_object o, t_diagramobjects do, t_connector c WHERE o.Object_ID = do.Object_ID AND (o.Object_Type = 'Requirement' OR o.Stereotype LIKE '%SRInstance') AND do.Diagram_ID = {0} AND c.Start_Object_ID = o.Object_ID AND c.End_Object_ID = {1} AND c.Connector_Type = 'Nesting'", p_xDiagram.DiagramId, p_iParentID)

        End If

        'EA.Element level child-collection
        Dim l_xChildElements As New QueryResult(l_sSQLString)

        If l_xChildElements.IsEmpty() Then Exit Sub
        Dim l_iElementID As Integer
        Dim l_sElementStereotype As String
        Dim l_iStereotypeLevel As Integer

        For Each l_xChildElement As XmlNode In l_xChildElements
            l_iElementID = CInt(l_xChildElement("Object_ID").InnerText)
            ' The shared buffer counts each element once, on the first path reached, and ends
            ' recursion on cycles.
            If p_xBuffer.Contains(l_iElementID) Then Continue For
            p_xBuffer.Add(l_iElementID)
            l_sElementStereotype = l_xChildElement("Stereotype").InnerText
            l_iStereotypeLevel = 0

            ' A stereotype that differs from its parent's keeps the deepest level it appears at.
            ' The same stereotype nested under itself counts its repetitions instead and does not
            ' change dctStereotypes.
            If l_sElementStereotype <> p_StereotypeParent Then
                If Not dctStereotypes.ContainsKey(l_sElementStereotype) Then
                    dctStereotypes.Item(l_sElementStereotype) = p_iLevel
                ElseIf dctStereotypes.Item(l_sElementStereotype) < p_iLevel Then
                    dctStereotypes.Item(l_sElementStereotype) = p_iLevel
                End If
            Else
                ' Worked example: B under A under B under B gives B a repetition level of 1. The
                ' repetition level resets to 0 whenever the stereotype changes.
                l_iStereotypeLevel = p_iStereotypeLevel + 1
                If Not (dctStereotypesLevels.ContainsKey(l_sElementStereotype)) Then
                    dctStereotypesLevels.Item(l_sElementStereotype) = l_iStereotypeLevel
                ElseIf dctStereotypesLevels.Item(l_sElementStereotype) < l_iStereotypeLevel Then
                    dctStereotypesLevels.Item(l_sElementStereotype) = l_iStereotypeLevel
                End If
            End If

            CollectStereotypeLevels(p_xDiagram, p_iLevel + 1, l_iElementID, l_sElementStereotype, l_iStereotypeLevel, p_xBuffer)
        Next

    End Sub

    ''' <summary>
    ''' Fills the levels dictionary so that every stereotype gets its own level
    ''' (column); repeated nesting of a stereotype reserves additional levels.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AssignStereotypeLevels()

        ' Slots 0..20, one column each.
        Dim l_arrLevels(20) As String
        Dim l_StereotypeKey As String

        Dim l_lstPlaced As New UniqueStringList
        Dim l_lstStereotypes As New UniqueStringList

        'Create list of stereotypes
        For Each l_StereotypeKey In dctStereotypes.Keys
            l_lstStereotypes.Add(l_StereotypeKey)
        Next

        Dim l_iLevel As Integer = 0

        'Fill stereotype names in the array according to their levels
        Do
            For Each l_StereotypeKey In dctStereotypes.Keys
                'skip stereotype key in cases when it is already in the array
                If l_lstPlaced.Contains(l_StereotypeKey) Then Continue For
                If dctStereotypes.Item(l_StereotypeKey) > l_iLevel Then Continue For
                If Not dctStereotypesLevels.ContainsKey(l_StereotypeKey) Then
                    l_arrLevels(l_iLevel) = l_StereotypeKey
                Else
                    Dim l_iFirstLevel As Integer = l_iLevel
                    ' A repeated stereotype reserves its own level plus one level per repetition,
                    ' and the next stereotype starts after them.
                    Dim l_iLastLevel As Integer = l_iLevel + dctStereotypesLevels.Item(l_StereotypeKey)

                    'Reserve all levels of the repeated stereotype
                    For l_iScanLevel As Integer = l_iFirstLevel To l_iLastLevel
                        l_arrLevels(l_iScanLevel) = l_StereotypeKey
                    Next l_iScanLevel

                    ' Worked example: depths A=0, B=1, C=1, with B repeated once. A takes 0, B
                    ' takes 1..2, and C takes 3.
                    l_iLevel = l_iLevel + dctStereotypesLevels.Item(l_StereotypeKey)
                End If

                l_lstPlaced.Add(l_StereotypeKey)

                Exit For
            Next
            'Stop when all stereotypes have been placed
            If l_lstPlaced.Count() = l_lstStereotypes.Count() Then Exit Do
            l_iLevel = l_iLevel + 1
        Loop While l_iLevel <= 20

        ' Each stereotype gets the first slot holding its name, searching from its depth. A
        ' stereotype never placed keeps its depth.
        For Each l_StereotypeKey In l_lstStereotypes
            l_iLevel = dctStereotypes.Item(l_StereotypeKey)
            For i As Integer = l_iLevel To 20
                If l_arrLevels(i) = l_StereotypeKey Then
                    dctStereotypes.Item(l_StereotypeKey) = i
                    Exit For
                End If
            Next
        Next

    End Sub

#End Region

End Class

End Namespace
