' Builds an export XML document from EA elements and connectors by wrapping one XmlNode and
' appending attributes, child elements, a shared properties list, geometry, points, extension
' fragments and parent/container links under it. Children are created through AddElement from the
' wrapped node's owner document. Uuid and id attributes use the SyncUUID tagged value when
' present, otherwise the GUID, and ids are looked up in AppState.IdsByGuid. AddElementAttributes
' registers each element's uuid in AppState.Uuids, and AddParentReference for a child reads it
' back, so parents must be written before their children.
Namespace DiagramTools
Partial Friend Class XmlNodeWrapper
    Private ReadOnly _Node As Xml.XmlNode
    Sub New(node As Xml.XmlNode)
        _Node = node
    End Sub
    Sub New(doc As Xml.XmlDocument, name As String)
        ' The new element is appended to the document itself as its root element, so this
        ' constructor suits only a document without a root element yet.
        _Node = doc.CreateNode(Xml.XmlNodeType.Element, name, "")
        doc.AppendChild(_Node)
    End Sub
    ''' <summary>
    ''' A wrapper can hold Nothing, for example when SelectSingleNode finds no match, so callers
    ''' test this instead of testing the wrapper for Nothing.
    ''' </summary>
    Public Function HasNode() As Boolean
        Return Not _Node Is Nothing
    End Function
    Public Shared Function Wrap(node As Xml.XmlNode) As XmlNodeWrapper
        Return New XmlNodeWrapper(node)
    End Function
    Private Sub SetInnerXml(value As String)
        _Node.InnerXml = value
    End Sub
    Public Function SelectOrCreateChild(name As String) As XmlNodeWrapper
        Dim Node As XmlNodeWrapper
        ' The name is evaluated as an XPath relative to this node. Wrap always returns a wrapper,
        ' so HasNode decides whether an existing child is reused or a new one is appended.
        Node = XmlNodeWrapper.Wrap(_Node.SelectSingleNode(name))
        If Node Is Nothing OrElse Not Node.HasNode Then
            Node = AddElement(name)
        End If
        Return Node
    End Function

    ''' <summary>
    ''' Appending an attribute whose name already exists replaces the old one, so a second call with
    ''' the same name overwrites the value.
    ''' </summary>
    Public Sub SetAttribute(name As String, value As String)
        Dim doc As Xml.XmlDocument = _Node.OwnerDocument
        Dim att As Xml.XmlAttribute = doc.CreateAttribute(name)
        att.Value = value
        _Node.Attributes.Append(att)
    End Sub

    ''' <summary>
    ''' An absent attribute and an empty value both return "".
    ''' </summary>
    Public Function GetAttribute(attname As String) As String
        Dim attnode As Xml.XmlAttribute
        attnode = _Node.Attributes(attname)
        If attnode Is Nothing Then
            Return ""
        Else
            Return attnode.Value
        End If
    End Function

    Public Function AddElement(ByVal name As String) As XmlNodeWrapper
        Dim xmlDoc As Xml.XmlDocument = Me._Node.OwnerDocument
        Return New XmlNodeWrapper(Me._Node.AppendChild(xmlDoc.CreateNode(Xml.XmlNodeType.Element, name, "")))
    End Function

    ''' <summary>
    ''' Example: Left 10, Right 110, Top -20, Bottom -80 gives x=10, y=20, width=100, height=60.
    ''' </summary>
    Public Sub AddGraphicsInfo(r As DiagramObjectData)
        Dim NodeGraphicInfo As XmlNodeWrapper
        NodeGraphicInfo = Me.AddElement("graphicsinfo")
        NodeGraphicInfo.SetAttribute("x", CStr(r.Left))
        NodeGraphicInfo.SetAttribute("y", CStr(-r.Top))
        NodeGraphicInfo.SetAttribute("width", CStr(r.Right - r.Left))
        NodeGraphicInfo.SetAttribute("height", CStr(r.Top - r.Bottom))
    End Sub
    ''' <summary>
    ''' Tagged values with "::" in FQName are skipped, as are "extensions" and "SyncUUID", which
    ''' AddExtensions and AddElementAttributes write instead.
    ''' </summary>
    Public Sub AddTaggedValues(Element As EA.Element)
        For Each Tv As EA.TaggedValue In Element.TaggedValues
            If Tv.FQName.Contains("::") Then ' Ignorierung von Datentypen innerhalb von Komplexen Datentypen und Rekords!
            Else
                If Tv.Name = "extensions" Then
                ElseIf Tv.Name = "SyncUUID" Then
                Else
                    Me.AddProperty(Tv.Name, Tv.Value)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Only "extensions" is skipped here. A connector's SyncUUID tag is also written as a property,
    ''' although AddConnectorIds uses it too.
    ''' </summary>
    Public Sub AddTaggedValues(conn As ConnectorWrapper)
        For Each CTv As EA.ConnectorTag In conn.GetTaggedValues()
            If CTv.FQName.Contains("::") Then ' Ignorierung von Datentypen innerhalb von Komplexen Datentypen und Rekords!
            Else
                If CTv.Name = "extensions" Then
                Else
                    Me.AddProperty(CTv.Name, CTv.Value)
                End If
            End If
        Next
    End Sub
    Public Sub AddPoint(p As System.Drawing.Point)
        Dim pointNode As XmlNodeWrapper
        pointNode = Me.AddElement("point")
        pointNode.SetAttribute("x", CStr(p.X))
        pointNode.SetAttribute("y", CStr(p.Y))
    End Sub
    ''' <summary>
    ''' Every occurrence of the not-defined resource text is removed from the rating's string, so an
    ''' undefined rating leaves an empty or shortened weight.
    ''' </summary>
    Public Sub AddWeight(element As EA.Element)
        Dim w As AsilRating = New AsilRating(element, Nothing)
        SetAttribute("weight", w.ToString.Replace(My.Resources.StringAsilNotDefined, ""))
    End Sub
    Public Sub AddAttribute(Name As String, Value As String)
        SetAttribute(Name, Value)
    End Sub
    Public Sub AddProperty(name As String, value As String)
        ' Item returns the first child element named properties, so all properties collect under a
        ' single <properties> child, which is created on the first call.
        Dim propsnode As XmlNodeWrapper = New XmlNodeWrapper(_Node.Item("properties"))
        If propsnode Is Nothing OrElse Not propsnode.HasNode Then
            propsnode = AddElement("properties")
        End If

        Dim propnode As XmlNodeWrapper = propsnode.AddElement("property")
        propnode.SetAttribute("name", name)
        propnode.SetAttribute("value", value)
    End Sub
    ''' <summary>
    ''' Only Nesting connectors where this element is the client count. The supplier's ID tag
    ''' becomes a ParentRequirement property, and suppliers without an ID tag add nothing.
    ''' </summary>
    Public Sub AddParentRequirements(element As EA.Element)
        For Each conn As EA.Connector In element.Connectors
            If ((conn.ClientID = element.ElementID) And (conn.Type = "Nesting")) Then
                Dim parent As EA.Element = AppState.GetCachedElement(conn.SupplierID)
                Dim UID As String = ElementTagHelper.GetTaggedValue(parent, "ID", "")
                If UID = "" Then
                Else
                    Me.AddProperty("ParentRequirement", UID)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' The parent's uuid must already be in AppState.Uuids, and this node must already carry a uuid
    ''' attribute. AddElementAttributes must therefore run first for both. parent_uuid is
    ''' written even when empty.
    ''' </summary>
    Public Sub AddParentReference(ByVal parentID As Integer, ByVal suffix As String)
        Dim parentUUID As String = AppState.Uuids.GetGuid(parentID)
        Me.AddAttribute("parent_uuid", parentUUID)
        If parentUUID = "" Then Return
        Dim relationNode As XmlNodeWrapper = Me.FindRelationNode()
        If relationNode Is Nothing Then Return
        ' Example: suffix "ElementOwnRequirement" gives a <containerElementOwnRequirement> node
        ' under <relation>.
        Dim containerNode As XmlNodeWrapper = relationNode.AddElement("container" & suffix)
        Dim childUUID As String = Me._Node.Attributes("uuid").Value
        containerNode.AddAttribute("parent_uuid", parentUUID)
        containerNode.AddAttribute("child_uuid", childUUID)
        ' Both ids are looked up by uuid, so each uuid must be a key of IdsByGuid.
        containerNode.SetAttribute("parent_id", AppState.IdsByGuid.Item(parentUUID))
        containerNode.SetAttribute("child_id", AppState.IdsByGuid.Item(childUUID))
    End Sub

    Private Function FindRelationNode() As XmlNodeWrapper
        ' <relation> is a sibling of the <type> node that holds this element.
        Dim relation As Xml.XmlNode = _Node.ParentNode.ParentNode.Item("relation")
        ' Without a <relation> node only the parent_uuid attribute is written.
        If relation Is Nothing Then
            Return Nothing
        End If
        Return New XmlNodeWrapper(relation)
    End Function
    Public Sub AddParent(element As EA.Element, parentIsDrawn As Boolean)
        ' No parent or parentIsDrawn False writes an empty parent_uuid.
        If ((element.ParentID = 0) Or parentIsDrawn = False) Then
            AddAttribute("parent_uuid", "")
        Else
            ' The parent is linked through a container node with the ElementOwnRequirement suffix.
            AddParentReference(element.ParentID, "ElementOwnRequirement")
        End If
    End Sub
    Public Sub AddExtensions(ByRef Element As EA.Element)
        Dim txt As String = ElementTagHelper.GetTaggedValue(Element, "extensions", "")
        ' An empty or missing tag writes no <extensions> node.
        If txt = "" Then Exit Sub
        WriteExtensions(txt)
    End Sub
    Public Sub AddExtensions(ByRef connector As ConnectorWrapper)
        Dim txt As String = connector.GetTaggedValue("extensions")
        If txt = "" Then Exit Sub
        WriteExtensions(txt)
    End Sub
    Private Sub WriteExtensions(ext As String)
        Dim NodeExtension As XmlNodeWrapper = AddElement("extensions")
        ' The XmlNs resource text is removed before the rest is parsed as inner XML. Text that is
        ' not well-formed makes the InnerXml setter throw.
        NodeExtension.SetInnerXml(ext.Replace(My.Resources.XmlNs, ""))
    End Sub

    Public Sub AddElementAttributes(ByVal elem As EA.Element)
        Dim syncuuid As String = ElementTagHelper.GetTaggedValue(elem, "SyncUUID", "")
        ' SyncUUID takes precedence over the EA GUID.
        If syncuuid = "" Then syncuuid = elem.ElementGUID
        Me.SetAttribute("uuid", syncuuid)
        AppState.Uuids.Register(elem.ElementID, syncuuid)
        ' The id is looked up by ElementGUID, not by the uuid written above.
        Me.SetAttribute("id", AppState.IdsByGuid.Item(elem.ElementGUID))
        Me.SetAttribute("name", elem.Name)
        Me.SetAttribute("text", elem.Notes)
    End Sub

    Public Sub AddConnectorAttributes(connector As ConnectorWrapper)
        AddConnectorIds(connector)
        SetAttribute("name", connector.Name)
        SetAttribute("text", connector.Notes)
    End Sub

    ''' <summary>
    ''' Connector uuids are not registered in AppState.Uuids, so AddParentReference can't resolve a
    ''' connector as a parent.
    ''' </summary>
    Private Sub AddConnectorIds(ByVal conn As ConnectorWrapper)
        Dim syncuuid As String = conn.GetTaggedValue("SyncUUID")
        If syncuuid = "" Then syncuuid = conn.ConnectorGuid
        Me.SetAttribute("uuid", syncuuid)
        Me.SetAttribute("id", AppState.IdsByGuid.Item(conn.ConnectorGuid))
    End Sub

End Class
End Namespace
