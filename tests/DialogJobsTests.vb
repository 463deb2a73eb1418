Imports Example

''' <summary>
''' Each test runs inside OnUi and drives the add-in's windows through DialogDriver. Values given to
''' Answer before an action are filled into the window that action opens, keyed either by control
''' name (TextBoxID) or by grid row caption (ASIL, Supplier). Results are then read back from the
''' repository before Close.
''' </summary>
Public Class DialogJobsTests
    ''' <summary>
    ''' Row caption that a safety goal's dialog must lack and a functional requirement's dialog must
    ''' show; kept in one constant so both assertions use the same spelling.
    ''' </summary>
    Private Const AfterDecomposition As String = "ASIL after decomposition"

    ''' <summary>Adds a user attribute in Definitions > User Attributes..., as a user fills the window.</summary>
    Private Shared Sub AddAttribute(host As Host, name As String, target As String, value As String)
        ' The hook sets itself to Nothing before acting, so a window opened while it runs does not
        ' run it a second time.
        DialogDriver.Hook = Sub(f)
                                DialogDriver.Hook = Nothing
                                CType(f.Controls.Find("ButtonNew", True)(0), Button).PerformClick()
                                ' The answers are registered only after New has been pressed, and
                                ' Fill then writes them into the fields of the window.
                                Answer("TextBoxName", name, "ComboBoxTarget", target, "TextBoxValue", value)
                                DialogDriver.Fill(f)
                                DialogDriver.Press(f)
                            End Sub
        ' The window is handled entirely by the hook; the assertion only requires the menu click
        ' to report success.
        Assert.True(host.ClickMenu("User Attributes..."))
        ' Hook and answers are reset after the click, so a hook that never ran or answers left
        ' unused cannot leak into the caller's next dialog.
        DialogDriver.Hook = Nothing
        DialogDriver.Values.Clear()
    End Sub

    ''' <summary>Name and value of each grid row of the window the double-click opens, which is then answered with OK.</summary>
    Private Shared Function DialogRows(host As Host, id As Integer) As Dictionary(Of String, String)
        ' Keyed by the caption in the first cell of each row; if a caption appears twice, the
        ' later row's value wins.
        Dim rows As New Dictionary(Of String, String)
        DialogDriver.Hook = Sub(f)
                                DialogDriver.Hook = Nothing
                                ' Single makes the read fail when the window holds no grid or more
                                ' than one grid.
                                For Each row As DataGridViewRow In DialogDriver.AllControls(f).OfType(Of DataGridView)().Single().Rows
                                    rows(CStr(row.Cells(0).Value)) = CStr(row.Cells(1).Value)
                                Next
                                ' Confirming the window lets DoubleClickElement return to the
                                ' test.
                                DialogDriver.Press(f)
                            End Sub
        ' The result of the double-click is not checked: if no window opens, the hook never runs
        ' and the dictionary comes back empty.
        host.DoubleClickElement(id)
        DialogDriver.Hook = Nothing
        Return rows
    End Function

    ''' <summary>The instance of the element that a drop from the tree made on a second SRSD diagram.</summary>
    Private Shared Function DropInstance(host As Host, classifier As EA.Element) As EA.Element
        host.AddDiagram("SRSD", "Instances", classifier.PackageID)
        host.Drop(classifier.ElementID, 10, 100, 0)
        ' The fresh diagram holds only the dropped object, so index 0 is the instance; its
        ' ElementID differs from the classifier's ElementID.
        Return host.Repository.GetElementByID(CType(host.Repository.GetCurrentDiagram().DiagramObjects.GetAt(0), EA.DiagramObject).ElementID)
    End Function

    <Fact>
    Public Sub ElementDialogEditsTheElementAndItsInstances()
        OnUi(Sub()
                 Dim host = ModelWithDiagram(drawing:=False)
                 Dim unit = host.AddElement("Class", "Element", "Brake Unit", 10, 10)
                 ' An Element-target attribute with an empty default, so the instance's dialog
                 ' shows a Supplier row that Answer can fill by its caption.
                 AddAttribute(host, "Supplier", "Element", "")
                 Dim instance = DropInstance(host, unit)
                 Answer("TextBoxName", "Brake ECU", "TextBoxAlias", "BE", "TextBoxID", "E-1", "Supplier", "ACME")
                 ' The instance is edited, not the classifier, so the assertions prove that edits
                 ' made on an instance reach the classifier and are copied to every instance.
                 Assert.True(host.DoubleClickElement(instance.ElementID))
                 ' Both elements are fetched again after the dialog, so the assertions see the
                 ' stored values rather than the objects fetched before the edit.
                 Dim element = host.Repository.GetElementByID(unit.ElementID)
                 Dim copy = host.Repository.GetElementByID(instance.ElementID)
                 ' Tags are read before Close, because the repository is used through host, which
                 ' is closed on the next line.
                 Dim tags = {Tag(host, unit.ElementID, "ID"), Tag(host, unit.ElementID, "Supplier"), Tag(host, instance.ElementID, "ID")}
                 host.Close()
                 Assert.Equal({"Brake ECU", "BE"}, {element.Name, element.Alias})
                 Assert.Equal({"Brake ECU", "BE"}, {copy.Name, copy.Alias})
                 ' ID must reach both the classifier and its instance; Supplier is only checked on
                 ' the classifier.
                 Assert.Equal({"E-1", "ACME", "E-1"}, tags)
             End Sub)
    End Sub

    <Fact>
    Public Sub RequirementDialogWritesIdAndAsil()
        OnUi(Sub()
                 Dim host = ModelWithDiagram(drawing:=True)
                 Dim requirement = host.AddElement("Requirement", "FSR", "Brake on request", 10, 10)
                 ' "ASIL" is answered by its grid row caption, and the stored value is the full
                 ' text "ASIL C".
                 Answer("TextBoxID", "FSR-7", "ASIL", "ASIL C")
                 Assert.True(host.DoubleClickElement(requirement.ElementID))
                 Dim tags = {Tag(host, requirement.ElementID, "ID"), Tag(host, requirement.ElementID, "ASIL")}
                 host.Close()
                 Assert.Equal({"FSR-7", "ASIL C"}, tags)
             End Sub)
    End Sub

    <Fact>
    Public Sub UserAttributeIsStoredAndShownForItsTargetOnly()
        OnUi(Sub()
                 Dim host = ModelWithDiagram(drawing:=True)
                 Dim requirement = host.AddElement("Requirement", "FSR", "Brake on request", 10, 10)
                 Dim unit = host.AddElement("Class", "Element", "Brake Unit", 200, 10)
                 ' This attribute targets Requirement only and carries a default value, which the
                 ' requirement dialog must show after reopening.
                 AddAttribute(host, "Supplier", "Requirement", "ACME")
                 ' The options are stored as one ';'-separated Description in t_xref, and field 14
                 ' holds the user attributes as name:target:value:#. Single fails if the options
                 ' row is missing or written twice.
                 Dim stored = Column(host, "SELECT Description FROM t_xref WHERE Name = 'MELLANEX_Options'").Single().Split(";"c)(14)
                 ' The connection string doubles as the model's file path for reopening.
                 Dim file As String = host.Repository.ConnectionString
                 host.Close()
                 ' A fresh Host reopens the file, so the rows on the following lines prove the
                 ' attribute was saved rather than held in memory.
                 Dim again As New Host
                 again.Open(file)
                 Dim requirementRows = DialogRows(again, requirement.ElementID)
                 Dim elementRows = DialogRows(again, unit.ElementID)
                 again.Close()
                 Assert.Equal("Supplier:Requirement:ACME:#", stored)
                 Assert.Equal("ACME", requirementRows("Supplier"))
                 ' The Class element's dialog must not show the attribute, because its target is
                 ' Requirement.
                 Assert.False(elementRows.ContainsKey("Supplier"))
             End Sub)
    End Sub

    ''' <summary>A value with ':' is refused, on New as on OK; the entry, already renamed, is corrected and saved.</summary>
    <Fact>
    Public Sub RefusedAttributeValueIsCorrectedInPlace()
        OnUi(Sub()
                 Dim host = ModelWithDiagram(drawing:=True)
                 DialogDriver.Hook = Sub(f)
                                         DialogDriver.Hook = Nothing
                                         Dim newButton = CType(f.Controls.Find("ButtonNew", True)(0), Button)
                                         newButton.PerformClick()
                                         Answer("TextBoxName", "Owner", "ComboBoxTarget", "Requirement", "TextBoxValue", "Bob:Alice")
                                         DialogDriver.Fill(f)
                                         ' BeginInvoke defers the second New click until the
                                         ' current message has been handled, so this hook returns
                                         ' first and the refusal warning can be answered.
                                         f.BeginInvoke(New Action(Sub()
                                                                      newButton.PerformClick() ' its warning is answered after this tick
                                                                      ' Only the value is answered again; name and target
                                                                      ' stay as already entered, so the same entry is
                                                                      ' corrected instead of a second one being added.
                                                                      Answer("TextBoxValue", "Bob")
                                                                      DialogDriver.Fill(f)
                                                                      DialogDriver.Press(f)
                                                                  End Sub))
                                     End Sub
                 Assert.True(host.ClickMenu("User Attributes..."))
                 DialogDriver.Values.Clear()
                 Dim stored = Column(host, "SELECT Description FROM t_xref WHERE Name = 'MELLANEX_Options'").Single().Split(";"c)(14)
                 host.Close()
                 ' One entry with the corrected value shows that the refused value was never
                 ' stored.
                 Assert.Equal("Owner:Requirement:Bob:#", stored)
             End Sub)
    End Sub

    <Fact>
    Public Sub UpdatePropertiesWritesOnlyTheChangedRowToSelectedObjectsOfItsTarget()
        OnUi(Sub()
                 Dim host = ModelWithDiagram(drawing:=True)
                 ' Two requirements will be selected and one will not; a Class element of the
                 ' other target type is also selected.
                 Dim first = host.AddElement("Requirement", "FSR", "Brake on request", 10, 10)
                 Dim second = host.AddElement("Requirement", "TSR", "Brake hold", 200, 10)
                 Dim other = host.AddElement("Requirement", "FSR", "Brake release", 400, 10)
                 Dim unit = host.AddElement("Class", "Element", "Brake Unit", 10, 200)
                 ' All three attributes start empty; two target Requirement and one targets
                 ' Element.
                 AddAttribute(host, "Supplier", "Requirement", "")
                 AddAttribute(host, "Owner", "Requirement", "")
                 AddAttribute(host, "Cost", "Element", "")
                 ' Owner is given a value on the first requirement through its own dialog, so the
                 ' bulk update can be shown not to overwrite that value.
                 Answer("Owner", "Bob")
                 host.DoubleClickElement(first.ElementID)
                 ' The selection includes the Class element, which must be skipped because
                 ' Supplier targets Requirement.
                 host.Repository.SelectObjects(first.ElementID, second.ElementID, unit.ElementID)
                 ' Only the Supplier row is answered, so Supplier is the only changed row in the
                 ' bulk dialog.
                 Answer("Supplier", "ACME")
                 Assert.True(host.ClickMenu("Update Properties of Selection..."))
                 Dim supplier = {first, second, other, unit}.Select(Function(e) Tag(host, e.ElementID, "Supplier")).ToList()
                 Dim kept = {Tag(host, first.ElementID, "Owner"), Tag(host, second.ElementID, "Owner"), Tag(host, unit.ElementID, "Cost")}
                 host.Close()
                 ' The order follows the array: the two selected requirements, then the unselected
                 ' one, then the Class element.
                 Assert.Equal({"ACME", "ACME", Nothing, Nothing}, supplier)
                 ' The first requirement keeps its Owner value, the second stays unset (the
                 ' unchanged Owner row was not copied), and Cost on the element is untouched.
                 Assert.Equal({"Bob", Nothing, Nothing}, kept)
             End Sub)
    End Sub

    <Fact>
    Public Sub SafetyGoalDialogHasNoAfterDecompositionRow()
        OnUi(Sub()
                 Dim host = ModelWithDiagram(drawing:=True)
                 Dim goal = host.AddElement("Requirement", "SG", "No unintended braking", 10, 10)
                 Dim requirement = host.AddElement("Requirement", "FSR", "Brake on request", 200, 10)
                 ' The SG and FSR stereotypes are compared through the grids of their own dialogs.
                 Dim goalRows = DialogRows(host, goal.ElementID)
                 Dim requirementRows = DialogRows(host, requirement.ElementID)
                 host.Close()
                 ' The goal's grid must contain ASIL, so the missing decomposition row cannot be
                 ' explained by an empty grid.
                 Assert.Contains("ASIL", goalRows.Keys)
                 Assert.DoesNotContain(AfterDecomposition, goalRows.Keys)
                 Assert.Contains(AfterDecomposition, requirementRows.Keys)
             End Sub)
    End Sub

    <Fact>
    Public Sub SavedRequirementIdReachesItsInstancesUnquoted()
        OnUi(Sub()
                 Dim host = ModelWithDiagram(drawing:=False, kind:="RTD")
                 Dim requirement = host.AddElement("Requirement", "FSR", "Brake on request", 10, 10)
                 ' The instance is made on a separate SRSD diagram before the ID is saved on the
                 ' classifier.
                 Dim instance = DropInstance(host, requirement)
                 Answer("TextBoxID", "FSR-7")
                 Assert.True(host.DoubleClickElement(requirement.ElementID))
                 Dim ids = {Tag(host, requirement.ElementID, "ID"), Tag(host, instance.ElementID, "ID")}
                 host.Close()
                 ' The instance must hold exactly "FSR-7", the same text as the classifier, with
                 ' no quotes added while it is copied.
                 Assert.Equal({"FSR-7", "FSR-7"}, ids)
             End Sub)
    End Sub
End Class
