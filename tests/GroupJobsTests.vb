Imports Example

Public Class GroupJobsTests
    ''' <summary>Left, top, right and bottom of the element's shape on the current diagram.</summary>
    Private Shared Function Box(host As Host, id As Integer) As Integer()
        ' Coordinates are read from the diagram current at the time of the call.
        Dim shape = host.Repository.GetCurrentDiagram().GetDiagramObjectByID(id, "")
        ' Top and bottom are negative in the asserted values: a box at {10, -10, 130, -70} is 120
        ' wide and 60 high.
        Return {shape.left, shape.top, shape.right, shape.bottom}
    End Function

    <Fact>
    Public Sub GroupDialogWritesItsFieldsAndProposesAnIdForTheSubtype()
        OnUi(Sub()
                 Dim host = ModelWithDiagram(drawing:=True, kind:="SRAD")
                 ' Auto ID is switched on through Options before the group exists, so the group
                 ' dialog proposes an ID.
                 Answer("CheckBoxAutoID", "True")
                 host.ClickMenu("Options...")
                 Dim group = host.AddElement("UseCase", "RequirementGroup", "Group", 10, 10)
                 Dim member = host.AddElement("Requirement", "FSR", "Brake on request", 200, 10)
                 ' The Participation connector makes the requirement a member of the group;
                 ' member, group and connector are all colored by the group's subtype.
                 host.AddConnector("Association", "Participation", group.ElementID, member.ElementID)
                 ' Choosing the Diversity subtype leads to the proposed ID "DIV-1" asserted below.
                 Answer("TextBoxName", "Brake channels", "TextBoxAlias", "BC", "TextBoxNote", "Two channels", "ComboBoxSubType", "Diversity")
                 Assert.True(host.DoubleClickElement(group.ElementID))
                 Dim saved = host.Repository.GetElementByID(group.ElementID)
                 Dim tags = {Tag(host, group.ElementID, "ID"), Tag(host, group.ElementID, "subtype")}
                 ' Ordering by Object_ID puts the group first, because it was created before the
                 ' member.
                 Dim borders = Column(host, "SELECT BorderColor FROM t_object WHERE Object_Type IN ('UseCase', 'Requirement') ORDER BY Object_ID")
                 Dim lines = Column(host, "SELECT LineColor FROM t_connector")
                 host.Close()
                 Assert.Equal({"Brake channels", "BC", "Two channels"}, {saved.Name, saved.Alias, saved.Notes})
                 Assert.Equal({"DIV-1", "Diversity"}, tags)
                 ' RGB gives 204 + 229*256 + 255*65536 = 16770508; CStr is needed because Column
                 ' returns text.
                 Dim diversity = CStr(RGB(204, 229, 255))
                 Assert.Equal({diversity, diversity}, borders)
                 Assert.Equal({diversity}, lines)
             End Sub)
    End Sub

    <Fact>
    Public Sub DividedPointKeepsItsTypeAndRemoveRejoinsTheInteraction()
        OnUi(Sub()
                 Dim host = ModelWithDiagram(drawing:=True, kind:="SRAD")
                 Dim a = host.AddElement("Requirement", "FSR", "Brake on request", 10, 10)
                 Dim b = host.AddElement("Requirement", "FSR", "Brake hold", 300, 10)
                 Dim interaction = host.AddConnector("Association", "Interaction", a.ElementID, b.ElementID)
                 ' Naming the button with an empty value presses it; the interaction is split, and
                 ' exactly one DividedPoint object results.
                 Answer("ButtonAddDividedPoint", "")
                 host.DoubleClickConnector(interaction.ConnectorID)
                 Const Points As String = "SELECT Object_ID FROM t_object WHERE Stereotype = 'DividedPoint'"
                 ' Column returns text, so the object ID is converted with CInt before use.
                 Dim point = CInt(Column(host, Points).Single())
                 Answer("ComboBoxType", "White")
                 Assert.True(host.DoubleClickElement(point))
                 Dim type = Tag(host, point, "type")
                 ' The point is deleted from its own dialog, which must rejoin the two halves of
                 ' the interaction.
                 Answer("ButtonDelete", "")
                 Assert.True(host.DoubleClickElement(point))
                 ' Every connector is listed as "stereotype source > target" using the ||
                 ' concatenation operator; only the original Interaction, in its original
                 ' direction, may remain.
                 Dim linked = Column(host, "SELECT c.Stereotype || ' ' || s.Name || ' > ' || t.Name FROM t_connector c, t_object s, t_object t WHERE s.Object_ID = c.Start_Object_ID AND t.Object_ID = c.End_Object_ID")
                 Dim left = Column(host, Points)
                 host.Close()
                 Assert.Equal("volatile", type)
                 Assert.Equal({"Interaction Brake on request > Brake hold"}, linked)
                 Assert.Empty(left)
             End Sub)
    End Sub

    ''' <summary>
    ''' The host has no action to draw a connector onto a connector, so the ProxyConnector that the
    ''' host makes for it is made here through its API and classified by the GroupPair connector.
    ''' </summary>
    <Fact>
    Public Sub DecompositionRuleWritesTheAsilOfBothGroups()
        OnUi(Sub()
                 Dim host = ModelWithDiagram(drawing:=True, kind:="SRAD")
                 Dim first = host.AddElement("UseCase", "RequirementGroup", "Main", 10, 10)
                 Dim second = host.AddElement("UseCase", "RequirementGroup", "Backup", 300, 10)
                 Dim a = host.AddElement("Requirement", "FSR", "Brake on request", 10, 200)
                 Dim b = host.AddElement("Requirement", "FSR", "Brake by backup", 300, 200)
                 Dim constraint = host.AddElement("Requirement", "NFSR", "Independent channels", 150, 300)
                 ' The decision point is a member of the first group, so it takes that group's
                 ' share of the split rating.
                 Dim point = host.AddElement("Decision", "DecisionPoint", "Select channel", 10, 300) ' a kind with no ASIL2 tag
                 host.AddConnector("Association", "Participation", first.ElementID, a.ElementID)
                 ' The duplicate Participation must not cause the member to be rated twice.
                 host.AddConnector("Association", "Participation", first.ElementID, a.ElementID) ' drawn twice
                 host.AddConnector("Association", "Participation", first.ElementID, point.ElementID)
                 host.AddConnector("Association", "Participation", second.ElementID, b.ElementID)
                 host.AddConnector("Association", "GroupPair", first.ElementID, second.ElementID)
                 ' This proxy element is created in the first group's package to stand for a
                 ' connector.
                 Dim proxy = CType(host.Repository.GetPackageByID(first.PackageID).Elements.AddNew("", "ProxyConnector"), EA.Element)
                 proxy.Update()
                 ' Pointing Classifier_guid at the GroupPair connector's guid makes the proxy
                 ' represent that connector, so the Leading connector joins the group pair to the
                 ' constraint.
                 host.Repository.Execute("UPDATE t_object SET Classifier_guid = (SELECT ea_guid FROM t_connector WHERE Stereotype = 'GroupPair') WHERE Object_Type = 'ProxyConnector'")
                 Dim leading = host.AddConnector("Association", "Leading", proxy.ElementID, constraint.ElementID)
                 host.AddConnector("Association", "Interaction", a.ElementID, b.ElementID) ' a second leading line, to a plain link, is no rival
                 ' A second proxy, classified by the Interaction instead, also leads to the
                 ' constraint; the rule must not treat it as another group pair.
                 Dim plain = CType(host.Repository.GetPackageByID(first.PackageID).Elements.AddNew("", "ProxyConnector"), EA.Element)
                 plain.Update()
                 host.Repository.Execute($"UPDATE t_object SET Classifier_guid = (SELECT ea_guid FROM t_connector WHERE Stereotype = 'Interaction') WHERE Object_ID = {plain.ElementID}")
                 host.AddConnector("Association", "Leading", plain.ElementID, constraint.ElementID)
                 ' The constraint is rated ASIL D first; this is the rating that the decomposition
                 ' rule splits.
                 Answer("ASIL", "ASIL D")
                 host.DoubleClickElement(constraint.ElementID)
                 ' With D split into C and A, the first group's members (a and the point) get ASIL
                 ' C, the second group's member b gets ASIL A, and ASIL2 records the original D on
                 ' each.
                 Answer("ComboBoxRule", "ASIL D -> ASIL C & ASIL A")
                 Assert.True(host.DoubleClickConnector(leading.ConnectorID))
                 ' The constraint keeps ASIL D, and its ASIL2 reads "undefined".
                 Dim ratings = {constraint, a, b, point}.Select(Function(e) Tag(host, e.ElementID, "ASIL") & "/" & Tag(host, e.ElementID, "ASIL2")).ToList()
                 host.Close()
                 Assert.Equal({"ASIL D/undefined", "ASIL C/ASIL D", "ASIL A/ASIL D", "ASIL C/ASIL D"}, ratings)
             End Sub)
    End Sub

    ''' <summary>The host has no action to nest an element under another, so the nesting is set through its API.</summary>
    <Fact>
    Public Sub AutoLayoutNestsElementBoxesAndSetsOutTheRequirementTree()
        OnUi(Sub()
                 Dim host = OpenNewModel()
                 Dim package = host.AddPackage("Safety", 0).PackageID
                 host.AddDiagram("ELSD", "Elements", package)
                 Dim ecu = host.AddElement("Class", "", "ECU", 10, 10)
                 Dim sensor = host.AddElement("Class", "", "Sensor", 300, 200)
                 ' The nesting is set through the API before layout.
                 sensor.ParentID = ecu.ElementID
                 sensor.Update()
                 Assert.True(host.ClickMenu("Auto Layout"))
                 ' Both boxes are read right after the layout, before another diagram becomes
                 ' current.
                 Dim boxes = {Box(host, ecu.ElementID), Box(host, sensor.ElementID)}

                 host.AddDiagram("RTD", "Tree", package)
                 Dim goal = host.AddElement("Requirement", "SG", "No unintended braking", 400, 400)
                 Dim a = host.AddElement("Requirement", "FSR", "Brake on request", 10, 300)
                 Dim b = host.AddElement("Requirement", "FSR", "Brake hold", 10, 10)
                 ' Both requirements are nested under the goal.
                 host.AddConnector("Nesting", "", a.ElementID, goal.ElementID)
                 host.AddConnector("Nesting", "", b.ElementID, goal.ElementID)
                 Assert.True(host.ClickMenu("Auto Layout"))
                 ' Only the left and top of each box are kept, in the order goal, b, a.
                 Dim tree = {goal, b, a}.Select(Function(e) Box(host, e.ElementID)).Select(Function(r) r(0) & "," & r(1)).ToList()

                 ' The third diagram is of a kind that layout does not handle; Seen is cleared so
                 ' that only this click's messages count.
                 host.AddDiagram("MELLANEX", "Types", package)
                 DialogDriver.Seen.Clear()
                 host.ClickMenu("Auto Layout")
                 Dim warned = DialogDriver.Seen.ToList()
                 host.Close()
                 ' The sensor sits inside the ECU: left 30 = 10 + 20, right 110 = 130 - 20, top
                 ' -20 = -10 - 10, bottom -60 = -70 + 10.
                 Assert.Equal({10, -10, 130, -70}, boxes(0))
                 Assert.Equal({30, -20, 110, -60}, boxes(1))
                 ' The goal sits at (20, -35), and its children share x = 270, with b level with
                 ' the goal and a 70 lower.
                 Assert.Equal({"20,-35", "270,-35", "270,-105"}, tree)
                 Assert.Contains("only supported for ELSD and RTD", warned.Single())
             End Sub)
    End Sub
End Class
