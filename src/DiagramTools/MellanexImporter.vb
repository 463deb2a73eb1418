' Imports diagrams from a MELLANEX XML file into the package selected in the model, creating or
' updating one diagram per diagram node with its elements, connectors and shapes. Each diagram is
' rebuilt in a fixed order: shape offsets first, then elements, relations, constraint pairings and
' containment, and finally layout and link tidying. Elements and connectors that already exist are
' found by GUID, by a SyncUUID tag or by an ID tag, so importing the same file again updates them.
' The per-diagram GUID caches carry the mapping from file uuids to repository IDs from one step to
' the next, so relations resolve only to elements of the same diagram node.
Imports System.Windows.Forms
Imports System.Xml
Imports EA

Namespace DiagramTools
''' <summary>
''' Holds the state of one import run, and its methods read and write these fields instead of
''' passing them around: the parsed document, the target package and diagram, the uuid caches and
''' the coordinate offsets.
''' </summary>
Friend Class MellanexImporter
    ''' <summary>
    ''' An empty path means no file was chosen, and ImportDiagrams stops at that point.
    ''' </summary>
    Private filePath As String = ""
    Private xmlDoc As XmlDocument
    ''' <summary>
    ''' Replaced by the package that owns the target diagram once OpenTargetDiagram has run, so new
    ''' elements and instance objects go into that package.
    ''' </summary>
    Private package As PackageHandle
    Private diagram As MellanexDiagram
    ''' <summary>
    ''' Maps each element uuid from the file to the ElementID registered for it, which is the
    ''' instance object in an instance model. It is rebuilt for every diagram, and lookups of
    ''' unknown uuids return -1.
    ''' </summary>
    Private elementIds As GuidCache
    ''' <summary>
    ''' Maps connector uuids to ConnectorIDs for the current diagram, so ImportConstraintPairing can
    ''' find the connector a constraint points at.
    ''' </summary>
    Private connectorIds As GuidCache
    ''' <summary>
    ''' Counts requirement elements placed without graphicsinfo, so each one is shifted 20 units
    ''' further right than the previous one.
    ''' </summary>
    Private unplacedCount As Integer = 0
    ''' <summary>
    ''' The smallest x and y among the diagram's element shapes, minus 10. Every file coordinate has
    ''' these subtracted, so the top-left shape lands at 10,10.
    ''' </summary>
    Private offsetX As Integer
    Private offsetY As Integer

    ''' <summary>
    ''' Entry point. It rejects a model root package, asks for a file, checks that the root node is
    ''' mellanex with version "1.0", imports each diagram node and then reports completion. A
    ''' cancelled file dialog ends it silently.
    ''' </summary>
    Public Sub ImportDiagrams()
        Dim selected = PackageHandle.SelectedPackage
        If selected.IsModelPackage() Then
            Dialogs.ShowWarning(My.Resources.MsgSelectPackage) : Exit Sub
        End If
        SelectFile()
        If filePath = "" Then Exit Sub

        '! Check XML files
        '     Check mellanex node
        xmlDoc = New XmlDocument
        ' With no resolver, Load does not fetch external DTDs or entities that the file refers to.
        xmlDoc.XmlResolver = Nothing
        xmlDoc.Load(filePath)
        ' Item returns Nothing when the document's root element is not named mellanex, and the
        ' import then ends with the invalid-XML warning.
        Dim mellanexNode As XmlNode = xmlDoc.Item("mellanex")
        If mellanexNode Is Nothing Then
            Dialogs.ShowWarning(My.Resources.ErrorInvalidXml) : Exit Sub
        End If
        Dim version = GetAttribute(mellanexNode, "version")
        ' A version other than "1.0" is refused, as a file without the mellanex node is.
        If version <> "1.0" Then
            Dialogs.ShowWarning(My.Resources.ErrorInvalidXml) : Exit Sub
        End If

        '     Check diagram nodes
        '        Namespaceで取得されるため、Namespaceを扱わない方法で再取得が必要
        '        [ref] https://www.atmarkit.co.jp/bbs/phpBB/viewtopic.php?topic=12815&forum=7
        '        Namespaceを扱わない迂回パスで問題なく取得されていた
        '    /mellanex/model/diagrams/diagram
        Dim diagramNodes = GetDiagramNodes()
        ' An empty node list is not caught here: the loop below then does nothing and the
        ' completion message is still shown.
        If diagramNodes Is Nothing Then Exit Sub

        '!Analyze diagrams
        For Each diagramNode As XmlNode In diagramNodes
            ImportDiagram(diagramNode)
        Next
        ' Shown only after every diagram node has been processed, since an exception in any step
        ' leaves this method before it.
        Dialogs.ShowInfo(My.Resources.MsgCompleteExecute)

    End Sub

    ''' <summary>
    ''' Tries the plain XPath first. When that finds nothing, it queries again with the prefix "ns"
    ''' bound to the namespace URI from the resources, because unprefixed XPath names never match
    ''' elements that sit in a default namespace.
    ''' </summary>
    Private Function GetDiagramNodes() As XmlNodeList
        Dim nodes = xmlDoc.SelectNodes("/mellanex/model/diagrams/diagram")
        If nodes Is Nothing Then Return Nothing
        ' A non-empty plain match is used as is, without trying the namespaced query.
        If nodes.Count > 0 Then Return nodes

        Dim namespaces As New XmlNamespaceManager(xmlDoc.NameTable)
        namespaces.AddNamespace("ns", My.Resources.XmlNs)
        ' The namespaced result is returned even when it is empty.
        Return xmlDoc.SelectNodes("/ns:mellanex/ns:model/ns:diagrams/ns:diagram", namespaces)
    End Function

    ''' <summary>
    ''' Only an OK result changes filePath, so a cancelled dialog leaves the value it had before.
    ''' </summary>
    Private Sub SelectFile()
        Dim dialog As New OpenFileDialog
        ' Offers XML files first and all files second.
        dialog.Filter = "XMLファイル(*.xml)|*.xml|すべてのファイル(*.*)|*.*"
        If dialog.ShowDialog(New ProcessWindow) <> DialogResult.OK Then Exit Sub
        filePath = dialog.FileName
    End Sub

    ''' <summary>
    ''' Rebuilds one diagram, and the order of steps matters. Elements must be registered in
    ''' elementIds before relations can resolve their ends, relations must fill connectorIds before
    ''' constraint pairings can refer to them, and containment runs last on the completed set.
    ''' </summary>
    Private Sub ImportDiagram(ByVal diagramNode As XmlNode)
        If Not OpenTargetDiagram(diagramNode) Then Exit Sub
        Dim typeNode As XmlNode = diagramNode.Item("type")
        ' A diagram node without a type or relation child is skipped at this point, after
        ' OpenTargetDiagram has already renamed and saved the diagram.
        If typeNode Is Nothing Then Exit Sub
        Dim relationNode As XmlNode = diagramNode.Item("relation")
        If relationNode Is Nothing Then Exit Sub
        ' Offsets must be known before any element is placed, because PlaceElement subtracts them
        ' from every coordinate.
        CalculateOffset(typeNode)
        elementIds = New GuidCache

        For Each elementNode As XmlNode In typeNode.ChildNodes
            ImportElement(elementNode)
        Next

        connectorIds = New GuidCache
        For Each relation As XmlNode In relationNode.ChildNodes
            ImportRelation(relation)
        Next
        ' Constraint pairings need every connector of the diagram to be registered first, hence a
        ' second pass over the same relation nodes.
        For Each relation As XmlNode In relationNode.ChildNodes
            ImportConstraintPairing(relation)
        Next
        ' Passing True limits this pass to parents and children that are element classes;
        ' RequirementGroup parents exit at once because their Participation links were already
        ' made by ImportRelation.
        For Each relation As XmlNode In relationNode.ChildNodes
            ImportContainment(relation, True)
        Next

        Dim layout As New DiagramLayout
        layout.LayoutDiagram(diagram)
        ' Layout and the diagram check run before the link paths are tidied below.
        diagram.CheckDiagram(False)
        For Each link In diagram.DiagramLinks
            '変換対象の図のリンク情報に対し
            Dim normalized = diagram.AddLink()
            normalized.CopyFrom(link) : normalized.RemoveNearPoints()
            If link.Path <> normalized.Path Then
                link.Path = normalized.Path : link.Geometry = normalized.BuildGeometry()
                link.Save()
            End If
        Next
        ' Reopens the diagram that OpenTargetDiagram saved and closed.
        diagram.OpenDiagram()
    End Sub

    ''' <summary>
    ''' Finds or creates the diagram for a diagram node, copies its name, notes and SafetyGoal
    ''' stereotype onto it, and records the uuid mapping. It returns True on every path that
    ''' finishes.
    ''' </summary>
    Private Function OpenTargetDiagram(ByVal diagramNode As XmlNode) As Boolean
        ' Cleared so the catch block can tell whether construction succeeded before the exception.
        diagram = Nothing
        Dim uuid = GetAttribute(diagramNode, "uuid")
        ' A uuid already mapped to a diagram GUID resolves to that GUID; otherwise the uuid itself
        ' is tried as a diagram GUID.
        Dim diagramGuid = ResolveDiagramGuid(uuid)
        Try
            diagram = New MellanexDiagram(diagramGuid)
            diagram.SaveDiagram()
            ' The diagram is saved and closed before its contents are changed; ImportDiagram
            ' reopens it at the end.
            diagram.CloseDiagram()
        Catch ex As Exception
            ' A diagram that was built before a later step threw is kept, otherwise the current
            ' diagram is used only if it is an MELLANEX diagram, and a new one is created last.
            If diagram Is Nothing Then
                diagram = MellanexDiagram.FromCurrentDiagram()
                If diagram.IsMellanexDiagram() Then
                Else : diagram = Nothing
                End If
            End If

            If diagram Is Nothing Then
                'Create new diagram
                package = PackageHandle.SelectedPackage
                ' A new diagram is typed MELLANEX::SCD in an instance model and MELLANEX::MELLANEX
                ' otherwise, in the package selected at that moment.
                If AppState.Project.IsInstanceModel Then
                    diagram = package.AddDiagram("", "MELLANEX::SCD")
                Else : diagram = package.AddDiagram("", "MELLANEX::MELLANEX")
                End If
            End If
        End Try

        '! Get model
        package = New PackageHandle(diagram.PackageId)

        '! Set properties (diagram)
        diagram.Name = GetAttribute(diagramNode, "name")
        ' Notes come from the text attribute. The stereotype comes from the SafetyGoal property
        ' and is "" when that property is absent.
        diagram.Notes = GetAttribute(diagramNode, "text")
        diagram.Stereotype = GetProperty(diagramNode, "SafetyGoal")
        diagram.UpdateDiagram()
        ' Runs after UpdateDiagram so that the GUID of a newly created diagram is the one recorded
        ' against the file's uuid.
        SaveUuidInfo(diagram.DiagramGuid, uuid)
        Return True
    End Function

    ' Check and Update MELLANEX name / UUID info
    Private Function ResolveDiagramGuid(ByVal uuid As String) As String
        ' The t_xref rows named MELLANEX_uuidInfo store the file uuid in Description and the
        ' diagram GUID in Client, so the lookup goes from the uuid to Client.
        Dim result As New QueryResult(String.Format("SELECT Client FROM t_xref WHERE Name = 'MELLANEX_uuidInfo' AND Description = '{0}'", EscapeSql(uuid)))
        ' Without a mapping row, the uuid is returned unchanged and tried directly as a diagram
        ' GUID.
        If result.IsEmpty() Then Return uuid
        Return result.GetValue("Row")
    End Function

    ''' <summary>
    ''' Keeps one mapping row per diagram GUID. Nothing is written when the diagram GUID equals the
    ''' uuid; an existing single row is updated only if its uuid differs; in any other case,
    ''' including several existing rows, a new row is inserted.
    ''' </summary>
    Private Sub SaveUuidInfo(ByVal diagramGuid As String, ByVal uuid As String)
        If diagramGuid = uuid Then Exit Sub
        Dim result As New QueryResult(String.Format("SELECT Description FROM t_xref WHERE Name = 'MELLANEX_uuidInfo' AND Client = '{0}'", EscapeSql(diagramGuid)))
        If result.RowCount = 1 Then
            If result.GetValue("Row") = uuid Then Exit Sub
            Database.ExecuteSql(String.Format("UPDATE t_xref SET Description = '{0}' WHERE Name = 'MELLANEX_uuidInfo' AND Client = '{1}'", EscapeSql(uuid), EscapeSql(diagramGuid)))
        Else
            ' The "B" format writes the new key as a braced GUID.
            Database.ExecuteSql(String.Format("INSERT INTO t_xref (XrefID, Name, Type, Description, Client) Values ('{0:B}', 'MELLANEX_uuidInfo', 'diagram', '{1}', '{2}')", Guid.NewGuid, EscapeSql(uuid), EscapeSql(diagramGuid)))
        End If
    End Sub

    ''' <summary>
    ''' Doubles each single quote so the value stays inside a quoted SQL literal; for example, a'b
    ''' becomes a''b. Nothing becomes "".
    ''' </summary>
    Private Shared Function EscapeSql(ByVal value As String) As String
        If value Is Nothing Then Return ""
        Return value.Replace("'", "''")
    End Function

    ' Import element nodes : requirement/requirementGroup/constraint
    Private Sub ImportElement(ByVal elementNode As XmlNode)
        Dim elementType, stereotype As String ' Type, Stereotype
        elementType = "" : stereotype = ""
        Dim nodeName As String
        nodeName = elementNode.Name
        ' Node names other than the four below are not elements and are ignored.
        Select Case nodeName
            Case "element"
                elementType = "Class"
                stereotype = "Element"
            Case "requirement"
                Dim requirementType = GetAttribute(elementNode, "type")
                ' Only ExternalRequirement is stored as a Decision. Any other type attribute,
                ' including a missing one (""), becomes the stereotype of a Requirement as it
                ' stands.
                If requirementType = "ExternalRequirement" Then
                    elementType = "Decision"
                    stereotype = "ExternalRequirement"
                Else
                    elementType = "Requirement"
                    stereotype = requirementType
                End If
            Case "constraint"
                elementType = "Requirement"
                stereotype = "NFSR"
            Case "requirementGroup"
                elementType = "UseCase"
                stereotype = "RequirementGroup"
            Case Else
                Exit Sub
        End Select

        Dim uuid, id As String ' UUID,ID
        uuid = GetAttribute(elementNode, "uuid")
        id = GetAttribute(elementNode, "id")

        ' An element matched by uuid, SyncUUID or ID is updated in place. Only when no match is
        ' found is a new element added to the diagram's package.
        Dim element As EA.Element = FindElement(uuid, id, elementType)
        If element Is Nothing Then
            element = package.PackageElements.AddNew("", elementType)
        End If
        With element
            .Name = GetAttribute(elementNode, "name")
            .Stereotype = stereotype
            .StereotypeEx = stereotype
            .Notes = GetAttribute(elementNode, "text")
            .Update()
            ' The tagged value collection is reloaded after Update, before the tag writes below.
            .TaggedValues.Refresh()
        End With

        ElementTagHelper.SetTaggedValue(element, "ID", id, False)
        ' The SyncUUID tag is written only when the file uuid is not the element's own GUID, for
        ' example for a new element. This lets FindElement match the element by that tag on the
        ' next import.
        If uuid <> element.ElementGUID Then ElementTagHelper.SetTaggedValue(element, "SyncUUID", uuid, True)
        ImportExtensions(elementNode, element)
        ImportProperties(elementNode, element)
        If elementType = "Requirement" Then
            Dim isAllocated = GetAttribute(elementNode, "isAllocated")
            ' isAllocated "false" sets isolated to "true"; any other value, including a missing
            ' attribute, sets it to "false".
            If isAllocated = "false" Then ElementTagHelper.SetTaggedValue(element, "isolated", "true", False) Else ElementTagHelper.SetTaggedValue(element, "isolated", "false", False)
        End If

        ' In an instance model, Element, NFSR and SR elements are represented on the diagram by an
        ' Object instance; otherwise instance is the element itself.
        Dim instance = GetInstanceElement(element)
        ' Weight is written only when a separate instance object exists and the node has one, so
        ' the ASIL set from the properties stays.
        If element.ElementID <> instance.ElementID AndAlso GetAttribute(elementNode, "weight") <> "" Then
            'Weight
            Dim rating As New AsilRating(instance, Nothing)
            Dim weight As New AsilRating(GetAttribute(elementNode, "weight"), "undefined")
            rating.CopyFrom(weight)
            rating.SaveTaggedValues()
        End If

        ' The instance's ID is registered, not the element's, so relations, containment and parent
        ' links all attach to the object that is shown on the diagram.
        elementIds.Register(instance.ElementID, uuid)
        If elementType = "Requirement" Then
            Dim wrapper As New ElementWrapper(element)
            wrapper.Save(False)
        ElseIf stereotype = "Element" Then
            Dim editor As New ElementEditor(element)
            editor.Save()
        End If
        Dim parentUuid = GetAttribute(elementNode, "parent_uuid")
        If parentUuid <> "" Then
            ' A parent is found only if it appears earlier in the same type node, because
            ' elementIds is filled in document order; a parent that appears later is not linked.
            Dim parentId = elementIds.FindId(parentUuid)
            If parentId <> -1 Then
                instance.ParentID = parentId
                instance.Update()
            End If
        End If

        Dim graphicsInfo As XmlNode
        graphicsInfo = elementNode.Item("graphicsinfo")
        '!Set UMLobjects on Diagram
        '$Geometric info (rectangle)
        PlaceElement(instance, graphicsInfo)
    End Sub

    ''' <summary>
    ''' Worked example: shapes at x 40 and 100 and at y 30 give offsetX 30 and offsetY 20, so the
    ''' shape at 40,30 is placed at 10,10. When no shape has graphicsinfo, both offsets stay at the
    ''' sentinel, are reset to 0 and become -10.
    ''' </summary>
    Private Sub CalculateOffset(ByRef typeNode As XmlNode)
        '!Get minimum values of x and y
        offsetX = &HF423F : offsetY = &HF423F '999999
        For Each elementNode As XmlNode In typeNode.ChildNodes
            UpdateOffset(elementNode)
        Next
        If offsetX = &HF423F Then offsetX = 0
        If offsetY = &HF423F Then offsetY = 0
        ' Leaves a margin of 10 around the top-left shape.
        offsetX -= 10 : offsetY -= 10
    End Sub

    Private Sub UpdateOffset(ByRef elementNode As XmlNode)
        Dim graphicsInfo As XmlNode
        graphicsInfo = elementNode.Item("graphicsinfo")
        ' Nodes without graphicsinfo do not affect the offsets.
        If graphicsInfo Is Nothing Then Exit Sub
        Dim x = CInt(GetAttribute(graphicsInfo, "x"))
        Dim y = CInt(GetAttribute(graphicsInfo, "y"))
        If x < offsetX Then offsetX = x
        If y < offsetY Then offsetY = y
    End Sub

    '== MELLANEX 1.2.0 ==
    'Do nothing if invalid (not found)
    Private Sub ImportExtensions(ByRef parentNode As XmlNode, ByRef element As EA.Element)
        ' Only the first extensions child is used. Its inner XML is stored as the extensions tag,
        ' which is first written with the "<memo>" marker and then with the text itself.
        For Each childNode As XmlNode In parentNode.ChildNodes
            If childNode.Name <> "extensions" Then
                Continue For
            End If
            Dim extensions As String = childNode.InnerXml
            ' InnerXml leaves out the node's own tags, so these replacements remove only
            ' extensions tags that appear inside it.
            extensions = extensions.Replace("<extensions>", "").Replace("</extensions>", "")
            ElementTagHelper.SetTaggedValue(element, "extensions", "<memo>", True)
            ElementTagHelper.SetTaggedValue(element, "extensions", extensions, False)
            ElementTagHelper.SetTaggedValue(element, "extensions", extensions, False)
            Exit For
        Next
    End Sub

    '== MELLANEX 1.2.2 [#29] ==
    Private Sub ImportExtensions(ByRef parentNode As XmlNode, ByRef connector As ConnectorWrapper)
        ' Does the same for a connector, through the wrapper's tag methods.
        For Each childNode As XmlNode In parentNode.ChildNodes
            If childNode.Name <> "extensions" Then
                Continue For
            End If
            Dim extensions As String = childNode.InnerXml
            extensions = extensions.Replace("<extensions>", "").Replace("</extensions>", "")
            connector.SetTaggedValue("extensions", "<memo>", True)
            connector.SetTaggedValue("extensions", extensions, False)
            Exit For
        Next
    End Sub

    Private Sub ImportProperties(ByRef parentNode As XmlNode, ByRef element As EA.Element)
        ' Only the first properties child is applied.
        For Each childNode As XmlNode In parentNode.ChildNodes
            If childNode.Name <> "properties" Then
                Continue For
            End If
            SetProperties(childNode, element)
            Exit For
        Next
    End Sub

    '== MELLANEX 1.2.2 [#29] ==
    Private Sub ImportProperties(ByRef parentNode As XmlNode, ByRef connector As ConnectorWrapper)
        For Each childNode As XmlNode In parentNode.ChildNodes
            If childNode.Name <> "properties" Then
                Continue For
            End If
            SetProperties(childNode, connector)
            Exit For
        Next
    End Sub

    Private Sub SetProperties(ByRef propertiesNode As XmlNode, ByRef element As EA.Element)
        '属性の場合
        For Each propertyNode As XmlNode In propertiesNode.ChildNodes
            Dim name, value As String
            name = GetAttribute(propertyNode, "name") : value = GetAttribute(propertyNode, "value")
            If name = "ParentRequirement" Then
                If LinkParentRequirement(element, value) Then Continue For
            End If
            ElementTagHelper.SetTaggedValue(element, name, value, True)
        Next
    End Sub

    '== MELLANEX 1.2.2 [#29] ==
    Private Sub SetProperties(ByRef propertiesNode As XmlNode, ByRef connector As ConnectorWrapper)
        '属性の場合
        For Each propertyNode As XmlNode In propertiesNode.ChildNodes
            Dim name, value As String
            name = GetAttribute(propertyNode, "name") : value = GetAttribute(propertyNode, "value")
            ' SyncUUID from the file is skipped, because ImportConnector writes that tag itself
            ' from the relation's uuid.
            If name = "SyncUUID" Then Continue For

            connector.SetTaggedValue(name, value, True)
        Next
    End Sub

    ' returns
    '   True    : Nesting relation to the parent requirement exists or is created
    '   False   : Parent requirement is not found
    Private Function LinkParentRequirement(ByRef element As EA.Element, ByVal parentId As String) As Boolean
        ' The parent is looked up only by its MELLANEX ID, restricted to elements of type
        ' Requirement.
        Dim parent As EA.Element = FindElement("", parentId, "Requirement")
        If parent Is Nothing Then Return False

        ' An existing Nesting connector from this element to the same parent counts as done, so
        ' running the import again does not duplicate it.
        For Each conn As EA.Connector In element.Connectors
            If conn.Type <> "Nesting" Then Continue For
            If conn.ClientID <> element.ElementID Then Continue For
            If conn.SupplierID <> parent.ElementID Then Continue For
            Return True
        Next

        Dim nesting As New ConnectorWrapper(element, "Nesting")
        nesting.ClientId = element.ElementID : nesting.SupplierId = parent.ElementID
        nesting.CommitChanges()
        Return True
    End Function

    ''' <summary>
    ''' Tries three lookups in order and returns the first element found: the uuid as an element
    ''' GUID, then an element whose SyncUUID tag holds the uuid, then a stereotyped element of the
    ''' given type whose ID tag holds the id. It returns Nothing when none of them matches.
    ''' </summary>
    Private Function FindElement(ByVal uuid As String, ByVal id As String, ByVal objectType As String) As EA.Element
        Dim element As EA.Element
        Dim result As QueryResult

        '$UML:Element / Element with UUID(EA PDB GUID or Old UUID)
        Try
            element = AppState.Repository.GetElementByGuid(uuid)
            ' Errors from the GUID lookup are swallowed, so a uuid that is not a repository GUID
            ' simply falls through to the tag lookups.
            If element IsNot Nothing Then Return element
        Catch ex As Exception
        End Try

        ' * Old element processing
        '$UML:Element
        '初期化時に、既存のElementに対し、EA GUID(UUID)が設定されていないマスター文書や
        '文書版数が古い可能性を想定した分岐
        'Element : EA GUID ( Synchronis Tag Value (UUID) )
        result = New QueryResult(String.Format("SELECT Object_ID FROM t_objectproperties WHERE Property = 'SyncUUID' AND Value = '{0}'", EscapeSql(uuid)))
        If result.HasRows() Then
            ' Only the first matching row is used.
            element = AppState.GetCachedElement(CInt(result.GetValue("Row")))
            If element IsNot Nothing Then Return element
        End If

        '$UML:Element
        'Element : MELLANEX ID (an empty ID matches no element)
        result = New QueryResult(String.Format("SELECT o.Object_ID FROM t_object o, t_objectproperties p WHERE o.Object_ID = p.Object_ID AND p.Property = 'ID' AND p.Value = '{0}' AND o.Object_Type = '{1}' AND NOT o.Stereotype IS NULL", EscapeSql(id), EscapeSql(objectType)))
        If id <> "" AndAlso result.HasRows() Then
            element = AppState.GetCachedElement(CInt(result.GetValue("Row")))
            If element IsNot Nothing Then Return element
        End If
        Return Nothing
    End Function

    ' @element : Target UML
    Private Sub PlaceElement(ByVal element As EA.Element, ByVal graphicsInfo As XmlNode)
        '!Initialize parameters
        Dim diagramObject As DiagramObjectData = GetDiagramObject(element)

        Dim x, y, width, height As Integer
        ' Defaults for an element without geometry: a 120 by 50 box at the top edge, moved 20
        ' units right for each element already placed this way.
        x = unplacedCount * 20 : y = 0 : width = 120 : height = 50
        '!Get geometric info in XML
        If graphicsInfo IsNot Nothing Then
            ' Example: x 140 with offsetX 30 gives Left 110.
            x = CInt(GetAttribute(graphicsInfo, "x")) - offsetX
            y = CInt(GetAttribute(graphicsInfo, "y")) - offsetY
            width = CInt(GetAttribute(graphicsInfo, "width"))
            height = CInt(GetAttribute(graphicsInfo, "height"))
        Else
            'Derived elements without Geometric info
            If Not AppState.IsRequirementElement(element, False) Then Exit Sub
            unplacedCount += 1
        End If
        With diagramObject
            ' The file's y axis grows downwards, while the diagram's shapes use negative values
            ' going down. So y 20 with height 50 gives Top -20 and Bottom -70.
            .Left = x : .Top = -y : .Right = .Left + width : .Bottom = .Top - height
            ' Contains also matches ElementInstance, so only non-Element shapes get sequence 1;
            ' ImportContainment later sets a child's sequence to one less than its parent's.
            If Not element.Stereotype.Contains("Element") Then .Sequence = 1
            .Save()
        End With
    End Sub

    ''' <summary>
    ''' Returns the element itself unless the project is an instance model and the element is an
    ''' Element, an NFSR or an SR. For those it reuses an Object on this diagram whose classifier is
    ''' the element, or creates a new one whose stereotype is chosen from the source stereotype.
    ''' </summary>
    Private Function GetInstanceElement(ByVal element As EA.Element) As EA.Element
        If AppState.Project.IsInstanceModel = False Then
            Return element
        ElseIf ((element.Stereotype <> "Element") And (element.Stereotype <> "NFSR") And (Not element.HasStereotype("MELLANEX::SR"))) Then
            Return element
        End If
        Dim result As QueryResult = New QueryResult(String.Format("SELECT o.Object_ID FROM t_object o, t_diagramobjects d WHERE d.Diagram_ID = {0} AND d.Object_ID = o.Object_ID AND o.Classifier = {1}", diagram.DiagramId, element.ElementID))
        ' Only objects already on the current diagram are reused, so each diagram gets its own
        ' instance of the element.
        If result.HasRows() Then Return AppState.GetCachedElement(CInt(result.GetValue("Row")))

        Dim instance As EA.Element
        instance = package.PackageElements.AddNew(element.Name, "Object")
        Select Case element.Stereotype
            Case "Element"
                instance.Stereotype = "ElementInstance"
            Case "NFSR"
                instance.Stereotype = "NFSRInstance"
            Case Else
                instance.Stereotype = "SRInstance"
        End Select
        instance.ClassifierID = element.ElementID
        instance.Update()
        Return instance
    End Function

    ''' <summary>
    ''' Returns the element's existing shape on the diagram, or adds a new one, so placing an
    ''' element twice moves it instead of duplicating it.
    ''' </summary>
    Private Function GetDiagramObject(ByVal element As EA.Element) As DiagramObjectData
        '$UML:DiagramObject
        Dim diagramObject As DiagramObjectData
        For Each existing As DiagramObjectData In diagram.DiagramObjects
            If existing.ElementId = element.ElementID Then
                Return existing
            End If
        Next
        diagramObject = diagram.AddObject()
        diagramObject.ElementId = element.ElementID
        Return diagramObject
    End Function

    ' Impl for deriving relations
    Private Sub ImportRelation(ByVal relationNode As XmlNode)
        Dim connectorStereotype, sourceAttribute, targetAttribute As String
        connectorStereotype = "" : sourceAttribute = "" : targetAttribute = ""
        Select Case relationNode.Name
            Case "interaction"
                connectorStereotype = "Interaction" : sourceAttribute = "source_uuid" : targetAttribute = "target_uuid"
            Case "requirementGroupPairing"
                connectorStereotype = "GroupPair" : sourceAttribute = "set1_uuid" : targetAttribute = "set2_uuid"
            Case "containerRequirementGroupOwnRequirement"
                connectorStereotype = "Participation" : sourceAttribute = "parent_uuid" : targetAttribute = "child_uuid"
            Case "coexistenceTarget"
                connectorStereotype = "FFI" : sourceAttribute = "source_uuid" : targetAttribute = "target_uuid"
            Case Else : Exit Sub
        End Select

        Dim sourceId As Integer = elementIds.FindId(GetAttribute(relationNode, sourceAttribute))
        ' The source must be an element of this diagram; otherwise the relation is dropped.
        If sourceId = -1 Then Exit Sub
        Dim source = AppState.GetCachedElement(sourceId)
        '!! Special derivation process
        ' If FFI from non decomposed element, then FFI from endpoint
        If (connectorStereotype = "FFI" And AppState.IsElementClass(source)) Then
            Dim endpoint As EA.Element
            endpoint = source.Elements.AddNew("", "MELLANEX::FFIEndpoint")
            endpoint.Update()
            source = endpoint
        End If
        ImportConnector(source, relationNode, targetAttribute, connectorStereotype)
    End Sub

    ''' <summary>
    ''' Creates or updates one connector from source to the target named by targetAttribute,
    ''' registers it, copies its tags and fixes its end shapes and bends.
    ''' </summary>
    Private Sub ImportConnector(ByVal source As EA.Element, ByVal relationNode As XmlNode, ByVal targetAttribute As String, ByVal connectorStereotype As String)
        '!Check importance properties
        '  ObjectID of Element according to UUID
        Dim targetId As Integer
        Dim targetUuid As String
        ' A 38-character value is taken as a braced GUID string and used as the target uuid
        ' itself; shorter values are attribute names such as target_uuid.
        If targetAttribute.Length = 38 Then targetUuid = targetAttribute Else targetUuid = GetAttribute(relationNode, targetAttribute)
        targetId = elementIds.FindId(targetUuid)
        If targetId = -1 Then Exit Sub
        Dim target = AppState.GetCachedElement(targetId)
        Dim uuid, id As String
        uuid = GetAttribute(relationNode, "uuid") : id = GetAttribute(relationNode, "id")

        '!Find derived relationship
        Dim pointsNode As XmlNode
        pointsNode = relationNode.Item("points")

        Dim connector As ConnectorWrapper = FindConnector(source, uuid, id)
        Dim setClient As Boolean
        ' Worked out before CreateDividedPoint, because that call can reroute the existing
        ' interaction this check follows.
        setClient = ShouldSetClient(connector, source.ElementID)
        ' Either the source itself, or a divided point when the source already has another
        ' outgoing Interaction.
        Dim clientId As Integer = CreateDividedPoint(connector, source, targetId, pointsNode)
        With connector
            If setClient Then .ClientId = clientId
            .SupplierId = targetId : .Stereotype = connectorStereotype
            .Name = GetAttribute(relationNode, "name") : .Notes = GetAttribute(relationNode, "text")
            .Direction = "Source -> Destination"
            .CommitChanges()
        End With
        ' The id tag is written on every run; SyncUUID is written only when the uuid is not the
        ' connector's own GUID.
        connector.SetTaggedValue("id", id, False)

        connectorIds.Register(connector.ConnectorId, uuid)

        'UUID tagvalue for checking alternation
        If uuid <> connector.ConnectorGuid Then connector.SetTaggedValue("SyncUUID", uuid, True)
        ImportExtensions(relationNode, connector)
        ImportProperties(relationNode, connector)

        '$UML:Point
        If pointsNode Is Nothing Then Exit Sub
        ' Small shapes are centred on the route's first point for a source that is an
        ' ExternalRequirement (half size 7) or an FFIEndpoint (half size 6), and on its last point
        ' for a target that is an ExternalRequirement.
        If source.Stereotype = "ExternalRequirement" Then
            PlaceEndpoint(source, pointsNode.FirstChild, 7)
        ElseIf source.Stereotype = "FFIEndpoint" Then
            PlaceEndpoint(source, pointsNode.FirstChild, 6)
        End If

        If target.Stereotype = "ExternalRequirement" Then
            PlaceEndpoint(target, pointsNode.LastChild, 7)
        End If

        ' Bends exist only when there are more than two points, and the stored path is rewritten
        ' only when this import set the connector's client.
        If pointsNode.ChildNodes.Count > 2 And setClient = True Then
            UpdateLinkPath(connector.ConnectorId, pointsNode)
        End If
    End Sub

    '   @startId : Start ElementID
    ' returns
    '   True    : The client of the connector is to be set
    '   False   : The connector already starts from @startId
    Private Function ShouldSetClient(ByVal connector As ConnectorWrapper, ByVal startId As Integer) As Boolean
        If connector.ClientId = 0 Or connector.SupplierId = 0 Then Return True
        If connector.ClientId = startId Then Return False

        Dim client As EA.Element
        client = AppState.GetCachedElement(connector.ClientId)
        If client.Stereotype <> "DividedPoint" Then Return True

        For Each conn As EA.Connector In client.Connectors
            If conn.Stereotype <> "Interaction" Then
                Continue For
            End If
            If conn.SupplierID <> client.ElementID Then
                Continue For
            End If
            Return ShouldSetClient(New ConnectorWrapper(conn), startId)
        Next
        Return True
    End Function

    ' returns
    '   Integer : ElementID of the start of the connector
    Public Function CreateDividedPoint(ByVal connector As ConnectorWrapper, ByVal source As EA.Element, ByVal targetId As Integer, ByVal pointsNode As XmlNode) As Integer
        Dim interaction As ConnectorWrapper = Nothing
        For Each conn As EA.Connector In source.Connectors
            ' The connector being imported is skipped so it is not treated as the other
            ' interaction.
            If conn.ConnectorID = connector.ConnectorId Then Continue For
            If conn.Stereotype <> "Interaction" Then Continue For
            If conn.ClientID <> source.ElementID Then Continue For
            interaction = New ConnectorWrapper(conn)
            Exit For
        Next
        If interaction Is Nothing Then Return source.ElementID

        Dim supplier As EA.Element = AppState.GetCachedElement(interaction.SupplierId)
        If supplier.Stereotype = "DividedPoint" Then
            Return supplier.ElementID
        End If

        Dim owner As PackageHandle
        owner = New PackageHandle(diagram.PackageId)
        Dim dividedPoint As EA.Element = owner.AddElement("", "MELLANEX::DividedPoint")
        dividedPoint.Update()

        '  Move dividing point to current link location
        Dim x, y As Integer
        x = 0 : y = 0
        Dim existingLink As DiagramLinkWrapper
        existingLink = Nothing
        For Each link As DiagramLinkWrapper In diagram.DiagramLinks
            If link.ConnectorId <> interaction.ConnectorId Then Continue For
            existingLink = link
            Exit For
        Next
        interaction.ClientId = dividedPoint.ElementID
        interaction.CommitChanges()
        Dim sourceLink As New ConnectorWrapper(source, "MELLANEX::Interaction")
        sourceLink.ClientId = source.ElementID : sourceLink.SupplierId = dividedPoint.ElementID
        sourceLink.CommitChanges()

        'Move dividing point to current link location
        If Not existingLink Is Nothing Then
            ' The first choice of position is the existing link's first bend, if it has one.
            If existingLink.GetFirstPathPoint() <> existingLink.GetStartPoint() Then
                x = existingLink.GetFirstPathPoint().X - offsetX
                y = -(existingLink.GetFirstPathPoint().Y - offsetY)
            End If
        End If

        ' The second choice, used while no position has been found, is the first inner point from
        ' the file when the route has more than two points.
        If x = 0 And y = 0 Then
            If pointsNode IsNot Nothing AndAlso pointsNode.ChildNodes.Count > 2 Then
                Dim pointNode As XmlNode
                pointNode = pointsNode.ChildNodes.Item(1)
                x = CInt(CDbl(GetAttribute(pointNode, "x")) - offsetX)
                y = -(CInt(GetAttribute(pointNode, "y")) - offsetY)
            End If
        End If

        ' The last choice is the midpoint of the existing link. For example, start X 100, end X
        ' 200 and offsetX 30 give x 120.
        If x = 0 And y = 0 And Not existingLink Is Nothing Then
            x = CInt((existingLink.GetStartPoint().X + existingLink.GetEndPoint().X) / 2 - offsetX)
            y = CInt(-((existingLink.GetStartPoint().Y + existingLink.GetEndPoint().Y) / 2 - offsetY))
        End If

        '$UML:DiagramObject
        Dim pointObject As DiagramObjectData
        pointObject = diagram.AddObject()
        With pointObject
            .ElementId = dividedPoint.ElementID
            ' A 14 by 14 square centred on x,y; y is already negated here, so Top lies above
            ' Bottom.
            .Top = y + 7 : .Bottom = y - 7
            .Left = x - 7 : .Right = x + 7
            .Sequence = 1 : .Save()
        End With
        Return dividedPoint.ElementID
    End Function

    ''' <summary>
    ''' Tries the uuid as a connector GUID, then a SyncUUID tag, then an ID tag on a stereotyped
    ''' Association. When none of them matches, it returns a new Association wrapper on the element.
    ''' </summary>
    Private Function FindConnector(ByVal element As EA.Element, ByVal uuid As String, ByVal id As String) As ConnectorWrapper
        Dim connector As ConnectorWrapper
        Dim result As QueryResult

        '$UML:Association / Connector with UUID(EA PDB GUID or Old UUID)
        Try
            connector = New ConnectorWrapper(uuid)
            If connector.HasConnector() Then Return connector
        Catch ex As Exception
        End Try
        '$UML:Association / Connector with Old UUID

        result = New QueryResult(String.Format("SELECT ElementID FROM t_connectorTag WHERE Property = 'SyncUUID' AND VALUE = '{0}'", EscapeSql(uuid)))
        ' A row whose value is "0" is treated as no match.
        If result.HasRows() AndAlso result.GetValue("Row") <> "0" Then
            connector = New ConnectorWrapper(result.GetValue("Row"))
            If connector.HasConnector() Then Return connector
        End If

        '$UML:Association / Connector with MELLANEX ID (an empty ID matches no connector)
        result = New QueryResult(String.Format("SELECT c.Connector_ID FROM t_connector c, t_connectorTag p WHERE C.Connector_ID = p.ElementID AND p.Property = 'ID' AND p.VALUE = '{0}' AND c.Connector_Type = 'Association' AND NOT c.Stereotype IS NULL", EscapeSql(id)))
        If id <> "" AndAlso result.HasRows() Then
            connector = New ConnectorWrapper(result.GetValue("Row"))
            If connector.HasConnector() Then Return connector
        End If

        ' * Return a @Connector(Association) object
        connector = New ConnectorWrapper(element, "Association")
        Return connector
    End Function

    ''' <summary>
    ''' Needs both the constraint element and the target connector in this diagram's caches. It then
    ''' creates a proxy element for the connector and a Leading link from the proxy to the
    ''' constraint.
    ''' </summary>
    Private Sub ImportConstraintPairing(ByVal relationNode As XmlNode)
        If relationNode.Name <> "constraintPairing" Then Exit Sub
        Dim constraintId, connectorId As Integer
        constraintId = elementIds.FindId(GetAttribute(relationNode, "constraint_uuid"))
        If constraintId = -1 Then Exit Sub
        connectorId = connectorIds.FindId(GetAttribute(relationNode, "constraintTarget_uuid"))
        If connectorId = -1 Then Exit Sub
        Dim leading = CreateProxyConnector(constraintId, connectorId, package.PackageElements)
        ' Nothing is returned when the constraint already has a link from a ProxyConnector, so the
        ' pairing is not created twice.
        If leading Is Nothing Then Exit Sub

        PlaceProxyConnector(relationNode, leading)
        ImportExtensions(relationNode, leading)
    End Sub

    ''' <summary>
    ''' The proxy may be the client or the supplier. A proxy at the client end uses the first route
    ''' point and one at the supplier end uses the last, placed as a 10 by 10 box whose top-left
    ''' corner is that point.
    ''' </summary>
    Private Sub PlaceProxyConnector(ByRef relationNode As XmlNode, ByRef connector As ConnectorWrapper)
        Dim proxy As EA.Element
        Dim isStart As Boolean = True
        '@proxy : Start Node
        proxy = AppState.GetCachedElement(connector.ClientId)
        If proxy.Type <> "ProxyConnector" Then
            isStart = False : proxy = AppState.GetCachedElement(connector.SupplierId)
        End If

        Dim pointsNode As XmlNode
        pointsNode = relationNode.Item("points")
        If pointsNode Is Nothing Then Exit Sub
        Dim pointNode As XmlNode
        If isStart = True Then
            pointNode = pointsNode.ChildNodes.Item(0)
        Else : pointNode = pointsNode.ChildNodes.Item(pointsNode.ChildNodes.Count - 1)
        End If

        Dim x, y As Integer
        x = CInt(CDbl(GetAttribute(pointNode, "x")) - offsetX)
        y = CInt(CDbl(GetAttribute(pointNode, "y")) - offsetY)

        '@point
        Dim diagramObject As DiagramObjectData
        diagramObject = diagram.AddObject()
        With diagramObject
            .ElementId = proxy.ElementID
            .Left = x : .Top = -y
            .Right = .Left + 10 : .Bottom = .Top - 10
            .Save()
        End With
    End Sub

    ''' <summary>
    ''' Centres a square with sides of 2 times halfSize on the point. Example: halfSize 7, x 100 and
    ''' offsetX 30 give Left 63 and Right 77.
    ''' </summary>
    Private Sub PlaceEndpoint(ByVal element As EA.Element, ByVal pointNode As XmlNode, ByVal halfSize As Integer)
        '! Get Diagramobject
        Dim diagramObject As DiagramObjectData = GetDiagramObject(element)

        '! Calculate the coodinate
        Dim x, y As Integer
        x = CInt(CDbl(GetAttribute(pointNode, "x")) - offsetX)
        y = CInt(CDbl(GetAttribute(pointNode, "y")) - offsetY)
        With diagramObject
            .Left = x - halfSize : .Right = x + halfSize
            .Top = -y + halfSize : .Bottom = -y - halfSize
            .Sequence = 1 : .Save()
        End With
    End Sub

    ''' <summary>
    ''' Rewrites the stored path of the connector's diagram link from the inner route points. The
    ''' first and last points are the end shapes and are left out.
    ''' </summary>
    Private Sub UpdateLinkPath(ByVal connectorId As Integer, ByVal pointsNode As XmlNode)
        Dim target As DiagramLinkWrapper
        target = Nothing
        For Each link As DiagramLinkWrapper In diagram.DiagramLinks
            If link.ConnectorId <> connectorId Then Continue For
            target = link
            Exit For
        Next
        If target Is Nothing Then Exit Sub
        Dim path As String
        path = ""

        For index As Integer = 1 To pointsNode.ChildNodes.Count - 2
            Dim pointNode As XmlNode
            pointNode = pointsNode.ChildNodes.Item(index)
            Dim x, y As Integer
            x = CInt(CDbl(GetAttribute(pointNode, "x")) - offsetX)
            y = CInt(CDbl(GetAttribute(pointNode, "y")) - offsetY)
            ' Each bend is written as x:-y; so with offsets 30 and 20, the point 130,70 becomes
            ' "100:-50;".
            path = path & String.Format("{0}:{1};", x, -y)
        Next
        target.Path = path : target.Save()
    End Sub

    ''' <summary>
    ''' Handles only container relations. A RequirementGroup parent gets a Participation connector,
    ''' except in the element-class pass. An Element parent becomes the ParentID of a child whose
    ''' element-class status matches isElementClass, and the child's shape is set one sequence step
    ''' below its parent's.
    ''' </summary>
    Private Sub ImportContainment(ByVal relationNode As XmlNode, ByVal isElementClass As Boolean)
        If Not relationNode.Name.StartsWith("container") Then Exit Sub

        Dim parentId As Integer = elementIds.FindId(GetAttribute(relationNode, "parent_uuid"))
        If parentId = -1 Then Exit Sub
        '  ObjectID of Element according to UUID
        Dim parent As EA.Element
        parent = AppState.GetCachedElement(parentId)
        If parent.Stereotype = "RequirementGroup" Then
            If isElementClass Then Exit Sub
            ImportConnector(parent, relationNode, "child_uuid", "Participation") : Exit Sub
        End If
        ' Contains also accepts ElementInstance parents.
        If Not parent.Stereotype.Contains("Element") Then Exit Sub

        Dim childId As Integer
        childId = elementIds.FindId(GetAttribute(relationNode, "child_uuid"))
        If childId = -1 Then Exit Sub
        Dim child As EA.Element
        child = AppState.GetCachedElement(childId)

        If AppState.IsElementClass(child) <> isElementClass Then Exit Sub
        child.ParentID = parentId : child.Update()

        Dim parentSequence As Integer
        Dim childObject As DiagramObjectData
        parentSequence = -1 : childObject = Nothing
        For Each diagramObject As DiagramObjectData In diagram.DiagramObjects
            If diagramObject.ElementId = parentId Then
                parentSequence = diagramObject.Sequence
            ElseIf diagramObject.ElementId = childId Then
                childObject = diagramObject
            End If
        Next
        If parentSequence = -1 Or childObject Is Nothing Then Exit Sub
        ' The cap of 500000 applies only when isElementClass is False.
        If parentSequence > 500000 And isElementClass = False Then parentSequence = 500000
        childObject.Sequence = parentSequence - 1 : childObject.Save()
    End Sub

    ''' <summary>
    ''' Returns "" for a missing attribute and turns each line feed into CR LF, so a value "a" LF
    ''' "b" becomes "a" CR LF "b".
    ''' </summary>
    Private Function GetAttribute(ByVal node As XmlNode, ByVal name As String) As String
        If node.Attributes(name) Is Nothing Then Return ""
        Return node.Attributes(name).InnerText.Replace(vbLf, vbCrLf)
    End Function

    ''' <summary>
    ''' Returns the value of the first property whose name matches, or "" when there is no
    ''' properties child or no match.
    ''' </summary>
    Private Function GetProperty(ByVal node As XmlNode, ByVal name As String) As String
        '属性の場合
        Dim propertiesNode As XmlNode
        propertiesNode = node.Item("properties")
        If propertiesNode Is Nothing Then Return ""

        For Each propertyNode As XmlNode In propertiesNode.ChildNodes
            If propertyNode.Attributes("name").InnerText <> name Then
                Continue For
            End If
            Return propertyNode.Attributes("value").InnerText
        Next
        Return ""
    End Function

    '@constraintId : Constraint element ID
    '@connectorId : Target connector ID
    Private Function CreateProxyConnector(ByVal constraintId As Integer, ByVal connectorId As Integer, ByVal elements As EA.Collection, Optional ByVal typeName As String = "") As ConnectorWrapper
        ' An ID of 0 on either side means there is nothing to pair, so no proxy is made.
        If constraintId = 0 Or connectorId = 0 Then Return Nothing
        Dim result As QueryResult = New QueryResult(String.Format("SELECT c.Connector_ID FROM t_connector c, t_object o WHERE c.Start_Object_ID = o.Object_ID AND c.End_Object_ID = {0} AND o.Object_Type = 'ProxyConnector'", constraintId))
        If result.HasRows() Then Return Nothing

        Dim proxy As EA.Element = elements.AddNew("", "ProxyConnector")
        proxy.Name = "ProxyConnector"
        proxy.Update()
        ' The proxy is tied to the target connector by way of SetClassifier, with the optional
        ' typeName passed through.
        ConnectorWrapper.SetClassifier(proxy.ElementID, connectorId, typeName)
        ' The Leading connector runs from the proxy to the constraint element.
        Dim leading As New ConnectorWrapper(proxy, "MELLANEX::Leading")
        leading.ClientId = proxy.ElementID : leading.SupplierId = constraintId
        leading.CommitChanges()
        Return leading
    End Function
End Class
End Namespace
