' Stands in for the modelling host's API (namespace EA) over a SQLite model file: the repository
' (the open model file, SQL, lookups, the host's own view state, output tab and add-in windows),
' event properties and object types. Besides the host's members it has a few that the host's
' user or program drives: OpenFile, CloseFile, Exit, LoadTechnology, SetTreeSelectedPackage,
' SelectObjects, SelectConnector, OutputLines and DefinedSearches.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Windows.Forms
Imports System.Xml
Imports Microsoft.Data.Sqlite

Namespace EA

    ''' <summary>
    ''' These members take the values 0 to 7 in the order listed, which is not the host's own
    ''' numbering, so code that stores or compares the numbers rather than the names gets different
    ''' results here than under the host.
    ''' </summary>
    Public Enum ObjectType
        otNone
        otPackage
        otElement
        otConnector
        otDiagram
        otDiagramObject
        otTaggedValue
        otRepository
    End Enum

    ''' <summary>One line of an output tab.</summary>
    Public Class OutputLine
        Public ReadOnly Property Tab As String
        Public ReadOnly Property Text As String
        Public ReadOnly Property Id As Integer

        Public Sub New(tab As String, text As String, id As Integer)
            Me.Tab = tab
            Me.Text = text
            Me.Id = id
        End Sub
    End Class

    Public Class EventProperty
        Public ReadOnly Property Name As String
        ''' <summary>Always a String.</summary>
        Public ReadOnly Property Value As Object

        Friend Sub New(name As String, value As String)
            Me.Name = name
            Me.Value = value
        End Sub
    End Class

    ''' <summary>The properties the host hands to an event; a host builds them with Add.</summary>
    Public Class EventProperties
        Private ReadOnly _items As New List(Of EventProperty)

        Public Sub Add(name As String, value As Object)
            _items.Add(New EventProperty(name, If(value Is Nothing, "", CStr(value))))
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        ''' <summary>By position (a number) or by name.</summary>
        Public Function [Get](key As Object) As EventProperty
            If TypeOf key Is String Then
                Dim found As EventProperty = _items.FirstOrDefault(Function(p) String.Equals(p.Name, CStr(key), StringComparison.OrdinalIgnoreCase))
                If found Is Nothing Then Throw New ArgumentException("No event property " & CStr(key))
                Return found
            End If
            Return _items(CInt(key))
        End Function
    End Class

    Public Class Repository
        Private Shared _providerSet As Boolean
        Private _db As SqliteConnection
        Private _path As String = ""
        Private ReadOnly _technologies As New List(Of XmlDocument)
        Private ReadOnly _openDiagrams As New List(Of Integer)
        Private ReadOnly _selection As New Dictionary(Of Integer, List(Of Integer))
        Private ReadOnly _selectedConnector As New Dictionary(Of Integer, Integer)
        Private ReadOnly _filters As New Dictionary(Of Integer, String)
        Private _treePackage As Integer
        Private ReadOnly _outputTabs As New List(Of String)
        Private ReadOnly _windows As New Dictionary(Of String, Form)

        ''' <summary>Every line written to an output tab, in order.</summary>
        Public ReadOnly Property OutputLines As New List(Of OutputLine)
        ''' <summary>The search definitions (XML) the add-in registered.</summary>
        Public ReadOnly Property DefinedSearches As New List(Of String)

#Region "Host side: what the host's user and program do"

        ''' <summary>Opens the model file; a file that does not exist yet is created with the tables and a root model package.</summary>
        Public Function OpenFile(path As String) As Boolean
            If Not _providerSet Then
                SQLitePCL.raw.SetProvider(New SQLitePCL.SQLite3Provider_sqlite3())
                _providerSet = True
            End If
            CloseFile()
            Dim isNew As Boolean = Not File.Exists(path)
            Dim builder As New SqliteConnectionStringBuilder With {.DataSource = path, .Pooling = False}
            _db = New SqliteConnection(builder.ToString())
            _db.Open()
            _path = path
            ' The host's OpenFile reports failure through its Boolean result and does not create a
            ' model. Here a missing file is created with a fresh schema and a root package, and
            ' the call returns True even then, so a wrong path is not reported.
            If isNew Then
                Run(Schema)
                Run("INSERT INTO t_package (Name, Parent_ID, ea_guid) VALUES (@p0, 0, @p1)", "Model", NewGuid())
            End If
            Return True
        End Function

        Private Const Schema As String =
"CREATE TABLE t_package(Package_ID INTEGER PRIMARY KEY, Name TEXT, Parent_ID INTEGER DEFAULT 0, ea_guid TEXT UNIQUE, Notes TEXT);
CREATE TABLE t_object(Object_ID INTEGER PRIMARY KEY, Object_Type TEXT, Name TEXT, Alias TEXT, Note TEXT, Stereotype TEXT,
  Package_ID INTEGER DEFAULT 0, ParentID INTEGER DEFAULT 0, Classifier INTEGER DEFAULT 0, Classifier_guid TEXT,
  ea_guid TEXT UNIQUE, BorderColor INTEGER NOT NULL DEFAULT -1, BorderWidth INTEGER DEFAULT 1, Backcolor INTEGER DEFAULT -1,
  Locked INTEGER DEFAULT 0, PDATA1 TEXT);
CREATE TABLE t_objectproperties(PropertyID INTEGER PRIMARY KEY, Object_ID INTEGER, Property TEXT, Value TEXT, Notes TEXT, ea_guid TEXT);
CREATE TABLE t_connector(Connector_ID INTEGER PRIMARY KEY, Connector_Type TEXT, Stereotype TEXT, Name TEXT, Alias TEXT, Notes TEXT,
  Direction TEXT, Start_Object_ID INTEGER, End_Object_ID INTEGER, ea_guid TEXT UNIQUE, LineColor INTEGER NOT NULL DEFAULT -1);
CREATE TABLE t_connectortag(PropertyID INTEGER PRIMARY KEY, ElementID INTEGER, Property TEXT, VALUE TEXT, Notes TEXT, ea_guid TEXT);
CREATE TABLE t_diagram(Diagram_ID INTEGER PRIMARY KEY, Package_ID INTEGER, ParentID INTEGER DEFAULT 0, Name TEXT, Notes TEXT,
  Stereotype TEXT, StyleEx TEXT, MetaType TEXT, ea_guid TEXT UNIQUE, Locked INTEGER DEFAULT 0);
CREATE TABLE t_diagramobjects(Instance_ID INTEGER PRIMARY KEY, Diagram_ID INTEGER, Object_ID INTEGER, RectTop INTEGER DEFAULT 0,
  RectLeft INTEGER DEFAULT 0, RectRight INTEGER DEFAULT 0, RectBottom INTEGER DEFAULT 0, Sequence INTEGER DEFAULT 0, ObjectStyle TEXT);
CREATE TABLE t_diagramlinks(Instance_ID INTEGER PRIMARY KEY, DiagramID INTEGER, ConnectorID INTEGER, Geometry TEXT, Style TEXT,
  Hidden INTEGER DEFAULT 0, Path TEXT);
CREATE TABLE t_xref(XrefID TEXT PRIMARY KEY, Name TEXT, Type TEXT, Description TEXT, Client TEXT, Supplier TEXT);"

        ''' <summary>Closes the model file and forgets the view state that belongs to it.</summary>
        Public Sub CloseFile()
            If _db IsNot Nothing Then _db.Dispose()
            _db = Nothing
            _path = ""
            _openDiagrams.Clear()
            _selection.Clear()
            _selectedConnector.Clear()
            _filters.Clear()
            _treePackage = 0
        End Sub

        ''' <summary>Closes the model file and the add-in windows.</summary>
        Public Sub [Exit]()
            CloseFile()
            For Each window As Form In _windows.Values
                window.Close()
                window.Dispose()
            Next
            _windows.Clear()
        End Sub

        ''' <summary>Takes the technology XML an add-in returns from EA_OnInitializeTechnologies ("" = none).</summary>
        Public Sub LoadTechnology(xml As String)
            If String.IsNullOrEmpty(xml) Then Return
            Dim doc As New XmlDocument
            Try
                doc.LoadXml(xml)
                _technologies.Add(doc)
            Catch ex As XmlException
                Console.Error.WriteLine("Technology not loaded: " & ex.Message)
            End Try
        End Sub

        Public Sub SetTreeSelectedPackage(packageId As Integer)
            _treePackage = packageId
        End Sub

        ''' <summary>Selects the objects of these elements on the current diagram (the selection before is dropped).</summary>
        Public Sub SelectObjects(ParamArray elementIds As Integer())
            SetSelection(CurrentDiagramId(), elementIds)
        End Sub

        ''' <summary>Selects a connector on the current diagram (0 = none).</summary>
        Public Sub SelectConnector(connectorId As Integer)
            _selectedConnector(CurrentDiagramId()) = connectorId
        End Sub

        Private Function CurrentDiagramId() As Integer
            If _openDiagrams.Count = 0 Then Throw New InvalidOperationException("No diagram is open.")
            Return _openDiagrams(_openDiagrams.Count - 1)
        End Function

#End Region

#Region "The host's API"

        ''' <summary>
        ''' This is a fixed number in this stub. The host reports the build of the program that is
        ''' running, so version checks against it always take the same branch here.
        ''' </summary>
        Public ReadOnly Property LibraryVersion As Integer
            Get
                Return 1600
            End Get
        End Property

        Public ReadOnly Property EAEdition As Integer
            Get
                Return 0
            End Get
        End Property

        ''' <summary>The open model file, "" when none is open.</summary>
        Public ReadOnly Property ConnectionString As String
            Get
                Return _path
            End Get
        End Property

        Public Function RepositoryType() As String
            Return "SL3"
        End Function

        ''' <summary>The GUID of the model file: that of its first root package.</summary>
        Public ReadOnly Property ProjectGUID As String
            Get
                Return CStr(Scalar("SELECT ea_guid FROM t_package WHERE Parent_ID = 0 ORDER BY Package_ID LIMIT 1"))
            End Get
        End Property

        ''' <summary>True when a loaded technology has this id (on its root element or its Documentation element).</summary>
        Public Function IsTechnologyEnabled(id As String) As Boolean
            For Each doc As XmlDocument In _technologies
                Dim root As XmlElement = doc.DocumentElement
                If root.GetAttribute("id") = id Then Return True
                Dim documentation As XmlElement = root("Documentation")
                If documentation IsNot Nothing AndAlso documentation.GetAttribute("id") = id Then Return True
            Next
            Return False
        End Function

        Public Sub AddDefinedSearches(xml As String)
            DefinedSearches.Add(xml)
        End Sub

        ''' <summary>
        ''' Creates the add-in's control (found by its ProgId, its full type name, or the type named after the last '.'),
        ''' shows it in a window and returns it.
        ''' </summary>
        Public Function AddWindow(title As String, progId As String) As Object
            Dim window As Form = Nothing
            If _windows.TryGetValue(title, window) Then Return window.Controls(0)
            ' The host creates the control through the COM registration of the ProgId. This stub
            ' instead searches the .NET assemblies in the program's folder for a Control type
            ' matching the ProgId, so no registration is needed, but a control that sits outside
            ' those DLLs is not found.
            Dim type As Type = FindControlType(progId)
            If type Is Nothing Then Throw New ArgumentException("No control with ProgId " & progId)
            Dim control As Control = DirectCast(Activator.CreateInstance(type), Control)
            control.Dock = DockStyle.Fill
            window = New Form With {.Text = title}
            window.Controls.Add(control)
            _windows(title) = window
            window.Show()
            Return control
        End Function

        Public Sub ShowAddinWindow(title As String)
            Dim window As Form = Nothing
            If Not _windows.TryGetValue(title, window) Then Return
            window.Show()
            window.Activate()
        End Sub

        Private Shared Function FindControlType(progId As String) As Type
            Dim types As New List(Of Type)
            For Each file As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll")
                Try
                    Dim name As AssemblyName = AssemblyName.GetAssemblyName(file)
                    If Not AppDomain.CurrentDomain.GetAssemblies().Any(Function(a) a.FullName = name.FullName) Then Assembly.LoadFrom(file)
                Catch ex As Exception
                    ' not a .NET assembly
                End Try
            Next
            For Each loaded As Assembly In AppDomain.CurrentDomain.GetAssemblies()
                If loaded.IsDynamic Then Continue For
                Try
                    types.AddRange(loaded.GetTypes())
                Catch ex As ReflectionTypeLoadException
                    types.AddRange(ex.Types.Where(Function(t) t IsNot Nothing))
                End Try
            Next
            Dim controls As List(Of Type) = types.Where(Function(t) GetType(Control).IsAssignableFrom(t) AndAlso Not t.IsAbstract).ToList()
            Dim shortName As String = progId.Substring(progId.LastIndexOf("."c) + 1)
            Return If(controls.FirstOrDefault(Function(t) String.Equals(t.GetCustomAttribute(Of ProgIdAttribute)()?.Value, progId, StringComparison.OrdinalIgnoreCase)),
                   If(controls.FirstOrDefault(Function(t) String.Equals(t.FullName, progId, StringComparison.OrdinalIgnoreCase)),
                      controls.FirstOrDefault(Function(t) String.Equals(t.Name, shortName, StringComparison.OrdinalIgnoreCase))))
        End Function

        ''' <summary>The diagram opened last and still open, else Nothing.</summary>
        Public Function GetCurrentDiagram() As Diagram
            If _openDiagrams.Count = 0 Then Return Nothing
            Return GetDiagramByID(_openDiagrams(_openDiagrams.Count - 1))
        End Function

        Public Sub OpenDiagram(diagramId As Integer)
            _openDiagrams.Remove(diagramId)
            _openDiagrams.Add(diagramId)
        End Sub

        Public Sub CloseDiagram(diagramId As Integer)
            _openDiagrams.Remove(diagramId)
        End Sub

        Public Function GetElementByID(elementId As Integer) As Element
            Return New Element(Me, FindRow("SELECT * FROM t_object WHERE Object_ID = @p0", elementId, "element"))
        End Function

        Public Function GetElementByGuid(guid As String) As Element
            Return New Element(Me, FindRow("SELECT * FROM t_object WHERE ea_guid = @p0", guid, "element"))
        End Function

        Public Function GetConnectorByID(connectorId As Integer) As Connector
            Return New Connector(Me, FindRow("SELECT * FROM t_connector WHERE Connector_ID = @p0", connectorId, "connector"))
        End Function

        Public Function GetConnectorByGuid(guid As String) As Connector
            Return New Connector(Me, FindRow("SELECT * FROM t_connector WHERE ea_guid = @p0", guid, "connector"))
        End Function

        Public Function GetDiagramByID(diagramId As Integer) As Diagram
            Return New Diagram(Me, FindRow("SELECT * FROM t_diagram WHERE Diagram_ID = @p0", diagramId, "diagram"))
        End Function

        Public Function GetDiagramByGuid(guid As String) As Diagram
            Return New Diagram(Me, FindRow("SELECT * FROM t_diagram WHERE ea_guid = @p0", guid, "diagram"))
        End Function

        Public Function GetPackageByID(packageId As Integer) As Package
            Return New Package(Me, FindRow("SELECT * FROM t_package WHERE Package_ID = @p0", packageId, "package"))
        End Function

        ''' <summary>The package selected in the tree; the first model when none was selected.</summary>
        Public Function GetTreeSelectedPackage() As Package
            If _treePackage = 0 Then Return CType(Models.GetAt(0), Package)
            Return GetPackageByID(_treePackage)
        End Function

        ''' <summary>The root packages.</summary>
        Public ReadOnly Property Models As Collection
            Get
                Return New Collection(Function() Rows("SELECT * FROM t_package WHERE Parent_ID = 0 ORDER BY Package_ID").Select(Function(r) CObj(New Package(Me, r))), Nothing, Nothing)
            End Get
        End Property

        ''' <summary>
        ''' Runs the query and returns its rows as XML: EADATA/Dataset_0/Data/Row/(one element per column, named as
        ''' SQLite names the column, NULL as an empty element). "" on an error.
        ''' </summary>
        Public Function SQLQuery(sql As String) As String
            Try
                Dim xml As New StringBuilder("<?xml version=""1.0""?><EADATA><Dataset_0>")
                Dim rows As New StringBuilder
                Using command As SqliteCommand = NewCommand(sql), reader As SqliteDataReader = command.ExecuteReader()
                    Dim names As New List(Of String)
                    For i As Integer = 0 To reader.FieldCount - 1
                        names.Add(XmlConvert.EncodeLocalName(reader.GetName(i)))
                    Next
                    While reader.Read()
                        rows.Append("<Row>")
                        For i As Integer = 0 To reader.FieldCount - 1
                            If reader.IsDBNull(i) Then
                                rows.Append("<").Append(names(i)).Append("/>")
                            Else
                                rows.Append("<").Append(names(i)).Append(">")
                                rows.Append(Escape(Convert.ToString(reader.GetValue(i), Globalization.CultureInfo.InvariantCulture)))
                                rows.Append("</").Append(names(i)).Append(">")
                            End If
                        Next
                        rows.Append("</Row>")
                    End While
                End Using
                If rows.Length = 0 Then xml.Append("<Data/>") Else xml.Append("<Data>").Append(rows).Append("</Data>")
                Return xml.Append("</Dataset_0></EADATA>").ToString()
            Catch ex As Exception
                Console.Error.WriteLine("SQL error: " & ex.Message & " in: " & sql)
                Return ""
            End Try
        End Function

        Private Shared Function Escape(text As String) As String
            Dim result As New StringBuilder
            For Each c As Char In text
                Select Case c
                    Case "&"c : result.Append("&amp;")
                    Case "<"c : result.Append("&lt;")
                    Case ">"c : result.Append("&gt;")
                    Case Else
                        If XmlConvert.IsXmlChar(c) OrElse Char.IsSurrogate(c) Then result.Append(c)
                End Select
            Next
            Return result.ToString()
        End Function

        ''' <summary>Runs a statement; an error is written to the error output.</summary>
        Public Sub Execute(sql As String)
            Try
                Using command As SqliteCommand = NewCommand(sql)
                    command.ExecuteNonQuery()
                End Using
            Catch ex As Exception
                Console.Error.WriteLine("SQL error: " & ex.Message & " in: " & sql)
            End Try
        End Sub

        ' The stand-in writes through at once, so the host's save and reload calls have nothing to do.
        Public Sub SaveDiagram(diagramId As Integer)
        End Sub

        Public Sub SaveAllDiagrams()
        End Sub

        Public Sub ReloadDiagram(diagramId As Integer)
        End Sub

        Public Sub ReloadPackage(packageId As Integer)
        End Sub

        ''' <summary>
        ''' This is an empty body in this stub. The host selects the item in its project tree, but
        ''' here the tree selection that GetTreeSelectedPackage returns does not change.
        ''' </summary>
        Public Sub ShowInProjectView(item As Object)
        End Sub

        ''' <summary>
        ''' This is an empty body in this stub, as is AdviseConnectorChange below. The host uses
        ''' these calls to refresh its views of the changed item, but this stub keeps no views to
        ''' refresh.
        ''' </summary>
        Public Sub AdviseElementChange(elementId As Integer)
        End Sub

        Public Sub AdviseConnectorChange(connectorId As Integer)
        End Sub

        ''' <summary>"TXT": the formatted text as plain text (tags removed, entities decoded); other formats unchanged.</summary>
        Public Function GetFormatFromField(format As String, text As String) As String
            If text Is Nothing Then Return ""
            ' Only TXT is converted in this stub, and only by stripping tags and decoding
            ' entities. The host converts the field into each format it supports, while here any
            ' other format comes back exactly as given.
            If Not String.Equals(format, "TXT", StringComparison.OrdinalIgnoreCase) Then Return text
            Return System.Net.WebUtility.HtmlDecode(System.Text.RegularExpressions.Regex.Replace(text, "<[^>]*>", ""))
        End Function

        Public Sub CreateOutputTab(name As String)
            If Not _outputTabs.Contains(name) Then _outputTabs.Add(name)
        End Sub

        Public Sub EnsureOutputVisible(name As String)
            ' The host brings the named tab into view. This stub only registers the tab name,
            ' since it shows no output window.
            CreateOutputTab(name)
        End Sub

        Public Sub ClearOutput(name As String)
            OutputLines.RemoveAll(Function(l) l.Tab = name)
        End Sub

        Public Sub WriteOutput(name As String, text As String, id As Integer)
            CreateOutputTab(name)
            OutputLines.Add(New OutputLine(name, If(text, ""), id))
        End Sub

#End Region

#Region "Used by the model objects"

        Friend Shared Function NewGuid() As String
            Return "{" & Guid.NewGuid().ToString().ToUpperInvariant() & "}"
        End Function

        ''' <summary>"MELLANEX::X" gives "X".</summary>
        Friend Shared Function BareName(name As String) As String
            If name Is Nothing Then Return ""
            Dim at As Integer = name.LastIndexOf("::", StringComparison.Ordinal)
            Return If(at < 0, name, name.Substring(at + 2)).Trim()
        End Function

        Private Function NewCommand(sql As String, ParamArray args As Object()) As SqliteCommand
            If _db Is Nothing Then Throw New InvalidOperationException("No model file is open.")
            Dim command As SqliteCommand = _db.CreateCommand()
            command.CommandText = sql
            For i As Integer = 0 To args.Length - 1
                command.Parameters.AddWithValue("@p" & i, If(args(i), DBNull.Value))
            Next
            Return command
        End Function

        Friend Function Rows(sql As String, ParamArray args As Object()) As List(Of Dictionary(Of String, Object))
            Dim result As New List(Of Dictionary(Of String, Object))
            Using command As SqliteCommand = NewCommand(sql, args), reader As SqliteDataReader = command.ExecuteReader()
                While reader.Read()
                    Dim row As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                    For i As Integer = 0 To reader.FieldCount - 1
                        row(reader.GetName(i)) = reader.GetValue(i)
                    Next
                    result.Add(row)
                End While
            End Using
            Return result
        End Function

        Friend Sub Run(sql As String, ParamArray args As Object())
            Using command As SqliteCommand = NewCommand(sql, args)
                command.ExecuteNonQuery()
            End Using
        End Sub

        Friend Function Scalar(sql As String, ParamArray args As Object()) As Object
            Using command As SqliteCommand = NewCommand(sql, args)
                Return command.ExecuteScalar()
            End Using
        End Function

        Private Function FindRow(sql As String, key As Object, kind As String) As Dictionary(Of String, Object)
            Dim found As List(Of Dictionary(Of String, Object)) = Rows(sql, key)
            If found.Count = 0 Then Throw New ArgumentException($"Can't find matching {kind}: {key}")
            Return found(0)
        End Function

        ''' <summary>A new, unsaved element. A qualified type ("MELLANEX::X") gives stereotype X and the base type the technology declares for it.</summary>
        Friend Function NewElement(name As String, type As String, packageId As Integer) As Element
            Dim element As New Element(Me, Nothing)
            element.Name = name
            element.Type = BaseType(type, "Class")
            If type.Contains("::") Then element.Stereotype = type
            element.PackageID = packageId
            Return element
        End Function

        ''' <summary>A new, unsaved connector; a qualified type as in NewElement.</summary>
        Friend Function NewConnector(name As String, type As String) As Connector
            Dim connector As New Connector(Me, Nothing)
            connector.Name = name
            connector.Data.SetValue("Connector_Type", BaseType(type, "Association"))
            If type.Contains("::") Then connector.Stereotype = type
            Return connector
        End Function

        ''' <summary>
        ''' The type itself, or for a stereotype the first type that its declaration (or that of a stereotype it
        ''' specializes) applies to, else the fallback.
        ''' </summary>
        Private Function BaseType(type As String, fallback As String) As String
            If Not type.Contains("::") Then Return type
            For Each stereotype As String In Generalizations(BareName(type))
                Dim declaration As XmlElement = FindStereotype(stereotype)
                Dim apply As XmlElement = If(declaration Is Nothing, Nothing, TryCast(declaration.SelectSingleNode("AppliesTo/Apply[@type]"), XmlElement))
                If apply IsNot Nothing Then Return apply.GetAttribute("type")
            Next
            Return fallback
        End Function

        Private Function FindStereotype(name As String) As XmlElement
            For Each doc As XmlDocument In _technologies
                For Each declaration As XmlElement In doc.GetElementsByTagName("Stereotype")
                    If declaration.GetAttribute("name") = name Then Return declaration
                Next
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' The stereotype and those the technology declares it to specialize, directly or through others, nearest
        ''' first: in the attribute generalizes or baseStereotypes (comma-separated, bare or qualified).
        ''' </summary>
        Private Function Generalizations(stereotype As String) As List(Of String)
            Dim result As New List(Of String)
            Dim todo As New Queue(Of String)
            todo.Enqueue(stereotype)
            While todo.Count > 0
                Dim current As String = todo.Dequeue()
                If current = "" OrElse result.Contains(current) Then Continue While
                result.Add(current)
                Dim declaration As XmlElement = FindStereotype(current)
                If declaration Is Nothing Then Continue While
                For Each attribute As String In {"generalizes", "baseStereotypes"}
                    For Each general As String In declaration.GetAttribute(attribute).Split(","c)
                        todo.Enqueue(BareName(general))
                    Next
                Next
            End While
            Return result
        End Function

        ''' <summary>The tags (name, default) declared for the stereotype and those it specializes, nearest first.</summary>
        Friend Function StereotypeTags(stereotype As String) As List(Of KeyValuePair(Of String, String))
            Dim tags As New List(Of KeyValuePair(Of String, String))
            For Each name As String In Generalizations(BareName(stereotype))
                Dim declaration As XmlElement = FindStereotype(name)
                If declaration Is Nothing Then Continue For
                For Each tag As XmlElement In declaration.SelectNodes("TaggedValues/Tag")
                    If Not tags.Any(Function(t) t.Key = tag.GetAttribute("name")) Then tags.Add(New KeyValuePair(Of String, String)(tag.GetAttribute("name"), tag.GetAttribute("default")))
                Next
            Next
            Return tags
        End Function

        ''' <summary>Adds to an element's or a connector's tags those the stereotype declares that they lack, with their defaults.</summary>
        Friend Sub AddStereotypeTags(tags As Collection, stereotype As String)
            For Each declared As KeyValuePair(Of String, String) In StereotypeTags(stereotype)
                If tags.GetByName(declared.Key) IsNot Nothing Then Continue For
                Dim tag As TagBase = CType(tags.AddNew(declared.Key, ""), TagBase)
                tag.Value = declared.Value
                tag.Update()
            Next
        End Sub

        ''' <summary>True when stereotype is target or one of its generalizations.</summary>
        Friend Function IsStereotypeOf(stereotype As String, target As String) As Boolean
            Return Generalizations(stereotype).Contains(target)
        End Function

        ''' <summary>Deletes the element with its nested elements, tags, diagram objects, and connectors at either end.</summary>
        Friend Sub DeleteElement(elementId As Integer)
            For Each child As Object In Rows("SELECT Object_ID FROM t_object WHERE ParentID = @p0 AND ParentID <> 0", elementId).Select(Function(r) r("Object_ID")).ToList()
                DeleteElement(CInt(child))
            Next
            For Each connector As Object In Rows("SELECT Connector_ID FROM t_connector WHERE Start_Object_ID = @p0 OR End_Object_ID = @p0", elementId).Select(Function(r) r("Connector_ID")).ToList()
                DeleteConnector(CInt(connector))
            Next
            Run("DELETE FROM t_objectproperties WHERE Object_ID = @p0", elementId)
            Run("DELETE FROM t_diagramobjects WHERE Object_ID = @p0", elementId)
            Run("DELETE FROM t_object WHERE Object_ID = @p0", elementId)
            For Each selected As List(Of Integer) In _selection.Values
                selected.Remove(elementId)
            Next
        End Sub

        ''' <summary>Deletes the connector with its tags and diagram links.</summary>
        Friend Sub DeleteConnector(connectorId As Integer)
            Run("DELETE FROM t_connectortag WHERE ElementID = @p0", connectorId)
            Run("DELETE FROM t_diagramlinks WHERE ConnectorID = @p0", connectorId)
            Run("DELETE FROM t_connector WHERE Connector_ID = @p0", connectorId)
        End Sub

        Friend Sub DeleteDiagramObject(instanceId As Integer)
            Run("DELETE FROM t_diagramobjects WHERE Instance_ID = @p0", instanceId)
        End Sub

        Friend Function SelectedIds(diagramId As Integer) As List(Of Integer)
            Dim selected As List(Of Integer) = Nothing
            If _selection.TryGetValue(diagramId, selected) Then Return selected.ToList()
            Return New List(Of Integer)
        End Function

        Friend Sub SetSelection(diagramId As Integer, elementIds As IEnumerable(Of Integer))
            _selection(diagramId) = elementIds.ToList()
        End Sub

        Friend Sub Deselect(diagramId As Integer, elementId As Integer)
            Dim selected As List(Of Integer) = Nothing
            If _selection.TryGetValue(diagramId, selected) Then selected.Remove(elementId)
        End Sub

        Friend Function GetSelectedConnector(diagramId As Integer) As Connector
            Dim connectorId As Integer
            If Not _selectedConnector.TryGetValue(diagramId, connectorId) OrElse connectorId = 0 Then Return Nothing
            Dim found As List(Of Dictionary(Of String, Object)) = Rows("SELECT * FROM t_connector WHERE Connector_ID = @p0", connectorId)
            Return If(found.Count = 0, Nothing, New Connector(Me, found(0)))
        End Function

        Friend Function GetFilter(diagramId As Integer) As String
            Dim filter As String = Nothing
            If _filters.TryGetValue(diagramId, filter) Then Return filter
            Return ""
        End Function

        Friend Sub SetFilter(diagramId As Integer, filter As String)
            _filters(diagramId) = If(filter, "")
        End Sub

#End Region

    End Class

End Namespace
