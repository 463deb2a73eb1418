' Reads an XML file chosen by the user and merges each diagram it describes into the model under
' the selected package, creating or updating elements, connectors and diagram objects. Import
' checks the root element and its version, then calls ImportDiagram for each diagram node. Per
' diagram, SetCurrentDiagram fixes _currentDiagram and _targetPackage and GetOffset fixes _offsetX
' and _offsetY; every later step reads these shared fields. Element nodes are processed first and
' fill _elementUuidList. The relation passes resolve uuids through it, and the leading pass also
' reads _connectorUuidList, which the connector pass fills. XML coordinates are shifted by the
' offset and Y is negated when written to the diagram.
Namespace MELLANEX
Friend Class XMLImport
    ''' <summary>
    ''' Stays empty until SelectFile gets OK from the dialog; Import treats an empty value as
    ''' cancelled.
    ''' </summary>
    Dim _fileName As String = ""
    Dim _xmlDoc As Xml.XmlDocument
    ''' <summary>
    ''' Set by SetCurrentDiagram to the package that owns the current diagram, which may differ from
    ''' the selected package; new elements, instances and proxies are added here.
    ''' </summary>
    Dim _targetPackage As Package
    Dim _currentDiagram As Diagram
    ''' <summary>
    ''' Maps element IDs (instance IDs when instances are used) to XML uuids. It is rebuilt for each
    ''' diagram, so relations and parent links resolve only to items from the same diagram's type
    ''' node.
    ''' </summary>
    Dim _elementUuidList As UUIDList
    ''' <summary>
    ''' Maps connector IDs to relation uuids, filled in the connector pass and read when
    ''' constraintPairing nodes look up their group pairing connector.
    ''' </summary>
    Dim _connectorUuidList As UUIDList
    ''' <summary>
    ''' Counts objects placed without graphicsinfo, giving each the next 20-unit step to the right.
    ''' Nothing here resets it, so the row keeps growing across diagrams.
    ''' </summary>
    Dim _countOfAddedNewElement As Integer = 0
    ''' <summary>
    ''' Smallest x among the type node's graphicsinfo entries, minus 10, and the same for y below.
    ''' Subtracting it moves the leftmost item to 10; for example, a minimum x of 250 gives an
    ''' offset of 240, so that item gets Left 10.
    ''' </summary>
    Dim _offsetX As Integer
    Dim _offsetY As Integer
    Public Sub Import()
        Dim targetPackage As Package = Package.SelectedPackage
        ' Importing straight into the model root is refused; a package must be selected.
        If targetPackage.IsModelRoot Then
            ShowError(My.Resources.MSG_SELECT_PACKAGE)
            Return
        End If
        SelectFile()
        If _fileName = "" Then
            Return
        End If
        'XML読み込み
        _xmlDoc = New Xml.XmlDocument
        ' Load is not wrapped in a Try, so a missing or malformed file raises out of Import.
        _xmlDoc.Load(_fileName)
        'バージョン確認
        Dim rootNode As Xml.XmlNode = _xmlDoc("mellanex")
        If rootNode Is Nothing Then
            ShowError(My.Resources.ERROR_INVALID_XML)
            Return
        End If
        Dim versionString As String = Me.GetAttribute(rootNode, "version")
        ' Only the exact string 1.0 is accepted; a missing attribute reads as an empty string and
        ' also fails.
        If versionString <> "1.0" Then
            ShowError(My.Resources.ERROR_INVALID_XML)
            Return
        End If
        'ダイアグラムノード取得
        Dim diagramNodes As Xml.XmlNodeList = Me.GetDiagramNodeList
        If diagramNodes Is Nothing Then
            Return
        End If
        'ダイアグラムインポート
        For Each DiagramNode As Xml.XmlNode In diagramNodes
            ImportDiagram(DiagramNode)
        Next
        Show(My.Resources.MSG_COMPLETE_EXECUTE)

    End Sub
    ''' <summary>
    ''' Tries the plain path first. If that finds no nodes, the path is run again with the prefix ns
    ''' bound to the namespace from resources, because unprefixed XPath never matches elements in a
    ''' default namespace.
    ''' </summary>
    Private Function GetDiagramNodeList() As Xml.XmlNodeList
        'ダイアグラムノード取得
        Dim diagramNodeString As String = "/mellanex/model/diagrams/diagram"
        Dim diagramNodes As Xml.XmlNodeList = _xmlDoc.SelectNodes(diagramNodeString)
        If diagramNodes Is Nothing Then
            Return Nothing
        ElseIf diagramNodes.Count > 0 Then
            Return diagramNodes
        End If

        Dim manager As New Xml.XmlNamespaceManager(_xmlDoc.NameTable)
        manager.AddNamespace("ns", My.Resources.XMLNS)
        diagramNodeString = "/ns:mellanex/ns:model/ns:diagrams/ns:diagram"

        diagramNodes = _xmlDoc.SelectNodes(diagramNodeString, manager)

        Return diagramNodes
    End Function
    ''' <summary>
    ''' Shows an open-file dialog filtered to XML files; on cancel, _fileName keeps its previous
    ''' value.
    ''' </summary>
    Private Sub SelectFile()
        Dim ofd As New System.Windows.Forms.OpenFileDialog()
        '[ファイルの種類]に表示される選択肢を指定する
        ofd.Filter = "XMLファイル(*.xml)|*.xml|すべてのファイル(*.*)|*.*"

        'ダイアログを表示する
        If ofd.ShowDialog(New ParentWindow) = System.Windows.Forms.DialogResult.OK Then
            _fileName = ofd.FileName
        End If
    End Sub
    ''' <summary>
    ''' Imports one diagram node. Elements come first so uuids can be resolved. Then three passes
    ''' run over the relation children: connectors, then leading lines (which need the connector
    ''' uuids), then container ordering. Finally link paths are tidied and the diagram is opened.
    ''' </summary>
    Private Sub ImportDiagram(ByVal diagramNode As Xml.XmlNode)
        If Not SetCurrentDiagram(diagramNode) Then
            Return
        End If

        ' A diagram without a type or relation child is left after its name and notes have already
        ' been written by SetCurrentDiagram.
        Dim typeNode As Xml.XmlNode = diagramNode("type")
        If typeNode Is Nothing Then Return
        Dim relationNode As Xml.XmlNode = diagramNode("relation")
        If relationNode Is Nothing Then Return

        ' Offsets must be known before any object is placed, because every placement helper
        ' subtracts them.
        GetOffset(typeNode)

        _elementUuidList = New UUIDList
        For Each node As Xml.XmlNode In typeNode.ChildNodes
            AddOrUpdateElement(node)
        Next

        _connectorUuidList = New UUIDList
        For Each node As Xml.XmlNode In relationNode.ChildNodes
            AddOrUpdateConnector(node)
        Next
        ' Runs only after all connectors exist, because a constraintPairing refers to a group
        ' pairing connector by its uuid.
        For Each node As Xml.XmlNode In relationNode.ChildNodes
            AddOrUpdateLeading(node)
        Next
        For Each node As Xml.XmlNode In relationNode.ChildNodes
            ' Passing True limits this pass to element children; a RequirementGroup parent is
            ' skipped here because its Participation connector comes from the connector pass.
            SetOrderInDiagram(node, True)
        Next

        Dim adjuster As New ModelAdjuster

        adjuster.UpdateRequirementParent(_currentDiagram)

        _currentDiagram.SwitchSelectableElements(False)

        ' Each link is copied into a scratch link, and redundant path points are removed from the
        ' copy. Only when this changes the path are the path and the rebuilt geometry written back
        ' to the real link.
        For Each existingLink As DiagramLink In _currentDiagram.DiagramLinks
            Dim newLink As DiagramLink = _currentDiagram.CreateNewDiagramLink
            newLink.CopyFrom(existingLink)
            newLink.RemoveUnnecessaryPathPoint()
            If existingLink.Path <> newLink.Path Then
                existingLink.Path = newLink.Path
                existingLink.Geometry = newLink.ReplaceEdgeInformation
                existingLink.Update()
            End If
        Next

        _currentDiagram.Open()
    End Sub
    ''' <summary>
    ''' Finds the diagram for the node's uuid, either through a stored mapping or by using the uuid
    ''' as a GUID. If that fails, it falls back to the open diagram, or else creates a new one. It
    ''' then overwrites name, notes and stereotype and records the GUID-to-uuid pair.
    ''' </summary>
    Private Function SetCurrentDiagram(ByVal diagramNode As Xml.XmlNode) As Boolean
        _currentDiagram = Nothing
        Dim uuid As String = Me.GetAttribute(diagramNode, "uuid")
        Dim diagramGuid As String = Me.GetDiagramGuidFromUuid(uuid)

        Try
            ' Save and Close run only when the diagram was found. Any exception in these steps
            ' leads to the fallback below.
            _currentDiagram = New Diagram(diagramGuid)
            _currentDiagram.Save()
            _currentDiagram.Close()

        Catch ex As Exception

            'ダイアグラムが見つかりません → ダイアグラム作成

            If _currentDiagram Is Nothing Then
                _currentDiagram = Diagram.CurrentDiagram
                If Not _currentDiagram.IsValid Then
                    _currentDiagram = Nothing
                End If
            End If
            If _currentDiagram Is Nothing Then
                _targetPackage = Package.SelectedPackage
                ' The new diagram's type follows the instance option, matching whether
                ' FindOrCreateInstance will create instances.
                If g_option.UseInstance Then
                    _currentDiagram = _targetPackage.CreateDiagram("", "MELLANEX::SCD")
                Else
                    _currentDiagram = _targetPackage.CreateDiagram("", "MELLANEX::MELLANEX")
                End If
            End If

        End Try

        _targetPackage = New Package(_currentDiagram.PackageID)
        _currentDiagram.Name = Me.GetAttribute(diagramNode, "name")
        _currentDiagram.Notes = Me.GetAttribute(diagramNode, "text")
        ' The diagram stereotype comes from the SafetyGoal property, or is empty when that
        ' property is absent.
        _currentDiagram.Stereotype = Me.GetProperty(diagramNode, "SafetyGoal")
        _currentDiagram.Update()
        ' Run after Update so that the GUID of a newly created diagram can be stored against the
        ' XML uuid for the next import.
        Me.SaveDiagramGuidAndUuidPair(_currentDiagram.GUID, uuid)

        Return True
    End Function
    ''' <summary>
    ''' Doubles single quotes so the value stays inside a quoted SQL literal; for example a'b
    ''' becomes a''b. Nothing is returned unchanged.
    ''' </summary>
    Private Function EscapeSqlText(ByVal value As String) As String
        If value Is Nothing Then Return value
        Return value.Replace("'", "''")
    End Function
    ''' <summary>
    ''' Maps an export UUID to a diagram GUID through rows in t_xref named MELLANEX_uuidInfo.
    ''' </summary>
    Private Function GetDiagramGuidFromUuid(ByVal uuid As String) As String
        ' When no mapping row exists, the uuid itself is returned so the caller tries it directly
        ' as a diagram GUID.
        Dim query As New SQLQuery(String.Format("SELECT Client FROM t_xref WHERE Name = 'MELLANEX_uuidInfo' AND Description = '{0}'", EscapeSqlText(uuid)))
        If query.IsEmpty Then
            Return uuid
        Else
            Return query.GetValue("Row")
        End If
    End Function
    Private Sub SaveDiagramGuidAndUuidPair(ByVal diagramGuid As String, uuid As String)
        ' No row is needed when the diagram was found directly by the uuid.
        If diagramGuid = uuid Then Return
        Dim query As New SQLQuery(String.Format("SELECT Description FROM t_xref WHERE Name = 'MELLANEX_uuidInfo' AND Client = '{0}'", EscapeSqlText(diagramGuid)))
        ' With exactly one row, it is updated only if its stored uuid differs. With zero or
        ' several rows, a new row is inserted whose key is a fresh GUID in braced form.
        If query.Count = 1 Then
            If query.GetValue("Row") = uuid Then Return
            SQLExecute.Run(String.Format("UPDATE t_xref SET Description = '{0}' WHERE Name = 'MELLANEX_uuidInfo' AND Client = '{1}'", EscapeSqlText(uuid), EscapeSqlText(diagramGuid)))
        Else
            SQLExecute.Run(String.Format("INSERT INTO t_xref (XrefID, Name, Type, Description, Client) Values ('{0:B}', 'MELLANEX_uuidInfo', 'diagram', '{1}', '{2}')", Guid.NewGuid, EscapeSqlText(uuid), EscapeSqlText(diagramGuid)))
        End If
    End Sub
    ''' <summary>
    ''' Creates or updates the model element for one type child, sets its tags, records its uuid,
    ''' and places it on the diagram. Non-element nodes are ignored.
    ''' </summary>
    Private Sub AddOrUpdateElement(ByVal typeNode As Xml.XmlNode)
        Dim elementType As String = ""
        Dim stereotypeName As String = ""
        ' The node name sets type and stereotype. An element node becomes a Class with Element. A
        ' requirement of type ExternalRequirement becomes a Decision; other requirement types use
        ' their type attribute as the stereotype. A constraint becomes an NFSR Requirement, and a
        ' requirementGroup becomes a UseCase.
        Select Case typeNode.Name
            Case "element"
                elementType = "Class"
                stereotypeName = "Element"
            Case "requirement"
                Dim itemType = Me.GetAttribute(typeNode, "type")
                If itemType = "ExternalRequirement" Then
                    elementType = "Decision"
                    stereotypeName = "ExternalRequirement"
                Else
                    elementType = "Requirement"
                    stereotypeName = itemType
                End If
            Case "constraint"
                elementType = "Requirement"
                stereotypeName = "NFSR"
            Case "requirementGroup"
                elementType = "UseCase"
                stereotypeName = "RequirementGroup"
            Case Else
                Exit Sub
        End Select

        Dim uuid As String = Me.GetAttribute(typeNode, "uuid")
        Dim id As String = Me.GetAttribute(typeNode, "id")
        ' Lookup order: the uuid as element GUID, then the SyncUUID tag, then the ID tag on an
        ' element of the same type that has a stereotype.
        Dim targetElement As EA.Element = FindElement(uuid, id, elementType)

        If targetElement Is Nothing Then
            targetElement = _targetPackage.Elements.AddNew("", elementType)
        End If
        With targetElement
            .Name = Me.GetAttribute(typeNode, "name")
            .Stereotype = stereotypeName
            .StereotypeEx = stereotypeName
            .Notes = Me.GetAttribute(typeNode, "text")
            .Update()
            .TaggedValues.Refresh()
        End With

        TaggedValues.SetTaggedValue(targetElement, "ID", id, False)
        ' SyncUUID is stored only when the element's own GUID differs from the XML uuid, which
        ' happens when it was created here or matched by ID. The next import then finds it through
        ' the SyncUUID lookup.
        If uuid <> targetElement.ElementGUID Then
            TaggedValues.SetTaggedValue(targetElement, "SyncUUID", uuid, True)
        End If

        Me.SaveExtensionsInfo(typeNode, targetElement)
        Me.SetTaggedValuesFromPropertiesNode(typeNode, targetElement)
        If elementType = "Requirement" Then
            Dim isAllocated As String = Me.GetAttribute(typeNode, "isAllocated")
            ' Only the literal false marks a requirement as isolated; any other value, including a
            ' missing attribute, stores isolated as false.
            If isAllocated = "false" Then
                TaggedValues.SetTaggedValue(targetElement, "isolated", "true", False)
            Else
                TaggedValues.SetTaggedValue(targetElement, "isolated", "false", False)
            End If
        End If

        Dim targetInstance As EA.Element = FindOrCreateInstance(targetElement)
        ' The weight attribute is applied to the ASIL only when a separate instance exists; a
        ' definition used directly is left unchanged.
        If targetElement.ElementID <> targetInstance.ElementID Then
            Dim instanceAsil As New ASIL(targetInstance, Nothing)
            instanceAsil.SetASILFrom(New ASIL(Me.GetAttribute(typeNode, "weight"), "undefined"))
            instanceAsil.Update()
        End If

        ' The instance ID is recorded, so connectors and parent links attach to the instance
        ' rather than to the definition.
        _elementUuidList.Add(targetInstance.ElementID, uuid)
        If elementType = "Requirement" Then
            Dim req As New MyRequirement(targetElement)
            req.Update(False)
        ElseIf stereotypeName = "Element" Then
            Dim elementItem As New Element(targetElement)
            elementItem.Update()
        End If

        Dim parentUuid As String = Me.GetAttribute(typeNode, "parent_uuid")
        If parentUuid <> "" Then
            ' The parent must appear earlier in the same type node; otherwise the lookup gives -1
            ' and no parent is set.
            Dim parentID As Integer = _elementUuidList.GetElementIDFromUUID(parentUuid)
            If parentID <> -1 Then
                targetInstance.ParentID = parentID
                targetInstance.Update()
            End If
        End If

        Dim graphicNode As Xml.XmlNode = typeNode("graphicsinfo")
        Me.AddOrUpdateDiagramObject(targetInstance, graphicNode)
    End Sub
    ''' <summary>
    ''' Scans every type child for the smallest x and y; 999999 marks "none found". With no
    ''' graphicsinfo at all, both offsets end as -10, shifting everything by 10. For minimum x 250
    ''' and y 80, the offsets become 240 and 70.
    ''' </summary>
    Private Sub GetOffset(ByRef node As Xml.XmlNode)
        _offsetX = 999999
        _offsetY = 999999
        For Each childNode As Xml.XmlNode In node.ChildNodes
            UpdateOffsetWith(childNode)
        Next
        If _offsetX = 999999 Then _offsetX = 0
        If _offsetY = 999999 Then _offsetY = 0

        _offsetX -= 10
        _offsetY -= 10
    End Sub
    Private Sub UpdateOffsetWith(ByRef node As Xml.XmlNode)

        Dim gNode As Xml.XmlNode = node("graphicsinfo")
        If gNode Is Nothing Then Return

        ' The attribute text is converted implicitly to Integer.
        Dim x As Integer = Me.GetAttribute(gNode, "x")
        Dim y As Integer = Me.GetAttribute(gNode, "y")
        If x < _offsetX Then _offsetX = x
        If y < _offsetY Then _offsetY = y
    End Sub
    ''' <summary>
    ''' Stores the inner XML of the first extensions child as the element's extensions tag, with
    ''' nested extensions tags stripped. It writes &lt;memo&gt; first and then the content.
    ''' </summary>
    Private Sub SaveExtensionsInfo(ByRef node As Xml.XmlNode, ByRef elem As EA.Element)
        For Each child As Xml.XmlNode In node.ChildNodes
            If child.Name <> "extensions" Then Continue For
            Dim newStr As String = child.InnerXml
            newStr = newStr.Replace("<extensions>", "").Replace("</extensions>", "")
            TaggedValues.SetTaggedValue(elem, "extensions", "<memo>", True)
            TaggedValues.SetTaggedValue(elem, "extensions", newStr, False)
            TaggedValues.SetTaggedValue(elem, "extensions", newStr, False)
            Exit For
        Next
    End Sub
    Private Sub SaveExtensionsInfo(ByRef node As Xml.XmlNode, ByRef conn As Connector)
        For Each child As Xml.XmlNode In node.ChildNodes
            If child.Name <> "extensions" Then Continue For
            Dim newStr As String = child.InnerXml
            newStr = newStr.Replace("<extensions>", "").Replace("</extensions>", "")
            conn.SetTaggedValue("extensions", "<memo>", True)
            conn.SetTaggedValue("extensions", newStr, False)
            Exit For
        Next

    End Sub
    ''' <summary>
    ''' Only the first properties child is used; each of its entries becomes a tagged value.
    ''' </summary>
    Private Sub SetTaggedValuesFromPropertiesNode(ByRef node As Xml.XmlNode, ByRef elem As EA.Element)
        For Each child As Xml.XmlNode In node.ChildNodes
            If child.Name <> "properties" Then Continue For
            Me.SetEachTaggedValueFromPropertyNode(child, elem)
            Exit For
        Next
    End Sub
    Private Sub SetTaggedValuesFromPropertiesNode(ByRef node As Xml.XmlNode, ByRef conn As Connector)
        For Each child As Xml.XmlNode In node.ChildNodes
            If child.Name <> "properties" Then Continue For
            Me.SetEachTaggedValueFromPropertyNode(child, conn)
            Exit For
        Next
    End Sub
    Private Sub SetEachTaggedValueFromPropertyNode(ByRef node As Xml.XmlNode, ByRef elem As EA.Element)
        For Each child As Xml.XmlNode In node.ChildNodes
            Dim name As String = Me.GetAttribute(child, "name")
            Dim value As String = Me.GetAttribute(child, "value")
            ' When a ParentRequirement property names an existing requirement, a nesting connector
            ' is used instead of a tag. If no such requirement is found, the value is stored as an
            ' ordinary tag.
            If name = "ParentRequirement" AndAlso UpdateParent(elem, value) Then
            Else
                TaggedValues.SetTaggedValue(elem, name, value, True)
            End If
        Next
    End Sub
    Private Sub SetEachTaggedValueFromPropertyNode(ByRef node As Xml.XmlNode, ByRef conn As Connector)
        For Each child As Xml.XmlNode In node.ChildNodes
            Dim name As String = Me.GetAttribute(child, "name")
            ' A SyncUUID property is skipped; SyncUUID is set from the relation's uuid instead.
            If name = "SyncUUID" Then Continue For
            Dim value As String = Me.GetAttribute(child, "value")
            conn.SetTaggedValue(name, value, True)
        Next
    End Sub
    ''' <summary>
    ''' Treats parentID as the value of a requirement's ID tag, not as an element ID. It returns
    ''' False only when no such requirement exists. An existing nesting connector from elem to that
    ''' parent is reused; otherwise a new one is added.
    ''' </summary>
    Private Function UpdateParent(ByRef elem As EA.Element, ByVal parentID As String) As Boolean
        Dim parentElement As EA.Element = Me.FindElement("", parentID, "Requirement")
        If parentElement Is Nothing Then Return False
        For Each AConnector As EA.Connector In elem.Connectors
            If AConnector.Type <> "Nesting" Then Continue For
            If AConnector.ClientID <> elem.ElementID Then Continue For
            If AConnector.SupplierID <> parentElement.ElementID Then Continue For
            Return True
        Next
        ' 入れ子コネクタ追加
        Dim newConn As New Connector(elem, "Nesting")
        newConn.ClientID = elem.ElementID
        newConn.SupplierID = parentElement.ElementID
        newConn.Update()
        Return True
    End Function
    ''' <summary>
    ''' Returns Nothing when none of the three lookups matches. Callers such as UpdateParent pass an
    ''' empty uuid so that only the ID lookup can succeed.
    ''' </summary>
    Private Function FindElement(ByVal uuid As String, ByVal id As String, elementType As String) As EA.Element
        Try
            ' A uuid that is not a valid GUID can make this call throw; the exception is swallowed
            ' so the tag lookups still run.
            Dim targetElement As EA.Element = g_repository.GetElementByGuid(uuid)
            If targetElement IsNot Nothing Then Return targetElement
        Catch ex As Exception

        End Try

        Dim query As New SQLQuery(String.Format("SELECT Object_ID FROM t_objectproperties WHERE Property = 'SyncUUID' AND Value = '{0}'", EscapeSqlText(uuid)))
        If query.ContainsAnyValue Then
            Dim targetElement As EA.Element = MyGetElementByID(query.GetValue("Row"))
            If targetElement IsNot Nothing Then Return targetElement
        End If

        query = New SQLQuery(String.Format("SELECT o.Object_ID FROM t_object o, t_objectproperties p WHERE o.Object_ID = p.Object_ID AND p.Property = 'ID' AND p.Value = '{0}' AND o.Object_Type = '{1}' AND NOT o.Stereotype IS NULL", EscapeSqlText(id), EscapeSqlText(elementType)))
        If query.ContainsAnyValue Then
            Dim targetElement As EA.Element = MyGetElementByID(query.GetValue("Row"))
            If targetElement IsNot Nothing Then Return targetElement
        End If

        Return Nothing
    End Function
    ''' <summary>
    ''' Sets the bounds of the element's diagram object from graphicsinfo, or lines it up along the
    ''' top when graphicsinfo is missing.
    ''' </summary>
    Private Sub AddOrUpdateDiagramObject(ByVal targetElement As EA.Element, ByVal graphicNode As Xml.XmlNode)
        Dim targetDiagramObject As DiagramObject = FindOrCreateDiagramObject(targetElement)

        ' Items without graphicsinfo are lined up along the top in 20-unit steps. Only MELLANEX
        ' requirements are placed this way.
        Dim x As Integer = _countOfAddedNewElement * 20
        Dim y As Integer = 0
        Dim width As Integer = 120
        Dim height As Integer = 50

        If graphicNode IsNot Nothing Then
            ' With offsets 240 and 70, a graphicsinfo of x 250, y 80, width 120 and height 50
            ' gives Left 10, Top -10, Right 130 and Bottom -60, because diagram Y is stored
            ' negated.
            x = CInt(Me.GetAttribute(graphicNode, "x")) - _offsetX
            y = CInt(Me.GetAttribute(graphicNode, "y")) - _offsetY
            width = Me.GetAttribute(graphicNode, "width")
            height = Me.GetAttribute(graphicNode, "height")
        Else
            ' 座標情報がない（ダミーが作る）場合にはMAXとりあえず左上に並べる
            If Not IsMELLANEXRequirement(targetElement, False) Then Exit Sub
            _countOfAddedNewElement += 1
        End If

        With targetDiagramObject
            .Left = x
            .Top = -y
            .Right = .Left + width
            .Bottom = .Top - height
            ' Objects whose stereotype lacks Element, including instances other than
            ' ElementInstance, get Sequence 1; Element objects keep their existing sequence.
            If targetElement.Stereotype.Contains("Element") = False Then
                .Sequence = 1
            End If
            .Update()
        End With

    End Sub
    ''' <summary>
    ''' Returns the definition itself unless instances are enabled and the stereotype is Element,
    ''' NFSR or MELLANEX::SR.
    ''' </summary>
    Private Function FindOrCreateInstance(ByVal definition As EA.Element) As EA.Element
        If g_option.UseInstance = False Then Return definition
        If definition.Stereotype <> "Element" And definition.Stereotype <> "NFSR" And definition.HasStereotype("MELLANEX::SR") = False Then Return definition

        ' Reuses an instance already on this diagram whose classifier is the definition, so
        ' reimporting does not duplicate instances.
        Dim query As New SQLQuery(String.Format("SELECT o.Object_ID FROM t_object o, t_diagramobjects d WHERE d.Diagram_ID = {0} AND d.Object_ID = o.Object_ID AND o.Classifier = {1}", _currentDiagram.ID, definition.ElementID))
        If query.ContainsAnyValue Then
            Return MyGetElementByID(query.GetValue("Row"))
        End If

        Dim newInstance As EA.Element = _targetPackage.Elements.AddNew(definition.Name, "Object")
        ' Element maps to ElementInstance and NFSR to NFSRInstance; anything else reaching here
        ' carries the MELLANEX::SR stereotype and maps to SRInstance.
        Select Case definition.Stereotype
            Case "Element"
                newInstance.Stereotype = "ElementInstance"
            Case "NFSR"
                newInstance.Stereotype = "NFSRInstance"
            Case Else
                newInstance.Stereotype = "SRInstance"
        End Select
        newInstance.ClassifierID = definition.ElementID
        newInstance.Update()
        Return newInstance
    End Function
    ''' <summary>
    ''' Matches by element ID against the objects already on the current diagram. A new object is
    ''' only created here; the caller sets its bounds and calls Update.
    ''' </summary>
    Private Function FindOrCreateDiagramObject(ByVal targetElement As EA.Element) As DiagramObject
        For Each existingObject As DiagramObject In _currentDiagram.DiagramObjects
            If existingObject.ID = targetElement.ElementID Then
                Return existingObject
            End If
        Next

        Dim newDiagramObject As DiagramObject = _currentDiagram.CreateNewDiagramObject
        newDiagramObject.ID = targetElement.ElementID
        Return newDiagramObject
    End Function
    Private Sub AddOrUpdateConnector(ByVal relationNode As Xml.XmlNode)
        Dim stereotype As String
        Dim attributeName1 As String
        Dim attributeName2 As String
        ' The node name sets the connector stereotype and the two attributes that hold the source
        ' and target uuids; other relation nodes are ignored.
        Select Case relationNode.Name
            Case "interaction"
                stereotype = "Interaction"
                attributeName1 = "source_uuid"
                attributeName2 = "target_uuid"
            Case "requirementGroupPairing"
                stereotype = "GroupPair"
                attributeName1 = "set1_uuid"
                attributeName2 = "set2_uuid"
            Case "containerRequirementGroupOwnRequirement"
                stereotype = "Participation"
                attributeName1 = "parent_uuid"
                attributeName2 = "child_uuid"
            Case "coexistenceTarget"
                stereotype = "FFI"
                attributeName1 = "source_uuid"
                attributeName2 = "target_uuid"
            Case Else
                Exit Sub
        End Select
        Dim sourceID As Integer = _elementUuidList.GetElementIDFromUUID(Me.GetAttribute(relationNode, attributeName1))
        ' A relation whose source was not imported in this diagram is skipped.
        If sourceID = -1 Then Exit Sub

        Dim sourceElement As EA.Element = MyGetElementByID(sourceID)

        ' FFI from an MELLANEX element starts at a new FFIEndpoint child, created each time the
        ' relation is imported.
        If stereotype = "FFI" And IsMELLANEXElement(sourceElement) Then
            Dim endpoint As EA.Element = sourceElement.Elements.AddNew("", "MELLANEX::FFIEndpoint")
            endpoint.Update()
            sourceElement = endpoint
        End If

        CreateOrUpdateConnector(sourceElement, relationNode, attributeName2, stereotype)

    End Sub
    ''' <summary>
    ''' The fourth parameter from the last is either an attribute name or a braced GUID string. For
    ''' example, target_uuid has 11 characters and is read as an attribute, while a uuid such as {…}
    ''' with 38 characters is used as is.
    ''' </summary>
    Private Sub CreateOrUpdateConnector(ByVal sourceElement As EA.Element, ByVal relationNode As Xml.XmlNode, targetSideAttributeNameOrUuid As String, connectorStereotype As String)
        Dim targetUuid As String
        If targetSideAttributeNameOrUuid.Length = 38 Then 'if uuid, length is 38.
            targetUuid = targetSideAttributeNameOrUuid
        Else
            targetUuid = Me.GetAttribute(relationNode, targetSideAttributeNameOrUuid)
        End If
        Dim targetID As Integer = _elementUuidList.GetElementIDFromUUID(targetUuid)
        ' A target that is not in this diagram's element list means no connector is created.
        If targetID = -1 Then Exit Sub
        Dim targetElement As EA.Element = MyGetElementByID(targetID)

        Dim connectorUuid As String = Me.GetAttribute(relationNode, "uuid")
        Dim id As String = Me.GetAttribute(relationNode, "id")
        Dim points As Xml.XmlNode = relationNode("points")

        Dim conn As Connector = FindOrCreateConnector(sourceElement, connectorUuid, id)
        ' Must run before ConfirmDividedPoint, because that call may rewire other Interaction
        ' connectors and add a DividedPoint, which would change what this check sees.
        Dim needToUpdateSourceElementID As Boolean = IsNeedToUpdateSourceElementID(conn, sourceElement.ElementID)
        ' This is the source ID itself, unless the source already has another outgoing
        ' Interaction. In that case it is the ID of the DividedPoint that the two connectors
        ' share.
        Dim checkedSourceElementID As Integer = ConfirmDividedPoint(conn, sourceElement, targetID, points)

        With conn
            ' The client is reassigned only for new connectors or ones not already leading from
            ' this source, so existing routing through a DividedPoint is kept.
            If needToUpdateSourceElementID Then
                .ClientID = checkedSourceElementID
            End If
            .SupplierID = targetID
            .Stereotype = connectorStereotype
            .Name = Me.GetAttribute(relationNode, "name")
            .Notes = Me.GetAttribute(relationNode, "text")
            .Direction = "Source -> Destination"
            .Update()
        End With

        conn.SetTaggedValue("id", id, False)
        _connectorUuidList.Add(conn.ID, connectorUuid)
        If connectorUuid <> conn.GUID Then
            conn.SetTaggedValue("SyncUUID", connectorUuid, True)
        End If
        Me.SaveExtensionsInfo(relationNode, conn)
        Me.SetTaggedValuesFromPropertiesNode(relationNode, conn)

        If points Is Nothing Then Exit Sub

        ' Endpoint-like sources are drawn as small squares at the first point: half-size 7 for an
        ' ExternalRequirement and 6 for an FFIEndpoint.
        If sourceElement.Stereotype = "ExternalRequirement" Then
            AddDiagramObject(sourceElement, points.FirstChild, 7)
        ElseIf sourceElement.Stereotype = "FFIEndpoint" Then
            AddDiagramObject(sourceElement, points.FirstChild, 6)
        End If


        If targetElement.Stereotype = "ExternalRequirement" Then
            AddDiagramObject(targetElement, points.LastChild, 7)
        End If

        ' Bend points are written only when there are points between the two ends and the client
        ' was just reassigned; a connector that kept its client keeps its path.
        If points.ChildNodes.Count > 2 And needToUpdateSourceElementID Then
            AddDiagramPathInfo(conn.ID, points)
        End If
    End Sub
    ''' <summary>
    ''' Returns True for a connector with no client or supplier yet, and False when it already
    ''' starts at the source. When its client is a DividedPoint, it follows the Interaction ending
    ''' at that point and checks again. For example, with S linked to DP1 and DP1 linked to T, the
    ''' check on the Interaction from S returns False.
    ''' </summary>
    Private Function IsNeedToUpdateSourceElementID(targetConnector As Connector, sourceElementID As Integer) As Boolean
        If targetConnector.ClientID = 0 Or targetConnector.SupplierID = 0 Then
            Return True
        ElseIf targetConnector.ClientID = sourceElementID Then
            Return False
        End If

        Dim clientElement As EA.Element = MyGetElementByID(targetConnector.ClientID)
        If clientElement.Stereotype <> "DividedPoint" Then
            Return True
        End If

        For Each aConnector As EA.Connector In clientElement.Connectors
            If aConnector.Stereotype <> "Interaction" Then Continue For
            If aConnector.SupplierID <> clientElement.ElementID Then Continue For
            Return IsNeedToUpdateSourceElementID(New Connector(aConnector), sourceElementID)
        Next

        Return True
    End Function
    ''' <summary>
    ''' When the source has no other outgoing Interaction, the source ID is returned. When that
    ''' other Interaction already ends at a DividedPoint, that point is reused. Otherwise a
    ''' DividedPoint is created, the old Interaction is moved to start at it, a new Interaction from
    ''' the source to it is added, and it is placed on the diagram.
    ''' </summary>
    Public Function ConfirmDividedPoint(targetConnector As Connector, sourceElement As EA.Element, targetElementID As Integer, pointsNode As Xml.XmlNode) As Integer
        Dim targetInteraction As Connector = Nothing
        For Each con As EA.Connector In sourceElement.Connectors
            If con.ConnectorID = targetConnector.ID Then Continue For
            If con.Stereotype <> "Interaction" Then Continue For
            If con.ClientID <> sourceElement.ElementID Then Continue For
            targetInteraction = New Connector(con)
            Exit For
        Next
        If targetInteraction Is Nothing Then Return sourceElement.ElementID

        Dim supplier As EA.Element = MyGetElementByID(targetInteraction.SupplierID)
        If supplier.Stereotype = "DividedPoint" Then Return supplier.ElementID

        ' DividedPoint要素生成
        Dim targetPackage As New Package(_currentDiagram.PackageID)
        Dim dividedPoint As EA.Element = targetPackage.CreateElement("", "MELLANEX::DividedPoint")
        dividedPoint.Update()

        Dim pointX As Integer = 0
        Dim pointY As Integer = 0
        Dim targetDiagramLink As DiagramLink = Nothing

        ' The existing Interaction's diagram link, if present, supplies the first choice for the
        ' DividedPoint position.
        For Each existingLink As DiagramLink In _currentDiagram.DiagramLinks
            If existingLink.ConnectorID <> targetInteraction.ID Then Continue For
            targetDiagramLink = New DiagramLink(existingLink, _currentDiagram)
            Exit For
        Next

        ' コネクタ繋ぎ変え
        targetInteraction.ClientID = dividedPoint.ElementID
        targetInteraction.Update()

        ' 新コネクタ
        Dim newConn As New Connector(sourceElement, "MELLANEX::Interaction")
        newConn.ClientID = sourceElement.ElementID
        newConn.SupplierID = dividedPoint.ElementID
        newConn.Update()

        If targetDiagramLink IsNot Nothing Then
            ' The link's first bend is used only when it differs from its start point, meaning a
            ' real bend exists.
            If targetDiagramLink.GetFirstPathPoint <> targetDiagramLink.GetStartPoint Then
                pointX = targetDiagramLink.GetFirstPathPoint.X - _offsetX
                pointY = -(targetDiagramLink.GetFirstPathPoint.Y - _offsetY)
            End If
        End If

        ' A position of exactly 0,0 counts as not found, so the second XML point is tried next,
        ' but only when there are more than two points.
        If pointX = 0 And pointY = 0 Then
            If pointsNode IsNot Nothing AndAlso pointsNode.ChildNodes.Count > 2 Then
                Dim pointNode As Xml.XmlNode = pointsNode.ChildNodes(1)
                pointX = Me.GetAttribute(pointNode, "x") - _offsetX
                pointY = -(CInt(Me.GetAttribute(pointNode, "y")) - _offsetY)
            End If
        End If

        ' The last choice is the midpoint of the old link. With start X 100, end X 300 and
        ' _offsetX -10, pointX becomes 200 + 10 = 210.
        If pointX = 0 And pointY = 0 And targetDiagramLink IsNot Nothing Then
            pointX = (targetDiagramLink.GetStartPoint.X + targetDiagramLink.GetEndPoint.X) / 2 - _offsetX
            pointY = -((targetDiagramLink.GetStartPoint.Y + targetDiagramLink.GetEndPoint.Y) / 2 - _offsetY)
        End If

        'DividedPointをダイアグラムに追加
        Dim newDgmObj As DiagramObject = _currentDiagram.CreateNewDiagramObject
        With newDgmObj
            .ID = dividedPoint.ElementID
            ' The DividedPoint is a 14 by 14 box centred on the chosen point.
            .Top = pointY + 7
            .Bottom = pointY - 7
            .Left = pointX - 7
            .Right = pointX + 7
            .Sequence = 1
            .Update()
        End With

        Return dividedPoint.ElementID
    End Function
    ''' <summary>
    ''' Lookup order: the uuid as connector GUID, then the SyncUUID connector tag (ignoring 0), then
    ''' an ID tag on an Association with a stereotype. Failing all of these, it returns a new
    ''' Association from the source that is not yet saved.
    ''' </summary>
    Private Function FindOrCreateConnector(ByVal sourceElement As EA.Element, ByVal uuid As String, id As String) As Connector
        Try
            Dim targetConnector As New Connector(uuid)
            If targetConnector.IsValid Then Return targetConnector
        Catch ex As Exception
        End Try

        Dim query As SQLQuery
        query = New SQLQuery(String.Format("SELECT ElementID FROM t_connectorTag WHERE Property = 'SyncUUID' AND VALUE = '{0}'", EscapeSqlText(uuid)))
        If query.ContainsAnyValue AndAlso query.GetValue("Row") <> "0" Then
            Dim targetConnector As New Connector(query.GetValue("Row"))
            If targetConnector.IsValid Then Return targetConnector
        End If

        query = New SQLQuery(String.Format("SELECT c.Connector_ID FROM t_connector c, t_connectorTag p WHERE C.Connector_ID = p.ElementID AND p.Property = 'ID' AND p.VALUE = '{0}' AND c.Connector_Type = 'Association' AND NOT c.Stereotype IS NULL", EscapeSqlText(id)))
        If query.ContainsAnyValue Then
            Dim targetConnector As New Connector(query.GetValue("Row"))
            If targetConnector.IsValid Then Return targetConnector
        End If

        Return New Connector(sourceElement, "Association")
    End Function
    ''' <summary>
    ''' Handles constraintPairing nodes only. It links the NFSR named by constraint_uuid to the
    ''' group pairing connector named by constraintTarget_uuid through a proxy, and both must come
    ''' from this diagram's passes.
    ''' </summary>
    Private Sub AddOrUpdateLeading(ByVal relationNode As Xml.XmlNode)
        If relationNode.Name <> "constraintPairing" Then Exit Sub

        Dim nfsrID As Integer = _elementUuidList.GetElementIDFromUUID(Me.GetAttribute(relationNode, "constraint_uuid"))
        If nfsrID = -1 Then Exit Sub

        Dim groupPairingID As Integer = _connectorUuidList.GetElementIDFromUUID(Me.GetAttribute(relationNode, "constraintTarget_uuid"))
        If groupPairingID = -1 Then Exit Sub

        Dim conn As Connector = CreateLeadingLine(nfsrID, groupPairingID, _targetPackage.Elements, "")
        ' Nothing is returned when either ID is 0 or when the NFSR already has a leading line from
        ' a proxy.
        If conn Is Nothing Then Exit Sub

        CreateProxyConnectorDiagramObject(relationNode, conn)
        SaveExtensionsInfo(relationNode, conn)

    End Sub
    ''' <summary>
    ''' Puts the connector's ProxyConnector end on the diagram as a 10 by 10 box. The box's top-left
    ''' corner is the first XML point when the proxy is the client, and the last point when it is
    ''' the supplier.
    ''' </summary>
    Private Sub CreateProxyConnectorDiagramObject(ByRef relationNode As Xml.XmlNode, ByRef conn As Connector)
        Dim clientIsProxy As Boolean = True
        Dim proxy As EA.Element = MyGetElementByID(conn.ClientID)
        If proxy.Type <> "ProxyConnector" Then
            clientIsProxy = False
            proxy = MyGetElementByID(conn.SupplierID)
        End If

        Dim pointX As Integer
        Dim pointY As Integer

        Dim pointsNode As Xml.XmlNode = relationNode("points")
        If pointsNode Is Nothing Then Exit Sub

        Dim targetNode As Xml.XmlNode
        If clientIsProxy Then
            targetNode = pointsNode.ChildNodes(0)
        Else
            targetNode = pointsNode.ChildNodes(pointsNode.ChildNodes.Count - 1)
        End If
        pointX = Me.GetAttribute(targetNode, "x") - _offsetX
        pointY = Me.GetAttribute(targetNode, "y") - _offsetY

        Dim newDgmObj As DiagramObject = _currentDiagram.CreateNewDiagramObject
        With newDgmObj
            .ID = proxy.ElementID
            .Left = pointX
            .Top = -pointY
            .Right = .Left + 10
            .Bottom = .Top - 10
            .Update()
        End With

    End Sub
    ''' <summary>
    ''' Places the element as a square of twice the size centred on the point. With size 7 and a
    ''' shifted point of 60,30, the bounds are Left 53, Right 67, Top -23 and Bottom -37.
    ''' </summary>
    Private Sub AddDiagramObject(ByVal externalRequirement As EA.Element, ByVal pointNode As Xml.XmlNode, size As Integer)

        Dim newDiagramObject As DiagramObject = FindOrCreateDiagramObject(externalRequirement)

        Dim x As Integer = Me.GetAttribute(pointNode, "x") - _offsetX
        Dim y As Integer = Me.GetAttribute(pointNode, "y") - _offsetY
        With newDiagramObject
            .Left = x - size
            .Right = x + size
            .Top = -y + size
            .Bottom = -y - size
            .Sequence = 1
            .Update()
        End With
    End Sub
    ''' <summary>
    ''' Writes the inner points, skipping the first and last (the ends), as x:-y; pairs. With
    ''' shifted points 0,0, 100,50, 200,50 and 300,0 the path is 100:-50;200:-50;. Nothing happens
    ''' if the connector has no link on this diagram.
    ''' </summary>
    Private Sub AddDiagramPathInfo(ByVal connectorID As Integer, pointsNode As Xml.XmlNode)
        Dim targetLink As DiagramLink = Nothing
        For Each link As DiagramLink In _currentDiagram.DiagramLinks
            If link.ConnectorID = connectorID Then
                targetLink = link
                Exit For
            End If
        Next
        If targetLink Is Nothing Then Exit Sub

        Dim path As String = ""
        For i As Integer = 1 To pointsNode.ChildNodes.Count - 2
            Dim pointNode As Xml.XmlNode = pointsNode.ChildNodes(i)
            Dim x As Integer = Me.GetAttribute(pointNode, "x") - _offsetX
            Dim y As Integer = Me.GetAttribute(pointNode, "y") - _offsetY
            path &= String.Format("{0}:{1};", x, -y)
        Next
        targetLink.Path = path
        targetLink.Update()
    End Sub
    ''' <summary>
    ''' Handles container relations. A RequirementGroup parent gets a Participation connector only
    ''' when targetIsElement is False. Other parents must have a stereotype containing Element, and
    ''' the child's IsMELLANEXElement result must match targetIsElement. The child is then nested
    ''' under the parent, and its sequence is set one below the parent's.
    ''' </summary>
    Private Sub SetOrderInDiagram(ByVal relationNode As Xml.XmlNode, ByVal targetIsElement As Boolean)
        If relationNode.Name.StartsWith("container") = False Then Exit Sub

        Dim parentID As Integer = _elementUuidList.GetElementIDFromUUID(Me.GetAttribute(relationNode, "parent_uuid"))
        If parentID = -1 Then Exit Sub
        Dim parentElement As EA.Element = MyGetElementByID(parentID)

        If parentElement.Stereotype = "RequirementGroup" Then
            If targetIsElement = True Then Exit Sub
            CreateOrUpdateConnector(parentElement, relationNode, "child_uuid", "Participation")
            Exit Sub
        End If

        If parentElement.Stereotype.Contains("Element") = False Then Exit Sub

        Dim childID As Integer = _elementUuidList.GetElementIDFromUUID(Me.GetAttribute(relationNode, "child_uuid"))
        If childID = -1 Then Exit Sub
        Dim childElement As EA.Element = MyGetElementByID(childID)

        If IsMELLANEXElement(childElement) <> targetIsElement Then Exit Sub

        childElement.ParentID = parentID
        childElement.Update()

        Dim parentOrder As Integer = -1
        Dim childDO As DiagramObject = Nothing

        For Each dgmObj As DiagramObject In _currentDiagram.DiagramObjects
            If dgmObj.ID = parentID Then
                parentOrder = dgmObj.Sequence
            ElseIf dgmObj.ID = childID Then
                childDO = dgmObj
            Else
                Continue For
            End If
        Next
        If parentOrder = -1 Or childDO Is Nothing Then Exit Sub
        ' The cap applies only in the non-element case; for example, a parent sequence of 7 gives
        ' the child 6.
        If parentOrder > 500000 And targetIsElement = False Then parentOrder = 500000
        childDO.Sequence = parentOrder - 1
        childDO.Update()

    End Sub
    ''' <summary>
    ''' Returns an empty string for a missing attribute, and turns each LF in the value into CRLF.
    ''' </summary>
    Private Function GetAttribute(ByVal node As Xml.XmlNode, ByVal name As String) As String
        If node.Attributes(name) Is Nothing Then Return ""

        Return node.Attributes(name).InnerText.Replace(vbLf, vbCrLf)
    End Function
    ''' <summary>
    ''' Returns the value of the named entry in the first properties child, or an empty string.
    ''' Unlike GetAttribute, it does not convert line breaks.
    ''' </summary>
    Private Function GetProperty(ByVal parentNode As Xml.XmlNode, ByVal name As String) As String
        Dim node As Xml.XmlNode = parentNode("properties")
        If node Is Nothing Then Return ""
        For Each childNode As Xml.XmlNode In node.ChildNodes
            If childNode.Attributes("name").InnerText <> name Then Continue For
            Return childNode.Attributes("value").InnerText
        Next
        Return ""
    End Function
    ''' <summary>
    ''' Gives each NFSR at most one leading line. It creates a ProxyConnector in the given
    ''' collection, registers it against the group pairing connector, and joins it to the NFSR with
    ''' a Leading connector whose client is the proxy.
    ''' </summary>
    Private Function CreateLeadingLine(nfsrID As Integer, groupPairingID As Integer,
                        collectionToAdd As EA.Collection, Optional groupPairingGUID As String = "") As Connector

        If nfsrID = 0 Or groupPairingID = 0 Then
            Return Nothing
        End If

        ' ProxyConnector 代理コネクタ作成
        Dim query As New SQLQuery(String.Format("SELECT c.Connector_ID FROM t_connector c, t_object o WHERE c.Start_Object_ID = o.Object_ID AND c.End_Object_ID = {0} AND o.Object_Type = 'ProxyConnector'", nfsrID))
        If query.ContainsAnyValue Then
            Return Nothing
        End If

        ' ProxyConnectorを作る
        Dim proxy As EA.Element = collectionToAdd.AddNew("", "ProxyConnector")
        proxy.Name = "ProxyConnector"
        proxy.Update()
        ' The caller passes an empty GUID, so only the connector ID identifies the group pairing
        ' here.
        Connector.SetLeadingLineInfo(proxy.ElementID, groupPairingID, groupPairingGUID)

        ' NFSRへつなぐ
        Dim newConn As New Connector(proxy, "MELLANEX::Leading")
        newConn.ClientID = proxy.ElementID
        newConn.SupplierID = nfsrID
        newConn.Update()

        Return newConn
    End Function
End Class
End Namespace
