Namespace MELLANEX
Friend Class XMLExport
    ''' <summary>
    ''' An empty name means no file was chosen, and OpenFile treats that as a cancelled export.
    ''' </summary>
    Private _fileName As String = ""
    Private _xmlDoc As Xml.XmlDocument
    ''' <summary>
    ''' Holds the "diagrams" node made by AddBasicTag. Each ExportDiagram call appends one "diagram"
    ''' child under it.
    ''' </summary>
    Private _xmlDiagrams As MyXMLNode
    ''' <summary>
    ''' Set by ExportDiagram and read by AddDiagramInfo, SetTargetGUIDs, AddElementInfo and
    ''' AddPointsTag, so it always refers to the diagram being exported.
    ''' </summary>
    Private _currentDiagram As Diagram

    ' Node in Project
    Private _typeNode As MyXMLNode
    ''' <summary>
    ''' AddDiagramInfo replaces this and _typeNode for every diagram, so new nodes always land under
    ''' the current diagram.
    ''' </summary>
    Private _relationNode As MyXMLNode
    ''' <summary>
    ''' Holds the GUIDs of elements already written for the current diagram. It is reset per
    ''' diagram, so an element reached both directly and as an instance's classifier is written only
    ''' once.
    ''' </summary>
    Private _addedElementList As List(Of String)

    ' Elements on target diagram
    Private _elementGUIDsOnTargetDiagram As IDList

    ''' <summary>
    ''' Must run before ExportDiagram and CloseFile, because it creates _xmlDoc and the "diagrams"
    ''' node. It returns False without building anything when the dialog is cancelled.
    ''' </summary>
    Public Function OpenFile() As Boolean
        SelectFile()
        If _fileName = "" Then Return False
        g_idList = New ElementIDAndGuidPair
        _xmlDoc = New Xml.XmlDocument
        ' The declaration is appended before AddBasicTag adds the root, so it comes first in the
        ' saved file.
        _xmlDoc.AppendChild(_xmlDoc.CreateProcessingInstruction("xml", "version='1.0' encoding='UTF-8'"))
        AddBasicTag()

        Return True
    End Function

    ''' <summary>
    ''' Expected call order is OpenFile, then ExportDiagram once per diagram, then CloseFile, which
    ''' writes the whole document to _fileName.
    ''' </summary>
    Public Sub CloseFile()
        ' Depends on the root element named "mellanex" that AddBasicTag creates.
        Dim mellanexNode As MyXMLNode = _xmlDoc("mellanex")
        mellanexNode.SetAttribute("xmlns", My.Resources.XMLNS)

        _xmlDoc.Save(_fileName)

        MyMsgBox.Show(My.Resources.MSG_EXPORT_FINISHED)
    End Sub

    Private Sub SelectFile()
        Dim selectFileDlg As New SaveFileDialog
        selectFileDlg.Filter = My.Resources.STRING_FILTER_XMLFILE

        ' Only an OK result sets _fileName. Otherwise it keeps its previous value, which is empty
        ' on first use.
        If selectFileDlg.ShowDialog(New ParentWindow) = System.Windows.Forms.DialogResult.OK Then
            _fileName = selectFileDlg.FileName
        End If
    End Sub

    Public Sub ExportDiagram(dgm As Diagram)
        ' g_uuidList is recreated per diagram, so element-to-uuid mappings never carry over
        ' between diagrams.
        g_uuidList = New UUIDList

        _addedElementList = New List(Of String)
        _elementGUIDsOnTargetDiagram = New IDList
        _currentDiagram = dgm
        ' The per-diagram lists must be reset before this call, because SetTargetGUIDs and
        ' AddElementTag fill and read them.
        AddDiagramInfo()
    End Sub

    Private Sub AddBasicTag()
        ' Create MELLANEX node
        Dim mellanexNode As MyXMLNode = New MyXMLNode(_xmlDoc, "mellanex")
        mellanexNode.SetAttribute("version", "1.0")

        ' Create model node
        Dim modelNode As MyXMLNode = mellanexNode.AddChildNode("model")
        modelNode.SetAttribute("id", g_repository.ProjectGUID)
        ' GetFileName takes the text after the last backslash of the connection string. For
        ' example, "C:\models\plant.eap" gives "plant.eap". With no backslash, LastIndexOf returns
        ' -1, so the whole string is used.
        modelNode.SetAttribute("name", GetFileName)

        ' Add model child tags
        Dim documentationNode As MyXMLNode = modelNode.AddChildNode("documentation")
        documentationNode.SetAttribute("documentVersion", "")
        documentationNode.SetAttribute("description", "")
        documentationNode.SetAttribute("author", "")
        ' Uses the current culture's date format, so the text varies by machine locale.
        documentationNode.SetAttribute("timestamp", Now.ToString)

        _xmlDiagrams = modelNode.AddChildNode("diagrams")

        Dim extsNode As MyXMLNode = modelNode.AddChildNode("extensions")
        Dim extNode1 As MyXMLNode = extsNode.AddChildNode("extension")
        extNode1.SetAttribute("exportVendor", "Enterprise Architect MELLANEX Add-in")
        Dim infoNode1 As MyXMLNode = extNode1.AddChildNode("information")
        infoNode1.SetAttribute("version", My.Application.Info.Version.ToString)
    End Sub

    Private Sub AddDiagramInfo()
        Dim dgmNode As MyXMLNode = _xmlDiagrams.AddChildNode("diagram")
        dgmNode.SetAttribute("uuid", GetDiagramUuidFromGuid(_currentDiagram.GUID))
        dgmNode.SetAttribute("name" _
                             , _currentDiagram.Name)
        dgmNode.SetAttribute("text", _currentDiagram.Notes)
        ' The stereotype is written as a SafetyGoal property only when it is non-empty.
        If _currentDiagram.Stereotype <> "" Then
            dgmNode.AddPropertyNode("SafetyGoal", _currentDiagram.Stereotype)
        End If

        ' Both nodes must exist before SetTargetGUIDs and AddElementInfo, which write element and
        ' relation content into them.
        _typeNode = dgmNode.AddChildNode("type")
        _relationNode = dgmNode.AddChildNode("relation")

        ' Must precede AddElementInfo. Parent linking checks the recorded IDs, and SyncUUID values
        ' must already be in g_uuidList.
        SetTargetGUIDs()

        AddElementInfo()
    End Sub

    Private Function GetDiagramUuidFromGuid(guid As String) As String
        ' Quotes are doubled so the GUID stays inside the SQL literal. When no MELLANEX_uuidInfo row
        ' exists, the diagram GUID itself is used.
        Dim sq As New SQLQuery(String.Format("SELECT Description FROM t_xref WHERE Name = 'MELLANEX_uuidInfo' AND Client = '{0}'", Replace(guid, "'", "''")))
        ' With no MELLANEX_uuidInfo row, the diagram GUID itself is returned as the uuid.
        If sq.IsEmpty Then
            Return guid
        Else
            Return sq.GetValue("Row")
        End If
    End Function

    ''' <summary>
    ''' Records integer element IDs, not GUIDs. For each diagram object it stores the element's ID
    ''' and, if the element has a classifier, the classifier's ID too, so a classifier counts as
    ''' present. It also registers any SyncUUID tagged value in g_uuidList.
    ''' </summary>
    Private Sub SetTargetGUIDs()
        _elementGUIDsOnTargetDiagram.Clear()
        For Each dgmObj In _currentDiagram.DiagramObjects
            _elementGUIDsOnTargetDiagram.Add(dgmObj.ID)

            Dim targetElem As EA.Element = MyGetElementByID(dgmObj.ID)
            AddSyncGUIDToUuidList(targetElem)
            If targetElem.ClassifierID = 0 Then
                Continue For
            End If

            Dim classifierElem As EA.Element = MyGetElementByID(targetElem.ClassifierID)
            ' A classifier ID that resolves to no element is skipped silently.
            If classifierElem Is Nothing Then
                Continue For
            End If
            AddSyncGUIDToUuidList(classifierElem)
            _elementGUIDsOnTargetDiagram.Add(classifierElem.ElementID)

        Next

    End Sub

    ''' <summary>
    ''' Works in two passes. All element nodes are written first, so g_uuidList holds every exported
    ''' element's uuid before any connector is added.
    ''' </summary>
    Private Sub AddElementInfo()
        ' Add elements
        For Each dgmObj In _currentDiagram.DiagramObjects
            Dim elem As EA.Element = MyGetElementByID(dgmObj.ID)
            Dim elemNode As MyXMLNode = AddElementTag(elem)

            ' Nothing means the element's type or stereotype isn't exported, or it was already
            ' added.
            If elemNode Is Nothing Then
                Continue For
            End If

            ' Set Entity UUID
            g_uuidList.Add(elem.ElementID, elemNode.GetAttribute("uuid"))

            ' Add graphic information tag
            elemNode.AddGraphicsInfoTag(dgmObj)

            ' Add tagged value node
            Dim classifierElem As EA.Element = elem
            ' With UseInstance on, tagged values and the parent requirement come from the
            ' instance's classifier. `And` evaluates both operands.
            If g_option.UseInstance = True And elem.Stereotype.Contains("Instance") Then
                classifierElem = MyGetElementByID(elem.ClassifierID)
            End If
            elemNode.AddTaggedValues(classifierElem)


            ' Add parent requirement node
            elemNode.AddParentRequirementNode(classifierElem)

        Next

        ' Add connectors
        For Each dgmObj In _currentDiagram.DiagramObjects
            Dim elem As EA.Element = MyGetElementByID(dgmObj.ID)
            For Each conn As EA.Connector In elem.Connectors
                ' Only connectors whose client is this element are taken, so a connector between
                ' two diagram elements is exported once, from its source end.
                If conn.ClientID <> elem.ElementID Then Continue For
                AddConnectorInfo(New Connector(conn))
            Next
        Next
    End Sub


    ''' <summary>
    ''' Add element base node
    ''' </summary>
    ''' <param name="elem"></param>
    ''' <returns>Override element node when return require type.
    ''' Return Nothing if no node was add.</returns>
    ''' <remarks></remarks>
    Public Function AddElementTag(elem As EA.Element) As MyXMLNode
        ' A repeated GUID returns Nothing, so AddElementInfo skips graphics and tagged values for
        ' the second occurrence.
        If _addedElementList.Contains(elem.ElementGUID) Then
            Return Nothing
        Else
            _addedElementList.Add(elem.ElementGUID)
        End If

        Dim RtnNode As MyXMLNode
        Select Case elem.Type
            Case "Requirement"
                Select Case elem.Stereotype
                    Case "NFSR"
                        RtnNode = AddNFSRNode(elem)
                    Case Else
                        RtnNode = AddRequirementNode(elem)
                End Select
            Case "Class"
                If elem.Stereotype <> "Element" Then
                    Return Nothing
                End If
                RtnNode = AddElementNode(elem)
            Case "UseCase"
                If elem.Stereotype <> "RequirementGroup" Then
                    Return Nothing
                End If
                RtnNode = AddRequirementGroupNode(elem)
            Case "Object"
                ' An instance is exported as its classifier's node, through recursion on the
                ' classifier. If the classifier was already added, the recursion returns Nothing
                ' and the instance is dropped. For example, with two instances of one classifier,
                ' the first yields the classifier's node and the second yields Nothing.
                If elem.ClassifierID = 0 Then
                    Return Nothing
                End If

                If Not elem.Stereotype.Contains("Instance") Then
                    Return Nothing
                End If

                Dim classifierElemNode As MyXMLNode = AddElementTag(MyGetElementByID(elem.ClassifierID))
                If classifierElemNode Is Nothing Then
                    Return Nothing
                End If

                ' The instance's weight is attached to the classifier's node.
                classifierElemNode.AddWeightNode(elem)

                If elem.Stereotype.Contains("SRInstance") = False Then
                    Return classifierElemNode
                End If

                ' Only SRInstance objects get a parent tag. The flag says whether the instance's
                ' parent is among the recorded IDs.
                classifierElemNode.AddParentElementTag(elem, _elementGUIDsOnTargetDiagram.Contains(elem.ParentID))

                Return classifierElemNode
            Case "Decision"
                ' Decision elements are exported as requirements only with the ExternalRequirement
                ' stereotype.
                If elem.Stereotype <> "ExternalRequirement" Then
                    Return Nothing
                Else
                    RtnNode = AddRequirementNode(elem)
                End If
            Case Else
                Return Nothing
        End Select

        Return RtnNode
    End Function
    Private Function AddRequirementNode(elem As EA.Element) As MyXMLNode
        Dim reqNode As MyXMLNode = _typeNode.AddChildNode("requirement")

        'Add attribute
        reqNode.AddElementCommonAttributes(elem)
        reqNode.SetAttribute("type", elem.Stereotype)

        'Add element
        If g_option.UseInstance = False Or elem.Type = "Decision" Then
            reqNode.AddWeightNode(elem)
            reqNode.AddParentElementTag(elem, _elementGUIDsOnTargetDiagram.Contains(elem.ParentID))
        End If
        Dim iso As EA.TaggedValue = elem.TaggedValues.GetByName("isolated")

        ' A missing "isolated" tag, or any value other than exactly "true", yields
        ' isAllocated="true".
        If iso IsNot Nothing AndAlso iso.Value = "true" Then
            reqNode.SetAttribute("isAllocated", "false")
        Else
            reqNode.SetAttribute("isAllocated", "true")
        End If

        ' Add extension node
        reqNode.AddExtensionsInfo(elem)

        Return reqNode
    End Function

    Private Function AddNFSRNode(elem As EA.Element) As MyXMLNode
        ' NFSR requirements are written as "constraint" nodes with a fixed type instead of the
        ' stereotype.
        Dim reqNode As MyXMLNode = _typeNode.AddChildNode("constraint")

        'Add attribute
        reqNode.AddElementCommonAttributes(elem)
        reqNode.SetAttribute("type", "NFSR")

        'Add element 
        reqNode.AddWeightNode(elem)
        ' Add extension node
        reqNode.AddExtensionsInfo(elem)

        Return reqNode
    End Function

    Private Function AddElementNode(elem As EA.Element) As MyXMLNode
        Dim elemNode As MyXMLNode = _typeNode.AddChildNode("element")

        ' Add attribute
        elemNode.AddElementCommonAttributes(elem)

        ' Add element
        elemNode.AddWeightNode(elem)

        ' A ParentID of 0 means the element has no owner, so parent_uuid is empty.
        If elem.ParentID = 0 Then
            elemNode.AddUUIDAttribute("parent_uuid", "")
            elemNode.AddExtensionsInfo(elem)
            Return elemNode
        End If

        Dim parentElem As EA.Element = MyGetElementByID(elem.ParentID)
        ' The parent is linked only when its ID was recorded by SetTargetGUIDs. Otherwise
        ' parent_uuid is left empty.
        If _elementGUIDsOnTargetDiagram.Contains(parentElem.ElementID) Then
            elemNode.AddParentInfoAttribute(parentElem.ElementID, "ElementOwnElement")
        Else
            elemNode.AddUUIDAttribute("parent_uuid", "")
        End If

        ' Add extension node
        elemNode.AddExtensionsInfo(elem)

        Return elemNode
    End Function

    Private Function AddRequirementGroupNode(elem As EA.Element) As MyXMLNode
        Dim elemNode As MyXMLNode = _typeNode.AddChildNode("requirementGroup")

        ' Add attribute
        elemNode.AddElementCommonAttributes(elem)

        ' Add extension node
        elemNode.AddExtensionsInfo(elem)

        Return elemNode
    End Function

    ''' <summary>
    ''' Builds one polyline across a chain of connectors joined at DividedPoint elements, recursing
    ''' to the earliest segment first. For A→D→B with D a DividedPoint, calling on D→B adds A's
    ''' start point, the A→D bends, D as that link's end, then the D→B bends and B's end point.
    ''' </summary>
    Public Sub AddPointsTag(node As MyXMLNode, targetConnector As Connector)
        Dim pointsNode As MyXMLNode = node.SelectSingleNode("points")
        Dim dgmLink As DiagramLink = _currentDiagram.GetDiagramLinkByID(targetConnector.ID)

        Dim precedeConnector As Connector = GetPrecedeConnector(targetConnector)
        If precedeConnector Is Nothing Then
            ' No precede
            pointsNode.AddPointNode(dgmLink.GetStartPoint)
        Else
            AddPointsTag(node, precedeConnector)
        End If

        ' The path is semicolon-separated, so a trailing separator leaves empty pieces, which are
        ' skipped.
        Dim pointsStr() As String = dgmLink.Path.Split(New Char() {";"c})
        For Each pointStr As String In pointsStr
            If pointStr.Trim = "" Then
                Continue For
            End If

            Dim pnt As System.Drawing.Point = dgmLink.CreatePointFromPathString(pointStr)
            pointsNode.AddPointNode(pnt)
        Next

        pointsNode.AddPointNode(dgmLink.GetEndPoint)
    End Sub

    Private Function GetUUID(elementID As Integer) As String
        Return g_uuidList.GetUUID(elementID)
    End Function

    ''' <summary>
    ''' Walks back through DividedPoint chains and returns the client ID of the first segment.
    ''' </summary>
    Private Function GetStartRequirementID(targetConnector As Connector) As Integer
        Dim precedeConnector As Connector = GetPrecedeConnector(targetConnector)

        If precedeConnector Is Nothing Then
            Return targetConnector.ClientID
        Else
            Return GetStartRequirementID(precedeConnector)
        End If

    End Function

    ''' <summary>
    ''' The chain stops at a requirement client or at any client that isn't a DividedPoint.
    ''' Otherwise the first incoming Interaction connector into the DividedPoint is the preceding
    ''' segment.
    ''' </summary>
    Private Function GetPrecedeConnector(targetConnector As Connector) As Connector
        Dim targetElem As EA.Element = MyGetElementByID(targetConnector.ClientID)
        If IsMELLANEXRequirement(targetElem, False) Or targetElem.Stereotype = "ExternalRequirment" Then
            Return Nothing
        ElseIf targetElem.Stereotype <> "DividedPoint" Then
            Return Nothing
        End If

        ' Search connector
        For Each conn As EA.Connector In targetElem.Connectors
            ' Only incoming connectors, where this element is the supplier, can precede.
            If conn.SupplierID <> targetElem.ElementID Then
                Continue For
            End If
            If conn.Stereotype <> "Interaction" Then
                Continue For
            End If
            Return New Connector(conn)
        Next

        Return Nothing
    End Function

    Private Function GetConnectorGUIDFromProxyElement(proxyElementID As Integer) As String
        ' The ID is an Integer, so it is formatted straight into the SQL without quoting.
        Dim sq As New SQLQuery(String.Format("SELECT Classifier_guid FROM t_object WHERE Object_ID = {0}", proxyElementID))

        Return sq.ToString
    End Function

    ''' <summary>
    ''' Get File Name
    ''' </summary>
    ''' <returns>If file is not opened, return empty string</returns>
    ''' <remarks></remarks>
    Private Function GetFileName() As String
        Dim conStr As String = g_repository.ConnectionString
        Return conStr.Substring(conStr.LastIndexOf("\") + 1)
    End Function

    Private Sub AddSyncGUIDToUuidList(ByRef elem As EA.Element)
        Dim syncUUID As String = TaggedValues.GetTaggedValue(elem, "SyncUUID", "")
        ' Elements without a SyncUUID tag add no entry here.
        If syncUUID = "" Then
            Exit Sub
        End If
        g_uuidList.Add(elem.ElementID, syncUUID)
    End Sub
End Class
End Namespace
