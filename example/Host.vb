Namespace Example
    ''' <summary>
    ''' The host's part: it opens a model file through the host stand-in, loads the add-in by its
    ''' ProgId, makes the host's calls in the host's order, and passes each user action to the add-in.
    ''' </summary>
    Public Class Host
        ''' <summary>
        ''' The one repository object that every call below hands to the add-in, so the add-in reads
        ''' and changes the model only through it.
        ''' </summary>
        Public ReadOnly Repository As New EA.Repository
        ''' <summary>
        ''' Held as Object, so each EA_ call is bound by name at run time and any mismatch with the
        ''' add-in's methods shows only when that call runs.
        ''' </summary>
        Public ReadOnly Addin As Object

        Public Sub New()
            ' Started before the add-in is created, so windows the add-in opens during its
            ' start-up calls are already answered; a second Host on the same thread reuses the
            ' running timer.
            DialogDriver.Start()
            ' The add-in is found through its registered ProgId.
            Addin = CreateObject("MELLANEX.Connector")
            ' At start-up, before any model is open.
            Repository.LoadTechnology(CStr(Addin.EA_OnInitializeTechnologies(Repository)))
            ' Sent only after the technology returned by the initialize call has been loaded,
            ' keeping the host's start-up order.
            Addin.EA_OnPostInitialized(Repository)
        End Sub

        Public Sub Open(path As String)
            ' The file is opened before the add-in hears of it; the context change with an empty
            ' GUID makes the repository the current item before EA_FileOpen arrives.
            Repository.OpenFile(path)
            Addin.EA_OnContextItemChanged(Repository, "", EA.ObjectType.otRepository)
            Addin.EA_FileOpen(Repository)
        End Sub

        Public Sub Close()
            ' The add-in is told first, while the file is still open and its model can still be
            ' read.
            Addin.EA_FileClose(Repository)
            Repository.CloseFile()
        End Sub

        ''' <summary>
        ''' Pairs alternate name and value, and every value goes through CStr, so Props("ElementID",
        ''' 12) gives one property ElementID with the text "12".
        ''' </summary>
        Private Shared Function Props(ParamArray pairs() As Object) As EA.EventProperties
            Dim info As New EA.EventProperties
            For i As Integer = 0 To pairs.Length - 1 Step 2
                info.Add(CStr(pairs(i)), CStr(pairs(i + 1)))
            Next
            Return info
        End Function

        ''' <summary>Each menu item with its parent and enabled state, as the host builds its menus.</summary>
        Public Function Menus() As List(Of String())
            Dim items As New List(Of String())
            ' Main menu entries come before diagram entries, each walked from the root, whose
            ' parent is the empty string.
            For Each location As String In {"MainMenu", "Diagram"}
                AddMenus(location, "", items)
            Next
            Return items
        End Function

        Private Sub AddMenus(location As String, parent As String, items As List(Of String()))
            ' The add-in may answer with Nothing (no items), a single string, or a string array;
            ' all three are handled below.
            Dim result As Object = Addin.EA_GetMenuItems(Repository, location, parent)
            If result Is Nothing Then Return
            Dim names As String() = If(TypeOf result Is String, {CStr(result)}, CType(result, String()))
            For Each name As String In names
                ' A lone "-" is a separator and is left out of the list.
                If name = "-" Then Continue For
                Dim enabled As Boolean, checked As Boolean
                ' The enabled and checked variables are passed by reference, so the add-in's
                ' answers come back through them before the row is added.
                Addin.EA_GetMenuState(Repository, location, parent, name, enabled, checked)
                ' Enabled is kept as text, "True" or "False", which is what ClickMenu and the
                ' menus action compare against.
                items.Add({location, parent, name, CStr(enabled)})
                ' A name that starts with "-" opens a submenu, which is walked with that name as
                ' its parent; for example "-Tools" yields its own row and then rows whose parent
                ' is "-Tools".
                If name.StartsWith("-") Then AddMenus(location, name, items)
            Next
        End Sub

        ''' <summary>Clicks the enabled menu item with this caption, in the main or the diagram menu.</summary>
        Public Function ClickMenu(caption As String) As Boolean
            ' Only the first enabled match counts, and its location and parent are passed back to
            ' the add-in together with the caption.
            Dim item As String() = Menus().FirstOrDefault(Function(m) m(2) = caption AndAlso m(3) = "True")
            If item Is Nothing Then Return False
            Addin.EA_MenuClick(Repository, item(0), item(1), item(2))
            Return True
        End Function

        Public Function AddPackage(name As String, parentId As Integer) As EA.Package
            ' A parent ID of 0 means the first model root rather than a package looked up by ID.
            Dim parent As EA.Package = If(parentId = 0, CType(Repository.Models.GetAt(0), EA.Package), Repository.GetPackageByID(parentId))
            Dim package As EA.Package = CType(parent.Packages.AddNew(name, "Package"), EA.Package)
            package.Update()
            Return package
        End Function

        ''' <summary>A new diagram of a MELLANEX kind (SCD, SRAD, SRSD, RTD, ELSD, MELLANEX), opened as the host does.</summary>
        Public Function AddDiagram(kind As String, name As String, packageId As Integer) As EA.Diagram
            Dim package As EA.Package = Repository.GetPackageByID(packageId)
            ' The kind becomes the fully qualified diagram type, for example "SCD" gives
            ' "MELLANEX::SCD".
            Dim diagram As EA.Diagram = CType(package.Diagrams.AddNew(name, "MELLANEX::" & kind), EA.Diagram)
            diagram.Update()
            ' Update comes first so the diagram has its ID before it is opened and reported to the
            ' add-in.
            OpenDiagram(diagram.DiagramID)
            Return diagram
        End Function

        Public Sub OpenDiagram(id As Integer)
            ' The repository opens the diagram before the post-open event, so the add-in finds it
            ' as the current diagram.
            Repository.OpenDiagram(id)
            Addin.EA_OnPostOpenDiagram(Repository, id)
        End Sub

        Public Sub ModifyDiagram(id As Integer)
            ' The add-in receives the diagram's GUID rather than its ID.
            Addin.EA_OnNotifyContextItemModified(Repository, Repository.GetDiagramByID(id).DiagramGUID, EA.ObjectType.otDiagram)
        End Sub

        Public Sub CloseDiagram(id As Integer)
            Repository.CloseDiagram(id)
            Addin.EA_OnPostCloseDiagram(Repository, id)
        End Sub

        ''' <summary>A new element from the toolbox onto the current diagram. Nothing when the add-in refuses it.</summary>
        Public Function AddElement(type As String, stereotype As String, name As String, x As Integer, y As Integer) As EA.Element
            Dim diagram As EA.Diagram = Repository.GetCurrentDiagram()
            ' When the add-in answers False, nothing is created and the caller receives Nothing.
            If Not CBool(Addin.EA_OnPreNewElement(Repository, Props("Type", type, "Stereotype", stereotype, "DiagramID", diagram.DiagramID))) Then Return Nothing
            ' The element goes into the package that owns the current diagram.
            Dim element As EA.Element = CType(Repository.GetPackageByID(diagram.PackageID).Elements.AddNew(name, type), EA.Element)
            ' An empty stereotype leaves the element without one; any other is qualified with the
            ' MELLANEX profile.
            If stereotype <> "" Then element.StereotypeEx = "MELLANEX::" & stereotype
            element.Update()
            Addin.EA_OnPostNewElement(Repository, Props("ElementID", element.ElementID))
            Place(diagram, element.ElementID, x, y)
            Addin.EA_OnPostNewDiagramObject(Repository, Props("ID", element.ElementID, "DiagramID", diagram.DiagramID))
            ' The element is read again by ID, so changes the add-in made during its post events
            ' are visible to the caller.
            Return Repository.GetElementByID(element.ElementID)
        End Function

        Private Sub Place(diagram As EA.Diagram, elementId As Integer, x As Integer, y As Integer)
            ' The shape has a fixed size of 120 by 60, so x=10, y=10 gives
            ' "l=10;r=130;t=10;b=70;".
            Dim shape As EA.DiagramObject = CType(diagram.DiagramObjects.AddNew(String.Format("l={0};r={1};t={2};b={3};", x, x + 120, y, y + 60), ""), EA.DiagramObject)
            shape.ElementID = elementId
            shape.Update()
        End Sub

        ''' <summary>A new connector drawn between two elements on the current diagram. Nothing when the add-in refuses it.</summary>
        Public Function AddConnector(type As String, stereotype As String, clientId As Integer, supplierId As Integer) As EA.Connector
            ' As with elements, a False answer creates nothing and returns Nothing.
            If Not CBool(Addin.EA_OnPreNewConnector(Repository, Props("Type", type, "Stereotype", stereotype, "ClientID", clientId, "SupplierID", supplierId))) Then Return Nothing
            Dim client As EA.Element = Repository.GetElementByID(clientId)
            ' The connector belongs to the client's collection; when a stereotype is given, its
            ' qualified name is passed as the type instead of the plain type.
            Dim connector As EA.Connector = CType(client.Connectors.AddNew("", If(stereotype = "", type, "MELLANEX::" & stereotype)), EA.Connector)
            connector.SupplierID = supplierId
            connector.Update()
            ' The connector is shown on the current diagram through a new diagram link.
            Dim link As EA.DiagramLink = CType(Repository.GetCurrentDiagram().DiagramLinks.AddNew("", ""), EA.DiagramLink)
            link.ConnectorID = connector.ConnectorID
            link.Update()
            Addin.EA_OnPostNewConnector(Repository, Props("ConnectorID", connector.ConnectorID))
            ' Read again by ID, so the add-in's changes from EA_OnPostNewConnector are visible.
            Return Repository.GetConnectorByID(connector.ConnectorID)
        End Function

        ''' <summary>An element dragged from the tree onto the current diagram at (x, y), over the element droppedOn (0 = none).</summary>
        Public Sub Drop(elementId As Integer, x As Integer, y As Integer, droppedOn As Integer)
            Dim diagram As EA.Diagram = Repository.GetCurrentDiagram()
            ' The object is placed only when the add-in accepts the drop; otherwise the diagram is
            ' left as it was.
            If CBool(Addin.EA_OnPreDropFromTree(Repository, Props("Type", 4, "DiagramID", diagram.DiagramID, "ID", elementId, "DroppedID", droppedOn, "PositionX", x, "PositionY", y))) Then
                Place(diagram, elementId, x, y)
            End If
        End Sub

        ''' <summary>The user selects the element's object on the current diagram.</summary>
        Public Sub SelectElement(id As Integer)
            ' The selection is made before the add-in is told about the context change, so it can
            ' read the selection.
            Repository.SelectObjects(id)
            Addin.EA_OnContextItemChanged(Repository, Repository.GetElementByID(id).ElementGUID, EA.ObjectType.otElement)
        End Sub

        Public Function DoubleClickElement(id As Integer) As Boolean
            ' The add-in's answer is turned into a Boolean that reports whether it handled the
            ' double-click.
            Return CBool(Addin.EA_OnContextItemDoubleClicked(Repository, Repository.GetElementByID(id).ElementGUID, EA.ObjectType.otElement))
        End Function

        Public Function DoubleClickConnector(id As Integer) As Boolean
            Return CBool(Addin.EA_OnContextItemDoubleClicked(Repository, Repository.GetConnectorByID(id).ConnectorGUID, EA.ObjectType.otConnector))
        End Function

        ''' <summary>Deletes the element's object from the current diagram, when the add-in allows it.</summary>
        Public Sub DeleteObject(elementId As Integer)
            Dim diagram As EA.Diagram = Repository.GetCurrentDiagram()
            ' Nothing is deleted unless the add-in allows it.
            If Not CBool(Addin.EA_OnPreDeleteDiagramObject(Repository, Props("ID", elementId))) Then Return
            ' The loop runs backwards so that DeleteAt does not shift entries not yet checked;
            ' every object showing the element is removed.
            For i As Integer = diagram.DiagramObjects.Count - 1 To 0 Step -1
                If CType(diagram.DiagramObjects.GetAt(CShort(i)), EA.DiagramObject).ElementID = elementId Then diagram.DiagramObjects.DeleteAt(CShort(i), True)
            Next
        End Sub

        Public Sub DeleteConnector(connectorId As Integer)
            If Not CBool(Addin.EA_OnPreDeleteConnector(Repository, Props("ConnectorID", connectorId))) Then Return
            ' The connector is deleted through its client element's collection, which is where
            ' AddConnector created it.
            Dim client As EA.Element = Repository.GetElementByID(Repository.GetConnectorByID(connectorId).ClientID)
            For i As Integer = client.Connectors.Count - 1 To 0 Step -1
                If CType(client.Connectors.GetAt(CShort(i)), EA.Connector).ConnectorID = connectorId Then client.Connectors.DeleteAt(CShort(i), True)
            Next
        End Sub

        Public Sub DoubleClickOutput(index As Integer)
            ' The index is not checked here; the output-dblclick action checks it against the line
            ' count first.
            Dim line = Repository.OutputLines(index)
            Addin.EA_OnOutputItemDoubleClicked(Repository, line.Tab, line.Text, line.Id)
        End Sub
    End Class
End Namespace
