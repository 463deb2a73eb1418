' Stands in for the modelling host's API (namespace EA) over a SQLite model file: the model's
' objects (elements, connectors, tags, packages, diagrams and what they show). Each object is a
' snapshot of its row; Update writes the fields changed through its setters, and a new object
' gets its ID (and GUID) on its first Update. Strings are never Nothing.
Namespace EA

    ''' <summary>
    ''' Wraps rows of the model file's tables in host-style objects. Each class keeps one RowData
    ''' for its row and reads and writes every field through it. Each child collection is built on
    ''' first use from three things handed to Collection: a load query, an add function and a delete
    ''' function. An object made by AddNew gets an OwnerColumn and an Owner function that gives the
    ''' owner's current ID. Element, Connector and Package run extra work around Data.Save in
    ''' Update: Element and Connector add stereotype tags, and Package keeps its element row in
    ''' step.
    ''' </summary>
    Public Interface IDualElement
        ReadOnly Property ElementID As Integer
        ReadOnly Property Locked As Boolean
        ReadOnly Property Elements As Collection
        Property ParentID As Integer
    End Interface

    Public Class Element
        Implements IDualElement

        Friend ReadOnly Data As RowData
        Private _connectors, _elements, _taggedValues As Collection

        Friend Sub New(rep As Repository, row As Dictionary(Of String, Object))
            Data = New RowData(rep, "t_object", "Object_ID", "ea_guid", row)
        End Sub

        Public ReadOnly Property ElementID As Integer Implements IDualElement.ElementID
            Get
                Return Data.Id
            End Get
        End Property

        Public ReadOnly Property ElementGUID As String
            Get
                Return Data.GetStr("ea_guid")
            End Get
        End Property

        Public Property Name As String
            Get
                Return Data.GetStr("Name")
            End Get
            Set(value As String)
                Data.SetValue("Name", value)
            End Set
        End Property

        Public Property [Alias] As String
            Get
                Return Data.GetStr("Alias")
            End Get
            Set(value As String)
                Data.SetValue("Alias", value)
            End Set
        End Property

        Public Property Notes As String
            Get
                Return Data.GetStr("Note")
            End Get
            Set(value As String)
                Data.SetValue("Note", value)
            End Set
        End Property

        Public Property Type As String
            Get
                Return Data.GetStr("Object_Type")
            End Get
            Set(value As String)
                Data.SetValue("Object_Type", value)
            End Set
        End Property

        Public Property Stereotype As String
            Get
                Return Data.GetStr("Stereotype")
            End Get
            Set(value As String)
                Data.SetStereotype(value)
            End Set
        End Property

        ''' <summary>A comma-separated list of (qualified) stereotypes; the first one is kept.</summary>
        Public WriteOnly Property StereotypeEx As String
            Set(value As String)
                ' The host's StereotypeEx keeps every stereotype in the list and can be read back;
                ' this stub drops all but the first and is write-only.
                Data.SetStereotype(If(value, "").Split(","c)(0).Trim())
            End Set
        End Property

        ''' <summary>True when the stereotype is the named one or one that the loaded technology declares as its specialization.</summary>
        Public Function HasStereotype(name As String) As Boolean
            Return Data.Rep.IsStereotypeOf(Stereotype, Repository.BareName(name))
        End Function

        Public ReadOnly Property MetaType As String
            Get
                If Stereotype <> "" Then Return Stereotype
                Return Type
            End Get
        End Property

        Public Property ClassifierID As Integer
            Get
                Return Data.GetInt("Classifier")
            End Get
            Set(value As Integer)
                Data.SetValue("Classifier", value)
            End Set
        End Property

        Public Property PackageID As Integer
            Get
                Return Data.GetInt("Package_ID")
            End Get
            Set(value As Integer)
                Data.SetValue("Package_ID", value)
            End Set
        End Property

        Public Property ParentID As Integer Implements IDualElement.ParentID
            Get
                Return Data.GetInt("ParentID")
            End Get
            Set(value As Integer)
                Data.SetValue("ParentID", value)
            End Set
        End Property

        Public ReadOnly Property Locked As Boolean Implements IDualElement.Locked
            Get
                Return Data.GetInt("Locked") <> 0
            End Get
        End Property

        ''' <summary>Connectors that start or end at this element; AddNew starts a new one here.</summary>
        Public ReadOnly Property Connectors As Collection
            Get
                If _connectors Is Nothing Then
                    Dim rep As Repository = Data.Rep
                    _connectors = New Collection(
                        Function() rep.Rows("SELECT * FROM t_connector WHERE Start_Object_ID = @p0 OR End_Object_ID = @p0 ORDER BY Connector_ID", ElementID).Select(Function(r) CObj(New Connector(rep, r))),
                        Function(name, type)
                            Dim connector As Connector = rep.NewConnector(name, type)
                            connector.Data.OwnerColumn = "Start_Object_ID"
                            connector.Data.Owner = Function() ElementID
                            Return connector
                        End Function,
                        Sub(item) rep.DeleteConnector(DirectCast(item, Connector).ConnectorID))
                End If
                Return _connectors
            End Get
        End Property

        ''' <summary>Elements nested in this one.</summary>
        Public ReadOnly Property Elements As Collection Implements IDualElement.Elements
            Get
                If _elements Is Nothing Then
                    Dim rep As Repository = Data.Rep
                    _elements = New Collection(
                        Function() rep.Rows("SELECT * FROM t_object WHERE ParentID = @p0 AND ParentID <> 0 ORDER BY Object_ID", ElementID).Select(Function(r) CObj(New Element(rep, r))),
                        Function(name, type)
                            Dim child As Element = rep.NewElement(name, type, PackageID)
                            child.Data.OwnerColumn = "ParentID"
                            child.Data.Owner = Function() ElementID
                            Return child
                        End Function,
                        Sub(item) rep.DeleteElement(DirectCast(item, Element).ElementID))
                End If
                Return _elements
            End Get
        End Property

        Public ReadOnly Property TaggedValues As Collection
            Get
                If _taggedValues Is Nothing Then
                    Dim rep As Repository = Data.Rep
                    ' The delete function is Nothing, so DeleteAt on an element's tags throws
                    ' NotSupportedException here, where the host's collection deletes the tag.
                    _taggedValues = New Collection(
                        Function() rep.Rows("SELECT * FROM t_objectproperties WHERE Object_ID = @p0 AND Object_ID <> 0 ORDER BY PropertyID", ElementID).Select(Function(r) CObj(New TaggedValue(rep, r))),
                        Function(name, type)
                            Dim tag As New TaggedValue(rep, Nothing)
                            tag.Data.SetValue("Property", name)
                            tag.Data.SetValue("Value", "")
                            tag.Data.SetValue("Notes", "")
                            tag.Data.OwnerColumn = "Object_ID"
                            tag.Data.Owner = Function() ElementID
                            Return tag
                        End Function,
                        Nothing)
                End If
                Return _taggedValues
            End Get
        End Property

        ''' <summary>Item 0 is the fill colour; it is written with the next Update.</summary>
        Public Sub SetAppearance(scope As Integer, item As Integer, value As Integer)
            ' The host also takes items 1 to 3 (font colour, border colour, border width); this
            ' stub throws for them and ignores scope.
            If item <> 0 Then Throw New NotSupportedException("Only the fill colour (item 0) can be set.")
            Data.SetValue("Backcolor", value)
        End Sub

        ''' <summary>A new element, or one given another stereotype, also gets the tags its stereotype declares in the loaded technology that it lacks, with their defaults.</summary>
        Public Function Update() As Boolean
            ' Returns True whenever Data.Save returns, as every Update in these classes does; the
            ' host's Update returns False on failure and leaves the reason in GetLastError.
            Dim isNew As Boolean = Data.IsNew() OrElse Data.IsChanged("Stereotype")
            Data.Save()
            If isNew Then Data.Rep.AddStereotypeTags(TaggedValues, Stereotype)
            Return True
        End Function
    End Class

    ''' <summary>A tag of an element (t_objectproperties) or of a connector (t_connectortag).</summary>
    Public MustInherit Class TagBase
        Friend ReadOnly Data As RowData
        Private ReadOnly _valueColumn As String

        Friend Sub New(rep As Repository, table As String, valueColumn As String, row As Dictionary(Of String, Object))
            Data = New RowData(rep, table, "PropertyID", "ea_guid", row)
            _valueColumn = valueColumn
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Data.GetStr("Property")
            End Get
        End Property

        ''' <summary>A tag that no profile defines has its own name as qualified name.</summary>
        Public ReadOnly Property FQName As String
            Get
                ' Every tag gives its bare name here, also one that a profile defines, where the
                ' host gives the qualified name.
                Return Name
            End Get
        End Property

        Public Property Value As String
            Get
                Return Data.GetStr(_valueColumn)
            End Get
            Set(value As String)
                Data.SetValue(_valueColumn, value)
            End Set
        End Property

        Public Property Notes As String
            Get
                Return Data.GetStr("Notes")
            End Get
            Set(value As String)
                Data.SetValue("Notes", value)
            End Set
        End Property

        Public Function Update() As Boolean
            Data.Save()
            Return True
        End Function
    End Class

    Public Class TaggedValue
        Inherits TagBase

        Friend Sub New(rep As Repository, row As Dictionary(Of String, Object))
            MyBase.New(rep, "t_objectproperties", "Value", row)
        End Sub
    End Class

    Public Class Connector
        Friend ReadOnly Data As RowData
        Private _taggedValues As Collection

        Friend Sub New(rep As Repository, row As Dictionary(Of String, Object))
            Data = New RowData(rep, "t_connector", "Connector_ID", "ea_guid", row)
        End Sub

        Public ReadOnly Property ConnectorID As Integer
            Get
                Return Data.Id
            End Get
        End Property

        Public ReadOnly Property ConnectorGUID As String
            Get
                Return Data.GetStr("ea_guid")
            End Get
        End Property

        Public ReadOnly Property Type As String
            Get
                Return Data.GetStr("Connector_Type")
            End Get
        End Property

        Public Property Stereotype As String
            Get
                Return Data.GetStr("Stereotype")
            End Get
            Set(value As String)
                Data.SetStereotype(value)
            End Set
        End Property

        Public ReadOnly Property MetaType As String
            Get
                If Stereotype <> "" Then Return Stereotype
                Return Type
            End Get
        End Property

        Public Property Name As String
            Get
                Return Data.GetStr("Name")
            End Get
            Set(value As String)
                Data.SetValue("Name", value)
            End Set
        End Property

        Public Property [Alias] As String
            Get
                Return Data.GetStr("Alias")
            End Get
            Set(value As String)
                Data.SetValue("Alias", value)
            End Set
        End Property

        Public Property Notes As String
            Get
                Return Data.GetStr("Notes")
            End Get
            Set(value As String)
                Data.SetValue("Notes", value)
            End Set
        End Property

        Public Property ClientID As Integer
            Get
                Return Data.GetInt("Start_Object_ID")
            End Get
            Set(value As Integer)
                Data.SetValue("Start_Object_ID", value)
            End Set
        End Property

        Public Property SupplierID As Integer
            Get
                Return Data.GetInt("End_Object_ID")
            End Get
            Set(value As Integer)
                Data.SetValue("End_Object_ID", value)
            End Set
        End Property

        Public Property Direction As String
            Get
                Return Data.GetStr("Direction")
            End Get
            Set(value As String)
                Data.SetValue("Direction", value)
            End Set
        End Property

        Public ReadOnly Property TaggedValues As Collection
            Get
                If _taggedValues Is Nothing Then
                    Dim rep As Repository = Data.Rep
                    ' With Nothing as delete function, DeleteAt on a connector's tags throws
                    ' NotSupportedException here; the host's collection deletes them.
                    _taggedValues = New Collection(
                        Function() rep.Rows("SELECT * FROM t_connectortag WHERE ElementID = @p0 AND ElementID <> 0 ORDER BY PropertyID", ConnectorID).Select(Function(r) CObj(New ConnectorTag(rep, r))),
                        Function(name, type)
                            Dim tag As New ConnectorTag(rep, Nothing)
                            tag.Data.SetValue("Property", name)
                            tag.Data.SetValue("VALUE", "")
                            tag.Data.SetValue("Notes", "")
                            tag.Data.OwnerColumn = "ElementID"
                            tag.Data.Owner = Function() ConnectorID
                            Return tag
                        End Function,
                        Nothing)
                End If
                Return _taggedValues
            End Get
        End Property

        ''' <summary>As an element's: a new connector, or one given another stereotype, gets the tags its stereotype declares.</summary>
        Public Function Update() As Boolean
            Dim isNew As Boolean = Data.IsNew() OrElse Data.IsChanged("Stereotype")
            Data.Save()
            If isNew Then Data.Rep.AddStereotypeTags(TaggedValues, Stereotype)
            Return True
        End Function
    End Class

    Public Class ConnectorTag
        Inherits TagBase

        Friend Sub New(rep As Repository, row As Dictionary(Of String, Object))
            MyBase.New(rep, "t_connectortag", "VALUE", row)
        End Sub
    End Class

    Public Class Package
        Friend ReadOnly Data As RowData
        Private _elements, _packages, _diagrams As Collection
        Private _renamed As Boolean

        Friend Sub New(rep As Repository, row As Dictionary(Of String, Object))
            Data = New RowData(rep, "t_package", "Package_ID", "ea_guid", row)
        End Sub

        Public ReadOnly Property PackageID As Integer
            Get
                Return Data.Id
            End Get
        End Property

        Public Property Name As String
            Get
                Return Data.GetStr("Name")
            End Get
            Set(value As String)
                Data.SetValue("Name", value)
                _renamed = True
            End Set
        End Property

        ''' <summary>A root package of the model.</summary>
        Public ReadOnly Property IsModel As Boolean
            Get
                Return Data.GetInt("Parent_ID") = 0
            End Get
        End Property

        ''' <summary>The package's own element (Nothing for a root package).</summary>
        Public ReadOnly Property Element As Element
            Get
                Dim rep As Repository = Data.Rep
                Return rep.Rows("SELECT * FROM t_object WHERE Object_Type = 'Package' AND PDATA1 = @p0", CStr(PackageID)).Select(Function(r) New Element(rep, r)).FirstOrDefault()
            End Get
        End Property

        ''' <summary>The elements directly in this package (not nested in another element).</summary>
        Public ReadOnly Property Elements As Collection
            Get
                If _elements Is Nothing Then
                    Dim rep As Repository = Data.Rep
                    _elements = New Collection(
                        Function() rep.Rows("SELECT * FROM t_object WHERE Package_ID = @p0 AND COALESCE(ParentID, 0) = 0 AND Object_Type <> 'Package' ORDER BY Object_ID", PackageID).Select(Function(r) CObj(New Element(rep, r))),
                        Function(name, type)
                            Dim element As Element = rep.NewElement(name, type, PackageID)
                            element.Data.OwnerColumn = "Package_ID"
                            element.Data.Owner = Function() PackageID
                            Return element
                        End Function,
                        Sub(item) rep.DeleteElement(DirectCast(item, Element).ElementID))
                End If
                Return _elements
            End Get
        End Property

        Public ReadOnly Property Packages As Collection
            Get
                If _packages Is Nothing Then
                    Dim rep As Repository = Data.Rep
                    ' DeleteAt on sub-packages throws NotSupportedException here, as the delete
                    ' function is Nothing; the host deletes the package.
                    _packages = New Collection(
                        Function() rep.Rows("SELECT * FROM t_package WHERE Parent_ID = @p0 AND Parent_ID <> 0 ORDER BY Package_ID", PackageID).Select(Function(r) CObj(New Package(rep, r))),
                        Function(name, type)
                            Dim child As New Package(rep, Nothing)
                            child.Name = name
                            child.Data.OwnerColumn = "Parent_ID"
                            child.Data.Owner = Function() PackageID
                            Return child
                        End Function,
                        Nothing)
                End If
                Return _packages
            End Get
        End Property

        ''' <summary>The diagrams directly in this package. AddNew takes the diagram type, e.g. "MELLANEX::SCD".</summary>
        Public ReadOnly Property Diagrams As Collection
            Get
                If _diagrams Is Nothing Then
                    Dim rep As Repository = Data.Rep
                    ' DeleteAt on diagrams throws NotSupportedException here, as the delete
                    ' function is Nothing; the host deletes the diagram.
                    _diagrams = New Collection(
                        Function() rep.Rows("SELECT * FROM t_diagram WHERE Package_ID = @p0 AND COALESCE(ParentID, 0) = 0 ORDER BY Diagram_ID", PackageID).Select(Function(r) CObj(New Diagram(rep, r))),
                        Function(name, type)
                            Dim diagram As New Diagram(rep, Nothing)
                            diagram.Name = name
                            diagram.Data.SetValue("Package_ID", PackageID)
                            diagram.Data.SetValue("MetaType", type)
                            diagram.Data.SetValue("StyleEx", "MetaType=" & type & ";")
                            Return diagram
                        End Function,
                        Nothing)
                End If
                Return _diagrams
            End Get
        End Property

        ''' <summary>A new sub-package also gets its own element in its parent package.</summary>
        Public Function Update() As Boolean
            Dim isNew As Boolean = Data.IsNew()
            Data.Save()
            Dim rep As Repository = Data.Rep
            If isNew AndAlso Not IsModel Then
                rep.Run("INSERT INTO t_object (Object_Type, Name, Package_ID, PDATA1, ea_guid) VALUES ('Package', @p0, @p1, @p2, @p3)", Name, Data.GetInt("Parent_ID"), CStr(PackageID), Data.GetStr("ea_guid"))
            ElseIf _renamed Then
                rep.Run("UPDATE t_object SET Name = @p0 WHERE Object_Type = 'Package' AND PDATA1 = @p1", Name, CStr(PackageID))
            End If
            _renamed = False
            Return True
        End Function
    End Class

    Public Class Diagram
        Friend ReadOnly Data As RowData
        Private _diagramObjects, _diagramLinks, _selectedObjects As Collection

        Friend Sub New(rep As Repository, row As Dictionary(Of String, Object))
            Data = New RowData(rep, "t_diagram", "Diagram_ID", "ea_guid", row)
        End Sub

        Public ReadOnly Property DiagramID As Integer
            Get
                Return Data.Id
            End Get
        End Property

        Public ReadOnly Property DiagramGUID As String
            Get
                Return Data.GetStr("ea_guid")
            End Get
        End Property

        Public Property Name As String
            Get
                Return Data.GetStr("Name")
            End Get
            Set(value As String)
                Data.SetValue("Name", value)
            End Set
        End Property

        Public Property Notes As String
            Get
                Return Data.GetStr("Notes")
            End Get
            Set(value As String)
                Data.SetValue("Notes", value)
            End Set
        End Property

        Public Property Stereotype As String
            Get
                Return Data.GetStr("Stereotype")
            End Get
            Set(value As String)
                Data.SetStereotype(value)
            End Set
        End Property

        Public Property PackageID As Integer
            Get
                Return Data.GetInt("Package_ID")
            End Get
            Set(value As Integer)
                Data.SetValue("Package_ID", value)
            End Set
        End Property

        Public ReadOnly Property ParentID As Integer
            Get
                Return Data.GetInt("ParentID")
            End Get
        End Property

        ''' <summary>The diagram type it was created with, e.g. "MELLANEX::SCD".</summary>
        Public ReadOnly Property MetaType As String
            Get
                Return Data.GetStr("MetaType")
            End Get
        End Property

        Public Property StyleEx As String
            Get
                Return Data.GetStr("StyleEx")
            End Get
            Set(value As String)
                Data.SetValue("StyleEx", value)
            End Set
        End Property

        Public ReadOnly Property IsLocked As Boolean
            Get
                Return Data.GetInt("Locked") <> 0
            End Get
        End Property

        ''' <summary>Comma-separated Object_IDs the view shows; view state, kept by the host and not in the file.</summary>
        Public Property FilterElements As String
            Get
                Return Data.Rep.GetFilter(DiagramID)
            End Get
            Set(value As String)
                Data.Rep.SetFilter(DiagramID, value)
            End Set
        End Property

        ''' <summary>Back to front, higher Sequence first. AddNew takes the position as "l=;r=;t=;b=;" (y down, as the user sees it).</summary>
        Public ReadOnly Property DiagramObjects As Collection
            Get
                If _diagramObjects Is Nothing Then
                    Dim rep As Repository = Data.Rep
                    _diagramObjects = New Collection(
                        Function() rep.Rows("SELECT * FROM t_diagramobjects WHERE Diagram_ID = @p0 AND Diagram_ID <> 0 ORDER BY Sequence DESC, Instance_ID", DiagramID).Select(Function(r) CObj(New DiagramObject(rep, r))),
                        Function(name, type)
                            Dim shape As New DiagramObject(rep, Nothing)
                            shape.SetPosition(name)
                            shape.Data.OwnerColumn = "Diagram_ID"
                            shape.Data.Owner = Function() DiagramID
                            shape.Data.SetValue("Diagram_ID", DiagramID)
                            ' The host gives each new object its own diagram unique ID in its style.
                            shape.Data.SetValue("ObjectStyle", "DUID=" & Guid.NewGuid().ToString("N").Substring(0, 8).ToUpperInvariant() & ";")
                            Return shape
                        End Function,
                        Sub(item) rep.DeleteDiagramObject(DirectCast(item, DiagramObject).InstanceID))
                End If
                Return _diagramObjects
            End Get
        End Property

        Public ReadOnly Property DiagramLinks As Collection
            Get
                If _diagramLinks Is Nothing Then
                    Dim rep As Repository = Data.Rep
                    ' DeleteAt on diagram links throws NotSupportedException here, as the delete
                    ' function is Nothing; the host deletes the link.
                    _diagramLinks = New Collection(
                        Function() rep.Rows("SELECT * FROM t_diagramlinks WHERE DiagramID = @p0 AND DiagramID <> 0 ORDER BY Instance_ID", DiagramID).Select(Function(r) CObj(New DiagramLink(rep, r))),
                        Function(name, type)
                            Dim link As New DiagramLink(rep, Nothing)
                            link.Data.OwnerColumn = "DiagramID"
                            link.Data.Owner = Function() DiagramID
                            link.Data.SetValue("DiagramID", DiagramID)
                            Return link
                        End Function,
                        Nothing)
                End If
                Return _diagramLinks
            End Get
        End Property

        ''' <summary>The objects the user selected on this diagram; DeleteAt deselects.</summary>
        Public ReadOnly Property SelectedObjects As Collection
            Get
                If _selectedObjects Is Nothing Then
                    Dim rep As Repository = Data.Rep
                    _selectedObjects = New Collection(
                        Function() rep.SelectedIds(DiagramID).Select(Function(id) GetDiagramObjectByID(id, "")).Where(Function(o) o IsNot Nothing).Cast(Of Object),
                        Nothing,
                        Sub(item) rep.Deselect(DiagramID, DirectCast(item, DiagramObject).ElementID))
                End If
                Return _selectedObjects
            End Get
        End Property

        ''' <summary>The connector the user selected on this diagram, else Nothing.</summary>
        Public ReadOnly Property SelectedConnector As Connector
            Get
                Return Data.Rep.GetSelectedConnector(DiagramID)
            End Get
        End Property

        ''' <summary>The object that shows this element on the diagram, else Nothing.</summary>
        Public Function GetDiagramObjectByID(elementId As Integer, dduid As String) As DiagramObject
            ' The dduid argument is ignored. Where an element is shown twice, this stub gives the
            ' object with the lowest Instance_ID, while the host picks by the diagram unique ID
            ' when one is given.
            Dim rep As Repository = Data.Rep
            Return rep.Rows("SELECT * FROM t_diagramobjects WHERE Diagram_ID = @p0 AND Object_ID = @p1 ORDER BY Instance_ID", DiagramID, elementId).Select(Function(r) New DiagramObject(rep, r)).FirstOrDefault()
        End Function

        ''' <summary>Selects the element's object; False when the element is not on the diagram.</summary>
        Public Function FindElementInDiagram(elementId As Integer) As Boolean
            If GetDiagramObjectByID(elementId, "") Is Nothing Then Return False
            Data.Rep.SetSelection(DiagramID, {elementId})
            Return True
        End Function

        Public Function Update() As Boolean
            Data.Save()
            Return True
        End Function
    End Class

    ''' <summary>One object on a diagram. Top and bottom are stored as y up: objects lie at y &lt;= 0, top &gt; bottom.</summary>
    Public Class DiagramObject
        Friend ReadOnly Data As RowData

        Friend Sub New(rep As Repository, row As Dictionary(Of String, Object))
            Data = New RowData(rep, "t_diagramobjects", "Instance_ID", Nothing, row)
        End Sub

        ''' <summary>"l=10;r=110;t=20;b=80;" (y down) gives RectLeft 10, RectRight 110, RectTop -20, RectBottom -80.</summary>
        Friend Sub SetPosition(position As String)
            For Each part As String In If(position, "").Split(";"c)
                Dim pair As String() = part.Split("="c)
                If pair.Length <> 2 Then Continue For
                Dim value As Integer = CInt(pair(1).Trim())
                Select Case pair(0).Trim().ToLowerInvariant()
                    Case "l" : Data.SetValue("RectLeft", value)
                    Case "r" : Data.SetValue("RectRight", value)
                    Case "t" : Data.SetValue("RectTop", -value)
                    Case "b" : Data.SetValue("RectBottom", -value)
                End Select
            Next
        End Sub

        Public ReadOnly Property InstanceID As Integer
            Get
                Return Data.Id
            End Get
        End Property

        Public ReadOnly Property DiagramID As Integer
            Get
                Return Data.GetInt("Diagram_ID")
            End Get
        End Property

        Public Property ElementID As Integer
            Get
                Return Data.GetInt("Object_ID")
            End Get
            Set(value As Integer)
                Data.SetValue("Object_ID", value)
            End Set
        End Property

        ''' <summary>
        ''' In this stub, left, right, top, bottom and Sequence can only be read, so a shape can be
        ''' placed only through the AddNew position string. In the host they can be set and are
        ''' written by Update.
        ''' </summary>
        Public ReadOnly Property left As Integer
            Get
                Return Data.GetInt("RectLeft")
            End Get
        End Property

        Public ReadOnly Property right As Integer
            Get
                Return Data.GetInt("RectRight")
            End Get
        End Property

        Public ReadOnly Property top As Integer
            Get
                Return Data.GetInt("RectTop")
            End Get
        End Property

        Public ReadOnly Property bottom As Integer
            Get
                Return Data.GetInt("RectBottom")
            End Get
        End Property

        Public ReadOnly Property Sequence As Integer
            Get
                Return Data.GetInt("Sequence")
            End Get
        End Property

        Public ReadOnly Property Style As String
            Get
                Return Data.GetStr("ObjectStyle")
            End Get
        End Property

        Public Function Update() As Boolean
            Data.Save()
            Return True
        End Function
    End Class

    Public Class DiagramLink
        Friend ReadOnly Data As RowData

        Friend Sub New(rep As Repository, row As Dictionary(Of String, Object))
            Data = New RowData(rep, "t_diagramlinks", "Instance_ID", Nothing, row)
        End Sub

        Public Property ConnectorID As Integer
            Get
                Return Data.GetInt("ConnectorID")
            End Get
            Set(value As Integer)
                Data.SetValue("ConnectorID", value)
            End Set
        End Property

        Public Property Path As String
            Get
                Return Data.GetStr("Path")
            End Get
            Set(value As String)
                Data.SetValue("Path", value)
            End Set
        End Property

        Public Property Geometry As String
            Get
                Return Data.GetStr("Geometry")
            End Get
            Set(value As String)
                Data.SetValue("Geometry", value)
            End Set
        End Property

        Public Property Style As String
            Get
                Return Data.GetStr("Style")
            End Get
            Set(value As String)
                Data.SetValue("Style", value)
            End Set
        End Property

        Public Property IsHidden As Boolean
            Get
                Return Data.GetInt("Hidden") <> 0
            End Get
            Set(value As Boolean)
                Data.SetValue("Hidden", If(value, 1, 0))
            End Set
        End Property

        Public Function Update() As Boolean
            Data.Save()
            Return True
        End Function
    End Class

End Namespace
