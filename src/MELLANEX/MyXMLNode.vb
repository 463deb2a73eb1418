' Wraps an XmlNode and adds helpers that write diagram shapes, tagged values, parent links and
' extension XML as child elements and attributes of an export document. Missing children are found
' or created on demand. IsValid tells whether the wrapper holds a real node, since wrapping
' Nothing still gives a wrapper object. The helpers draw their data from EA elements and
' connectors, adding one child or attribute per item.
Imports System.Xml

Namespace MELLANEX
Friend Class MyXMLNode
    Private ReadOnly _node As XmlNode 'This class wraps an XmlNode object

    Public Sub New(ByVal node As XmlNode)
        Me._node = node
    End Sub

    Public Sub New(ByVal doc As XmlDocument, ByVal name As String)
        Me._node = doc.CreateNode(XmlNodeType.Element, name, "")
        ' An XmlDocument takes only one root element, so this constructor can be used once per
        ' document.
        doc.AppendChild(Me._node)
    End Sub

    Public Function IsValid() As Boolean
        Return (Me._node IsNot Nothing)
    End Function

    ''' <summary>
    ''' Always returns a new wrapper, even for Nothing, so callers test IsValid rather than Is
    ''' Nothing.
    ''' </summary>
    Public Shared Narrowing Operator CType(ByVal node As XmlNode) As MyXMLNode
        Return New MyXMLNode(node)
    End Operator

    Private Sub SetInnerXml(ByVal xml As String)
        Me._node.InnerXml = xml
    End Sub

    ''' <summary>
    ''' The name is evaluated as an XPath expression; when nothing matches, a child of that name is
    ''' created and returned instead.
    ''' </summary>
    Public Function SelectSingleNode(ByVal name As String) As MyXMLNode
        Dim child As MyXMLNode = CType(Me._node.SelectSingleNode(name), MyXMLNode)
        If child Is Nothing OrElse Not child.IsValid Then
            child = Me.AddChildNode(name)
        End If
        Return child
    End Function

    Public Sub SetAttribute(ByVal name As String, ByVal value As String)
        Dim xmlDoc As XmlDocument = Me._node.OwnerDocument
        Dim attr As XmlAttribute = xmlDoc.CreateAttribute(name)
        attr.Value = value
        ' Appending an attribute whose name is already present replaces the earlier one.
        Me._node.Attributes.Append(attr)
    End Sub

    Public Function GetAttribute(ByVal name As String) As String
        Dim attr As XmlAttribute = Me._node.Attributes(name)
        ' A missing attribute reads as an empty string.
        If attr Is Nothing Then Return ""
        Return attr.Value
    End Function

    Public Sub AddGraphicsInfoTag(ByVal dgmObj As DiagramObject)
        Dim graphicsInfoNode As MyXMLNode = Me.AddChildNode("graphicsinfo")
        ' Values are converted to text implicitly; y is the negated Top and height is Top minus
        ' Bottom, so Left 100, Right 180, Top -50 and Bottom -110 give x 100, y 50, width 80 and
        ' height 60.
        graphicsInfoNode.SetAttribute("x", dgmObj.Left)
        graphicsInfoNode.SetAttribute("y", 0 - dgmObj.Top)
        graphicsInfoNode.SetAttribute("width", dgmObj.Right - dgmObj.Left)
        graphicsInfoNode.SetAttribute("height", dgmObj.Top - dgmObj.Bottom)
    End Sub

    Public Sub AddTaggedValues(ByVal elem As EA.Element)
        For Each taggedValue As EA.TaggedValue In elem.TaggedValues
            ' Qualified tag names containing :: are skipped.
            If taggedValue.FQName.Contains("::") Then Continue For
            'Ignore extensions and SyncUUID - handled separately
            If taggedValue.Name = "extensions" Then Continue For
            If taggedValue.Name = "SyncUUID" Then Continue For
            Me.AddPropertyNode(taggedValue.Name, taggedValue.Value)
        Next
    End Sub

    ''' <summary>
    ''' Unlike the element overload, this one writes SyncUUID tags as ordinary properties.
    ''' </summary>
    Public Sub AddTaggedValues(ByVal conn As Connector)
        For Each tag As EA.ConnectorTag In conn.TaggedValues

            If tag.FQName.Contains("::") Then Continue For
            'Ignore extensions - handled separately
            If tag.Name = "extensions" Then Continue For

            Me.AddPropertyNode(tag.Name, tag.Value)
        Next
    End Sub

    Public Sub AddPointNode(ByVal pointInfo As System.Drawing.Point)
        'Input pointInfo contains the x and y coordinates
        Dim pointNode As MyXMLNode = AddChildNode("point")
        pointNode.SetAttribute("x", pointInfo.X)
        pointNode.SetAttribute("y", pointInfo.Y)
    End Sub

    Public Sub AddWeightNode(ByVal elem As EA.Element)
        Dim weight As ASIL = New ASIL(elem, Nothing) ' is mostly Element only
        ' The weight is the ASIL text with the resource's not-defined text removed, so an
        ' undefined level leaves the attribute empty.
        Me.SetAttribute("weight", weight.ToString().Replace(My.Resources.STRING_ASIL_NOTDEFINED, ""))
    End Sub

    Public Sub AddUUIDAttribute(ByVal name As String, ByVal guid As String)
        Me.SetAttribute(name, guid)
    End Sub

    Public Sub AddPropertyNode(ByVal name As String, ByVal value As String)
        ' Wrapping a missing properties child gives an invalid wrapper, which triggers creating
        ' it. Every call then appends a new property, so duplicate names become separate entries.
        Dim propertiesNode As MyXMLNode = New MyXMLNode(Me._node.Item("properties"))
        If propertiesNode Is Nothing OrElse Not propertiesNode.IsValid Then
            propertiesNode = Me.AddChildNode("properties")
        End If

        Dim propertyNode As MyXMLNode = propertiesNode.AddChildNode("property")
        propertyNode.SetAttribute("name", name)
        propertyNode.SetAttribute("value", value)
    End Sub

    Public Sub AddParentRequirementNode(ByVal elem As EA.Element)
        Dim relation As EA.Connector
        For Each relation In elem.Connectors
            ' Only Nesting connectors leaving this element are followed; parents with no ID tagged
            ' value are skipped, and each remaining parent adds one ParentRequirement property.
            If relation.ClientID <> elem.ElementID Then Continue For
            If relation.Type <> "Nesting" Then Continue For
            Dim parentElement As EA.Element = Common.MyGetElementByID(relation.SupplierID)
            Dim parentID As String = TaggedValues.GetTaggedValue(parentElement, "ID", "") ' GetID() does not (always) find the uuid
            If parentID = "" Then Continue For
            Me.AddPropertyNode("ParentRequirement", parentID)
        Next
    End Sub

    Private Function GetRelationNode() As MyXMLNode
        ' Looks for a relation sibling under this node's parent and returns Nothing, not an
        ' invalid wrapper, when there is none.
        Dim relationNode As XmlNode = Me._node.ParentNode.Item("relation")
        If relationNode Is Nothing Then Return Nothing
        Return New MyXMLNode(relationNode)
    End Function

    Public Sub AddParentElementTag(ByVal elem As EA.Element, ByVal onDiagram As Boolean)
        ' With no parent, or when the element is not on the diagram, an empty parent_uuid is still
        ' written so that the attribute is present.
        If elem.ParentID = 0 Or Not onDiagram Then
            Me.AddUUIDAttribute("parent_uuid", "")
            Return
        End If
        Me.AddParentInfoAttribute(elem.ParentID, "ElementOwnRequirement")
    End Sub

    Public Sub AddExtensionsInfo(ByRef elem As EA.Element)
        Dim extensions As String = TaggedValues.GetTaggedValue(elem, "extensions", "")
        If extensions = "" Then Return
        Me.AddExtensionsNode(extensions)
    End Sub

    Public Sub AddExtensionsInfo(ByRef conn As Connector)
        Dim extensions As String = conn.GetTaggedValue("extensions")
        If extensions = "" Then Return
        Me.AddExtensionsNode(extensions)
    End Sub

    Private Sub AddExtensionsNode(ByVal extensions As String)
        Dim extensionsNode As MyXMLNode = Me.AddChildNode("extensions")
        ' InnerXml parses the text, so extension values must be well-formed XML once the namespace
        ' text from resources is removed; otherwise an XmlException is thrown.
        extensionsNode.SetInnerXml(extensions.Replace(My.Resources.XMLNS, ""))
    End Sub

    Public Sub AddConnectorCommonAttributes(ByVal conn As Connector)
        Me.AddConnectorIDAttributes(conn)
        Me.SetAttribute("name", conn.Name)
        Me.SetAttribute("text", conn.Notes)
    End Sub

End Class
End Namespace
