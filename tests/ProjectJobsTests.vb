Imports Example

Public Class ProjectJobsTests
    <Fact>
    Public Sub NestedRequirementIdIsBuiltFromTheOptions()
        OnUi(Sub()
                 Dim host = ModelWithDiagram(drawing:=True, kind:="SRAD")
                 ' With the prefix, "-" as the separator, and a length of 3, the parent becomes
                 ' FSR-001; a nested requirement appends "." plus its own padded count, giving
                 ' 001.001 and then 001.002.
                 Answer("CheckBoxAutoID", "True", "CheckBoxInheritID", "True", "TextBoxIDSeparatorOfMe", "-", "TextBoxIDSeparatorOfParent", ".", "TextBoxIDLength", "3")
                 Assert.True(host.ClickMenu("Options..."))
                 Dim parent = host.AddElement("Requirement", "FSR", "Brake on request", 10, 10)
                 Dim child = host.AddElement("Requirement", "FSR", "Brake pressure", 10, 100)
                 Dim second = host.AddElement("Requirement", "FSR", "Brake light", 200, 100)
                 ' IDs are assigned when the nesting connectors are added, since no dialog is
                 ' opened before they are read.
                 host.AddConnector("Nesting", "", child.ElementID, parent.ElementID)
                 host.AddConnector("Nesting", "", second.ElementID, parent.ElementID)
                 Dim ids = {parent, child, second}.Select(Function(e) Tag(host, e.ElementID, "ID")).ToList()
                 host.Close()
                 Assert.Equal({"FSR-001", "FSR-001.001", "FSR-001.002"}, ids)
             End Sub)
    End Sub

    <Fact>
    Public Sub DefinedSearchListsTheRequirementsOfAType()
        OnUi(Sub()
                 Dim host = ModelWithDiagram(drawing:=True, kind:="SRAD")
                 Dim brake = host.AddElement("Requirement", "FSR", "Brake on request", 10, 10)
                 host.AddElement("Requirement", "TSR", "Valve opens", 10, 100)
                 ' The only defined search is XML whose RootTable Filter is SQL with a "<Search
                 ' Term>" placeholder, filled here with FSR and run directly.
                 Dim filter = XDocument.Parse(host.Repository.DefinedSearches.Single()).Descendants("RootTable").Single().@Filter
                 Dim found = Column(host, filter.Replace("<Search Term>", "FSR"))
                 Assert.True(host.Repository.IsTechnologyEnabled("MELLANEX"))
                 ' The FSR element must carry the qualified SR stereotype of the technology.
                 Assert.True(brake.HasStereotype("MELLANEX::SR"))
                 host.Close()
                 ' Results are compared by GUID; only the FSR requirement is found, and the TSR
                 ' one is left out.
                 Assert.Equal({brake.ElementGUID}, found)
             End Sub)
    End Sub

    <Fact>
    Public Sub ModellingDiagramTakesRequirementsOnlyAsInstances()
        OnUi(Sub()
                 Dim host = OpenNewModel()
                 Dim package = host.AddPackage("Safety", 0).PackageID
                 host.AddDiagram("RTD", "Tree", package)
                 ' On the RTD diagram the requirement is accepted as a plain element.
                 Dim brake = host.AddElement("Requirement", "FSR", "Brake on request", 10, 10)
                 ' A prompt raised while the SCD diagram is added is answered with Cancel, yet the
                 ' diagram is still used afterwards.
                 Answer("Cancel_Button", "")
                 Dim diagram = host.AddDiagram("SCD", "System", package)
                 DialogDriver.Seen.Clear()
                 ' A requirement added directly on the SCD diagram is refused: AddElement returns
                 ' Nothing and one warning is seen.
                 Dim refused = host.AddElement("Requirement", "FSR", "Brake hold", 10, 10)
                 Dim warned = DialogDriver.Seen.ToList()
                 host.AddElement("Requirement", "NFSR", "Speed limit", 10, 100)
                 ' Dropping the existing FSR requirement makes an SRInstance classified by that
                 ' requirement.
                 host.Drop(brake.ElementID, 200, 10, 0)
                 Dim shown = host.Repository.GetDiagramByID(diagram.DiagramID).DiagramObjects.Cast(Of EA.DiagramObject)().Select(Function(o) host.Repository.GetElementByID(o.ElementID)).ToList()
                 Dim classifiers = shown.Select(Function(e) host.Repository.GetElementByID(e.ClassifierID)).Select(Function(c) c.Stereotype & " " & c.Name).ToList()
                 host.Close()
                 Assert.Null(refused)
                 Assert.Single(warned)
                 ' Both lists are sorted, so the comparison does not depend on diagram object
                 ' order.
                 Assert.Equal({"NFSRInstance Speed limit", "SRInstance Brake on request"}, shown.Select(Function(e) e.Stereotype & " " & e.Name).OrderBy(Function(t) t))
                 Assert.Equal({"FSR Brake on request", "NFSR Speed limit"}, classifiers.OrderBy(Function(t) t))
             End Sub)
    End Sub

    <Fact>
    Public Sub InteractionRuleRefusesSelfAndSecondOutgoing()
        OnUi(Sub()
                 Dim host = ModelWithDiagram(drawing:=True, kind:="SRAD")
                 Dim a = host.AddElement("Requirement", "FSR", "Brake on request", 10, 10)
                 Dim b = host.AddElement("Requirement", "FSR", "Brake hold", 300, 10)
                 Dim c = host.AddElement("Requirement", "FSR", "Brake light", 300, 200)
                 DialogDriver.Seen.Clear()
                 ' A self-loop is refused; a second outgoing interaction from a is refused; b to c
                 ' is allowed because b has no outgoing interaction yet.
                 Dim self = host.AddConnector("Association", "Interaction", a.ElementID, a.ElementID)
                 Dim first = host.AddConnector("Association", "Interaction", a.ElementID, b.ElementID)
                 Dim second = host.AddConnector("Association", "Interaction", a.ElementID, c.ElementID)
                 Dim other = host.AddConnector("Association", "Interaction", b.ElementID, c.ElementID)
                 host.Close()
                 Assert.Equal(2, DialogDriver.Seen.Count)
                 Assert.Null(self)
                 Assert.NotNull(first)
                 Assert.Null(second)
                 Assert.NotNull(other)
             End Sub)
    End Sub

    <Fact>
    Public Sub AsilGoesDownToNestedRequirementsAndUpToTheirElement()
        OnUi(Sub()
                 Dim host = OpenNewModel(drawing:=True)
                 Dim package = host.AddPackage("Safety", 0).PackageID
                 ' The ASIL inheritance option is switched on before any requirement is nested.
                 Answer("CheckBoxInheritASIL", "True")
                 host.ClickMenu("Options...")
                 host.AddDiagram("MELLANEX", "Types", package)
                 Dim parent = host.AddElement("Requirement", "FSR", "Brake on request", 10, 10)
                 Dim child = host.AddElement("Requirement", "FSR", "Brake pressure", 10, 100)
                 Dim other = host.AddElement("Requirement", "FSR", "Brake light", 10, 200)
                 Answer("ASIL", "ASIL C")
                 host.DoubleClickElement(parent.ElementID)
                 Answer("ASIL", "ASIL A")
                 host.DoubleClickElement(other.ElementID)
                 ' Nesting happens after the parent is rated, so the child picks up ASIL C at that
                 ' moment.
                 host.AddConnector("Nesting", "", child.ElementID, parent.ElementID)
                 Dim inherited = Tag(host, child.ElementID, "ASIL")

                 Dim diagram = host.AddDiagram("SRAD", "Reqs", package)
                 Dim ecu = host.AddElement("Class", "", "ECU", 10, 10)
                 ' The last argument places both requirements in the ECU, rated C and A
                 ' respectively.
                 host.Drop(child.ElementID, 20, 40, ecu.ElementID)
                 host.Drop(other.ElementID, 20, 140, ecu.ElementID)
                 host.ModifyDiagram(diagram.DiagramID) ' the drops' own change, which the add-in passes over
                 ' More than a second passes before the second change, which is the one the
                 ' calculation is expected to follow.
                 Threading.Thread.Sleep(1100)
                 host.ModifyDiagram(diagram.DiagramID)
                 Dim calculated = host.Repository.GetElementByID(ecu.ElementID).TaggedValues.Cast(Of EA.TaggedValue)().Where(Function(t) t.Name = "ASIL").Select(Function(t) t.Value).ToList()
                 host.Close()
                 Assert.Equal("ASIL C", inherited)
                 ' The ECU gets a single ASIL tag holding the higher of C and A.
                 Assert.Equal({"ASIL C"}, calculated)
             End Sub)
    End Sub
    <Fact>
    Public Sub ElementKeepsADecomposedAsilOverRepeatedCalculations()
        OnUi(Sub()
                 Dim host = OpenNewModel(drawing:=True)
                 Dim package = host.AddPackage("Safety", 0).PackageID
                 host.AddDiagram("MELLANEX", "Types", package)
                 Dim requirement = host.AddElement("Requirement", "FSR", "Brake on request", 10, 10)
                 ' The requirement is rated D before decomposition and B after it.
                 Answer("ASIL", "ASIL D", "ASIL after decomposition", "ASIL B")
                 host.DoubleClickElement(requirement.ElementID)
                 Dim diagram = host.AddDiagram("SRAD", "Reqs", package)
                 Dim ecu = host.AddElement("Class", "", "ECU", 10, 10)
                 host.Drop(requirement.ElementID, 20, 40, ecu.ElementID)
                 host.ModifyDiagram(diagram.DiagramID) ' the drop's own change, which the add-in passes over
                 Dim ratings As New List(Of String)
                 ' Two passes are run; the second must give the same result, so the calculation
                 ' must not take its own earlier output as new input.
                 For Each pass As Integer In {1, 2}
                     Threading.Thread.Sleep(1100)
                     host.ModifyDiagram(diagram.DiagramID)
                     ratings.Add(Tag(host, ecu.ElementID, "ASIL") & "/" & Tag(host, ecu.ElementID, "ASIL2"))
                 Next
                 host.Close()
                 ' The ECU shows the decomposed B as its ASIL and the original D as ASIL2 after
                 ' both passes.
                 Assert.Equal({"ASIL B/ASIL D", "ASIL B/ASIL D"}, ratings)
             End Sub)
    End Sub
    <Fact>
    Public Sub DefaultSettingsSurviveTheirFirstSave()
        ' Filled inside the UI callback and used after it returns, to start the child processes.
        Dim model As String = Nothing
        OnUi(Sub()
                 Dim host = ModelWithDiagram(drawing:=True, kind:="SRAD")
                 host.AddElement("Requirement", "FSR", "Brake on request", 10, 10)
                 model = host.Repository.ConnectionString
                 host.Close()
             End Sub)
        ' Two later starts with fresh user settings: the first saves them when its dialog closes, the second reads them.
        Dim settings As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        For Each action As String In {"dblclick-element 2", "add-element Decision DividedPoint Point"}
            ' The current host executable is started again with the test assembly path first, then
            ' the quoted model path, then the action with --diagram 1 --ok.
            Dim start As New ProcessStartInfo(Process.GetCurrentProcess().MainModule.FileName, String.Format("""{0}"" ""{1}"" {2} --diagram 1 --ok", GetType(Program).Assembly.Location, model, action)) With {.UseShellExecute = False}
            start.EnvironmentVariables("XDG_DATA_HOME") = settings
            ' Waiting for each start to exit makes the second one read the settings saved by the
            ' first.
            Process.Start(start).WaitForExit()
        Next
        Dim repository As New EA.Repository
        repository.OpenFile(model)
        ' Element 3 is the point added by the second start; "fixed" is expected there, so the
        ' settings saved by the first start must still supply the point's type.
        Dim type As String = CType(repository.GetElementByID(3).TaggedValues.GetByName("type"), EA.TaggedValue).Value
        repository.CloseFile()
        Assert.Equal("fixed", type)
    End Sub
End Class
