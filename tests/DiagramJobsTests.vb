Imports Example

''' <summary>
''' Each test runs inside OnUi, builds a fresh model through Host, queues dialog answers before the
''' click that shows the dialog, and reads every result into locals before closing the host, so each
''' Assert runs only after the model is closed.
''' </summary>
Public Class DiagramJobsTests
    ''' <summary>Stereotype and name of each element shown on the diagram, sorted.</summary>
    Private Shared Function Shown(host As Host, diagramId As Integer) As List(Of String)
        ' Each object's text is "Stereotype Name", so a nameless divided point gives "DividedPoint
        ' " and an element without a stereotype starts with a space; sorting makes the list
        ' independent of the order the objects were placed in.
        Return host.Repository.GetDiagramByID(diagramId).DiagramObjects.Cast(Of EA.DiagramObject)().Select(Function(o) host.Repository.GetElementByID(o.ElementID)).Select(Function(e) e.Stereotype & " " & e.Name).OrderBy(Function(t) t).ToList()
    End Function

    ''' <summary>
    ''' One line per connector in creation order, as "Interaction Brake on request &gt; Brake hold";
    ''' COALESCE falls back to the connector type only when Stereotype is NULL, which holds here
    ''' because the row layer stores an empty stereotype as NULL. The joins to t_object drop any
    ''' connector whose end has no object row.
    ''' </summary>
    Private Const Links As String = "SELECT COALESCE(c.Stereotype, c.Connector_Type) || ' ' || s.Name || ' > ' || t.Name FROM t_connector c, t_object s, t_object t WHERE s.Object_ID = c.Start_Object_ID AND t.Object_ID = c.End_Object_ID ORDER BY c.Connector_ID"

    ''' <summary>Two requirements joined by an Interaction on a new SRAD diagram of a drawing-mode model.</summary>
    Private Function TwoRequirements(ByRef a As EA.Element, ByRef b As EA.Element) As Host
        Dim host = OpenNewModel(drawing:=True)
        host.AddDiagram("SRAD", "Reqs", host.AddPackage("Safety", 0).PackageID)
        a = host.AddElement("Requirement", "FSR", "Brake on request", 10, 10)
        b = host.AddElement("Requirement", "FSR", "Brake hold", 300, 10)
        ' The Interaction runs from a to b, so it is a.Connectors.GetAt(0) in the tests, and Links
        ' shows it as "Interaction Brake on request > Brake hold".
        host.AddConnector("Association", "Interaction", a.ElementID, b.ElementID)
        Return host
    End Function

    ''' <summary>
    ''' Modelling mode: element classes on an ELSD, requirement instances with an Interaction on an
    ''' SRSD, and an SRAD "Arch" that fills itself from both when it is first opened.
    ''' </summary>
    Private Function Architecture(ByRef package As Integer, ByRef arch As Integer) As Host
        Dim host = OpenNewModel()
        package = host.AddPackage("Safety", 0).PackageID
        host.AddDiagram("ELSD", "Elements", package)
        host.AddElement("Class", "", "ECU", 10, 10)
        host.AddElement("Class", "", "Sensor", 200, 10)
        Dim spec As Integer = host.AddDiagram("SRSD", "Spec", package).DiagramID
        host.AddDiagram("RTD", "Tree", package)
        Dim a = host.AddElement("Requirement", "FSR", "Brake on request", 10, 10)
        Dim b = host.AddElement("Requirement", "FSR", "Brake hold", 300, 10)
        ' Dropping the two requirements on the open SRSD creates instance objects; the Interaction
        ' below joins those instances, not the requirements added above.
        host.OpenDiagram(spec)
        host.Drop(a.ElementID, 10, 100, 0)
        host.Drop(b.ElementID, 300, 100, 0)
        ' Sorting the new object IDs makes instances(0) the earlier-created one, the drop of
        ' "Brake on request", so the Interaction keeps the direction that the merge test counts.
        Dim instances = host.Repository.GetDiagramByID(spec).DiagramObjects.Cast(Of EA.DiagramObject)().Select(Function(o) o.ElementID).OrderBy(Function(id) id).ToList()
        host.AddConnector("Association", "Interaction", instances(0), instances(1))
        ' Queued before Arch is added: when the new SRAD opens, this answer picks Elements and
        ' Spec in the tree, and those two diagrams fill it.
        Answer("TreeViewDiagram", "Elements,Spec")
        arch = host.AddDiagram("SRAD", "Arch", package).DiagramID
        Return host
    End Function

    <Fact>
    Public Sub XmlExportHoldsTheRelationsAndImportsBack()
        OnUi(Sub()
                 Dim a As EA.Element = Nothing, b As EA.Element = Nothing
                 Dim host = TwoRequirements(a, b)
                 ' The reversed FFI connector gives the export a second relation child, whose
                 ' endpoints must come out swapped.
                 host.AddConnector("Association", "FFI", b.ElementID, a.ElementID) ' requirements and connectors without IDs
                 Dim fileName = Export(host)
                 host.Close()
                 ' Single fails unless the export writes exactly one relation element; its
                 ' children keep connector order, and FFI appears as coexistenceTarget.
                 Dim relation = XDocument.Load(fileName).Descendants().Single(Function(e) e.Name.LocalName = "relation").Elements().ToList()
                 Assert.Equal({"interaction", "coexistenceTarget"}, relation.Select(Function(e) e.Name.LocalName))
                 ' Ends are written as element GUIDs, so the check needs nothing of the exporting
                 ' model once it is closed.
                 Assert.Equal({a.ElementGUID, b.ElementGUID}, {relation(0).@source_uuid, relation(0).@target_uuid})
                 Assert.Equal({b.ElementGUID, a.ElementGUID}, {relation(1).@source_uuid, relation(1).@target_uuid})

                 Dim file = XDocument.Load(fileName) ' a file whose relation lists SyncUUID before its other properties
                 ' Single also requires that the exported interaction carries exactly one
                 ' property; it gets the value I-9, and a SyncUUID property is put ahead of it, so
                 ' the import must find the ID property wherever it sits.
                 Dim properties = file.Descendants().First(Function(e) e.Name.LocalName = "interaction").Elements().Single(Function(e) e.Name.LocalName = "properties")
                 properties.Elements().Single().SetAttributeValue("value", "I-9")
                 properties.AddFirst(New XElement(properties.Name.Namespace + "property", New XAttribute("name", "SyncUUID"), New XAttribute("value", "{0}")))
                 file.Save(fileName)
                 Dim copy = Import(fileName, drawing:=True)
                 Dim imported = Column(copy, Links)
                 ' Empty ID tags are filtered out, so only the edited interaction's I-9 can
                 ' appear; the FFI connector was exported without an ID.
                 Dim ids = Column(copy, "SELECT VALUE FROM t_connectortag WHERE Property = 'ID' AND VALUE <> ''")
                 copy.Close()
                 Assert.Equal({"Interaction Brake on request > Brake hold", "FFI Brake hold > Brake on request"}, imported)
                 Assert.Equal({"I-9"}, ids)

                 ' Only the root's version attribute changes; the import must then create no
                 ' connectors and show a message ending in "not a valid MELLANEX XML file.".
                 file.Root.SetAttributeValue("version", "2.0")
                 file.Save(fileName)
                 Dim refused = Import(fileName, drawing:=True) ' of another version
                 Dim none = Column(refused, Links)
                 refused.Close()
                 Assert.Empty(none)
                 Assert.Contains(DialogDriver.Seen, Function(s) s.EndsWith("not a valid MELLANEX XML file."))
             End Sub)
    End Sub

    ''' <summary>Exports the current diagram to a new file.</summary>
    Private Shared Function Export(host As Host) As String
        ' A new GUID name in the temp folder per call lets one test export twice without the files
        ' overwriting each other.
        Dim fileName As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
        Answer("File name:", fileName)
        Assert.True(host.ClickMenu("Export Diagram to XML..."))
        Return fileName
    End Function

    ''' <summary>A new model with the file imported into its package "Copy".</summary>
    Private Shared Function Import(fileName As String, Optional drawing As Boolean = False) As Host
        Dim copy = OpenNewModel(drawing)
        ' The Copy package is made the tree selection before the menu click, so the imported
        ' diagram lands there.
        copy.Repository.SetTreeSelectedPackage(copy.AddPackage("Copy", 0).PackageID)
        Answer("File name:", fileName)
        copy.ClickMenu("Import Diagrams from XML...")
        Return copy
    End Function

    <Fact>
    Public Sub XmlRoundTripKeepsContainmentNestingAndAsil()
        OnUi(Sub()
                 Dim host = OpenNewModel()
                 Dim package = host.AddPackage("Safety", 0).PackageID
                 host.AddDiagram("ELSD", "Elements", package)
                 Dim ecu = host.AddElement("Class", "", "ECU", 10, 10)
                 ' The tagged value holds XML text; the last assertion expects it inside the
                 ' exported element node as a real supplier element, not as escaped text.
                 Dim extensions = CType(ecu.TaggedValues.AddNew("extensions", ""), EA.TaggedValue) ' as an earlier import keeps them
                 extensions.Value = "<supplier name=""ACME"" />"
                 extensions.Update()
                 host.AddDiagram("RTD", "Tree", package)
                 Dim a = host.AddElement("Requirement", "FSR", "Brake on request", 10, 10)
                 Dim b = host.AddElement("Requirement", "FSR", "Brake hold", 10, 100)
                 host.AddConnector("Nesting", "", b.ElementID, a.ElementID)
                 ' Four answers for two double clicks: FSR-1 with ASIL C goes to a, then FSR-2
                 ' with ASIL B to b.
                 Answer("TextBoxID", "FSR-1", "ASIL", "ASIL C")
                 host.DoubleClickElement(a.ElementID)
                 Answer("TextBoxID", "FSR-2", "ASIL", "ASIL B")
                 host.DoubleClickElement(b.ElementID)
                 ' Exported while the RTD Tree is current, so this file carries the requirements
                 ' with their ASIL properties and the Nesting connector.
                 Dim treeFile = Export(host)
                 host.AddDiagram("SRSD", "Spec", package)
                 host.Drop(ecu.ElementID, 10, 10, 0)
                 ' The parent argument is the element ID of the first object on the new diagram,
                 ' the ECU instance just dropped, so a's instance is placed inside it; the import
                 ' must rebuild that containment with an ElementInstance as parent.
                 host.Drop(a.ElementID, 20, 30, CType(host.Repository.GetCurrentDiagram().DiagramObjects.GetAt(0), EA.DiagramObject).ElementID)
                 host.Drop(b.ElementID, 300, 30, 0)
                 Dim specFile = Export(host)
                 host.Close()

                 Dim tree = Import(treeFile)
                 ' Ordered by name, "Brake hold" sorts before "Brake on request" ('h' before 'o'),
                 ' so the expected list is ASIL B then ASIL C.
                 Dim asils = Column(tree, "SELECT p.Value FROM t_object o, t_objectproperties p WHERE p.Object_ID = o.Object_ID AND o.Object_Type = 'Requirement' AND p.Property = 'ASIL' ORDER BY o.Name")
                 tree.Close()
                 Dim spec = Import(specFile)
                 Dim nesting = Column(spec, Links)
                 Dim containers = Column(spec, "SELECT p.Stereotype FROM t_object o, t_object p WHERE p.Object_ID = o.ParentID AND o.Stereotype = 'SRInstance'")
                 spec.Close()
                 Assert.Equal({"ASIL B", "ASIL C"}, asils)
                 Assert.Equal({"Nesting Brake hold > Brake on request"}, nesting)
                 Assert.Equal({"ElementInstance"}, containers)
                 Assert.Contains(XDocument.Load(specFile).Descendants(), Function(e) e.Name.LocalName = "containerElementOwnRequirement")
                 ' Single requires exactly one element node in the spec export, the ECU, which
                 ' must still hold the supplier XML.
                 Dim ecuNode = XDocument.Load(specFile).Descendants().Single(Function(e) e.Name.LocalName = "element")
                 Assert.Contains(ecuNode.Descendants(), Function(e) e.Name.LocalName = "supplier")
             End Sub)
    End Sub

    <Fact>
    Public Sub MergeCopiesSubDiagramElementsIntoTheDiagram()
        OnUi(Sub()
                 Dim package As Integer, arch As Integer
                 Dim host = Architecture(package, arch)
                 ' Arch was filled when first opened, from the Elements and Spec answer queued in
                 ' Architecture.
                 Dim filled = Shown(host, arch)
                 Answer("Cancel_Button", "") ' the new SCD asks for its SRAD diagrams on opening: none yet
                 Dim system As Integer = host.AddDiagram("SCD", "System", package).DiagramID
                 Dim empty = Shown(host, system)
                 ' Answers the merge's diagram picker with Arch, so the merge copies Arch's
                 ' objects into System.
                 Answer("TreeViewDiagram", "Arch")
                 Assert.True(host.ClickMenu("Merge Sub-Diagrams"))
                 Dim merged = Shown(host, system)
                 ' Read after the first merge: the assert expects three Interaction connectors
                 ' between the two requirement names, the one drawn on Spec plus two more.
                 Dim linked = Column(host, Links)
                 ' A second merge must add neither objects (remerged equals expected) nor links:
                 ' shownLinks must be free of duplicates.
                 Assert.True(host.ClickMenu("Merge Sub-Diagrams")) ' again: nothing new to show
                 Dim shownLinks = host.Repository.GetDiagramByID(system).DiagramLinks.Cast(Of EA.DiagramLink)().Select(Function(l) l.ConnectorID).ToList()
                 ' FindLastIndex takes the Brake hold line written by the second merge;
                 ' double-clicking it must select exactly that element on the diagram.
                 host.DoubleClickOutput(host.Repository.OutputLines.FindLastIndex(Function(l) l.Text.StartsWith("Merging element Brake hold")))
                 Dim selected = host.Repository.GetCurrentDiagram().SelectedObjects.Cast(Of EA.DiagramObject)().Select(Function(o) host.Repository.GetElementByID(o.ElementID).Name).ToList()
                 Dim remerged = Shown(host, system)
                 host.Close()
                 Dim expected = {"ElementInstance Element", "ElementInstance Element", "SRInstance Brake hold", "SRInstance Brake on request"}
                 Assert.Equal(expected, filled)
                 Assert.Empty(empty)
                 Assert.Equal(expected, merged)
                 Assert.Equal(3, linked.Where(Function(l) l = "Interaction Brake on request > Brake hold").Count())
                 Assert.Equal(expected, remerged)
                 Assert.Equal(shownLinks.Distinct(), shownLinks)
                 Assert.Equal({"Brake hold"}, selected)
             End Sub)
    End Sub

    <Fact>
    Public Sub ConnectorDialogStoresTheId()
        OnUi(Sub()
                 Dim a As EA.Element = Nothing, b As EA.Element = Nothing
                 Dim host = TwoRequirements(a, b)
                 ' The Interaction from TwoRequirements is a's only connector, so index 0 is it.
                 Dim interaction = CType(a.Connectors.GetAt(0), EA.Connector)
                 Answer("TextBoxID", "I-1", "TextBoxName", "Push")
                 Assert.True(host.DoubleClickConnector(interaction.ConnectorID))
                 Dim saved = host.Repository.GetConnectorByID(interaction.ConnectorID)
                 ' The ID tag is looked up by name; if it is missing, id?.Value gives Nothing and
                 ' the assertion fails on a value mismatch instead of throwing.
                 Dim id = CType(saved.TaggedValues.GetByName("ID"), EA.ConnectorTag)
                 host.Close()
                 Assert.Equal("Push", saved.Name)
                 Assert.Equal("I-1", id?.Value)
             End Sub)
    End Sub

    <Fact>
    Public Sub AddDividedPointSplitsTheInteraction()
        OnUi(Sub()
                 Dim a As EA.Element = Nothing, b As EA.Element = Nothing
                 Dim host = TwoRequirements(a, b)
                 ' Queued for the connector dialog opened by the double click below; the button
                 ' splits the Interaction.
                 Answer("ButtonAddDividedPoint", "")
                 Dim interaction = CType(a.Connectors.GetAt(0), EA.Connector)
                 Assert.True(host.DoubleClickConnector(interaction.ConnectorID))
                 Dim linked = Column(host, Links)
                 Dim points = Shown(host, host.Repository.GetCurrentDiagram().DiagramID)
                 host.Close()
                 ' The split leaves two Interactions meeting at a nameless point: a to the point,
                 ' then the point to b, hence the empty names beside ">".
                 Assert.Equal({"Interaction Brake on request > ", "Interaction  > Brake hold"}, linked)
                 Assert.Contains("DividedPoint ", points)
             End Sub)
    End Sub

    <Fact>
    Public Sub ReviewFilterNarrowsTheOpenDiagram()
        OnUi(Sub()
                 Dim a As EA.Element = Nothing, b As EA.Element = Nothing
                 Dim host = TwoRequirements(a, b)
                 Dim ecu = host.AddElement("Class", "", "ECU", 10, 200)
                 Assert.True(host.ClickMenu("Show Review Window"))
                 ' Picks the last open form whose first control is a ReviewView; the find helper
                 ' below searches nested controls and throws if a name is absent.
                 Dim window As Form = Application.OpenForms.Cast(Of Form)().Last(Function(f) f.Controls.Count > 0 AndAlso f.Controls(0).GetType().Name = "ReviewView")
                 Dim find = Function(name As String) window.Controls.Find(name, True)(0)
                 CType(find("TabControlReview"), TabControl).SelectedTab = CType(find("TabPageFilter"), TabPage)
                 Dim diagram = host.Repository.GetCurrentDiagram()
                 ' A search term of "hold" narrows the filter to b alone, so FilterElements holds
                 ' just b's ID as text.
                 find("TextBoxSearchTerm").Text = "hold"
                 CType(find("ButtonApply"), Button).PerformClick()
                 Dim byName = diagram.FilterElements
                 find("TextBoxSearchTerm").Text = ""
                 ' With no term and the SR box cleared, only the ECU class is left, so
                 ' FilterElements holds the ECU's ID.
                 CType(find("CheckBoxSR"), CheckBox).Checked = False
                 CType(find("ButtonApply"), Button).PerformClick()
                 Dim byKind = diagram.FilterElements
                 CType(find("ButtonReset"), Button).PerformClick()
                 Dim reset = diagram.FilterElements
                 host.CloseDiagram(diagram.DiagramID)
                 ' Cleared so that the assertion counts only the messages shown by the Apply with
                 ' no diagram open; exactly one is expected.
                 DialogDriver.Seen.Clear()
                 CType(find("ButtonApply"), Button).PerformClick() ' with no diagram open
                 Dim warned = DialogDriver.Seen.ToList()
                 host.Close()
                 window.Close()
                 Assert.Equal(CStr(b.ElementID), byName)
                 Assert.Equal(CStr(ecu.ElementID), byKind)
                 Assert.Equal("", reset)
                 Assert.Single(warned)
             End Sub)
    End Sub

    <Fact>
    Public Sub OutputLineOfTheMergeSelectsItsElement()
        OnUi(Sub()
                 Dim package As Integer, arch As Integer
                 Dim host = Architecture(package, arch)
                 ' The output window is switched on through Options before the merge, so the merge
                 ' writes lines that carry element IDs.
                 Answer("CheckBoxShowOutputWindow", "True")
                 host.ClickMenu("Options...")
                 Answer("TreeViewDiagram", "Arch")
                 host.AddDiagram("SCD", "System", package)
                 host.ClickMenu("Merge Sub-Diagrams")
                 Dim diagram = host.Repository.GetCurrentDiagram()
                 ' Takes the first output line whose Id is an object on the current diagram;
                 ' double-clicking it must select exactly that element.
                 Dim index = host.Repository.OutputLines.FindIndex(Function(l) l.Id <> 0 AndAlso diagram.GetDiagramObjectByID(l.Id, "") IsNot Nothing)
                 host.DoubleClickOutput(index)
                 Dim selected = diagram.SelectedObjects.Cast(Of EA.DiagramObject)().Select(Function(o) o.ElementID).ToList()
                 Dim line = host.Repository.OutputLines(index)
                 host.Close()
                 Assert.Equal({line.Id}, selected)
             End Sub)
    End Sub
End Class
