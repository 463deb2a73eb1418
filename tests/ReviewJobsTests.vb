Imports Example

''' <summary>
''' Each test runs on the shared UI thread through OnUi and builds its own model file. It drives the
''' add-in through menu clicks and scripted dialog answers, then reads the result back through SQL
''' or the repository. Assertions come after host.Close, so a failed one is caught by OnUi and
''' rethrown on the test thread.
''' </summary>
Public Class ReviewJobsTests
    ''' <summary>An element diagram with two element classes on it, open in a new model.</summary>
    Private Shared Function ElementDiagram() As Host
        Dim host = OpenNewModel()
        ' The diagram goes into a new package with parent ID 0. The two class elements added next
        ' become the objects that the two tests using this helper read back from t_diagramobjects.
        host.AddDiagram("ELSD", "Elements", host.AddPackage("Safety", 0).PackageID)
        host.AddElement("Class", "", "ECU", 10, 10)
        host.AddElement("Class", "", "Sensor", 200, 10)
        Return host
    End Function

    ''' <summary>Answers the next definitions window as a user adds an entry: the first entry looked at, New, the new entry selected and filled, OK.</summary>
    Private Shared Sub AddNewEntry(ParamArray pairs() As String)
        ' Pairs must alternate control name and value. Answer reads pairs(i + 1), so an odd count
        ' throws.
        Answer(pairs)
        ' The hook acts on the window opened by the next menu click. Callers set it before
        ' clicking and reset it to Nothing afterwards.
        DialogDriver.Hook = Sub(f)
                                Dim found = f.Controls.Find("ButtonNew", True)
                                ' Only a window that has a ButtonNew gets the select, New and
                                ' select steps. Any other window is just filled and confirmed.
                                If found.Length > 0 Then
                                    Dim list = CType(f.Controls.Find("ListBoxType", True)(0), ListBox)
                                    ' Index 0 is the entry being viewed when New is pressed.
                                    ' NewGroupTypeIsStored relies on that entry keeping its
                                    ' colour.
                                    list.SelectedIndex = 0
                                    CType(found(0), Button).PerformClick()
                                    ' The new entry is taken to be the last item. Selecting it
                                    ' makes Fill write the text boxes into the new entry rather
                                    ' than the old one.
                                    list.SelectedIndex = list.Items.Count - 1
                                End If
                                ' Fill must come before Press, so the values are in place when the
                                ' window is confirmed.
                                DialogDriver.Fill(f)
                                DialogDriver.Press(f)
                            End Sub
    End Sub

    ''' <summary>
    ''' Description holds semicolon-separated fields. The tests read field 2 for requirement types
    ''' and field 11 for group types.
    ''' </summary>
    Private Const Options As String = "SELECT Description FROM t_xref WHERE Name = 'MELLANEX_Options'"

    <Fact>
    Public Sub CheckDiagramFlipsTheNestingStyleOfTheElements()
        OnUi(Sub()
                 Dim host = ElementDiagram()
                 ' Ordering by Instance_ID keeps both reads in the same object order.
                 Const Styles As String = "SELECT ObjectStyle FROM t_diagramobjects ORDER BY Instance_ID"
                 Assert.True(host.ClickMenu("Check Diagram"))
                 Dim first = Column(host, Styles)
                 host.ClickMenu("Check Diagram")
                 Dim second = Column(host, Styles)
                 host.Close()
                 ' Two clicks make a round trip: the first sets NSL=1 on every object, the second
                 ' sets NSL=0.
                 Assert.All(first, Sub(s) Assert.EndsWith(";NSL=1;", s))
                 Assert.All(second, Sub(s) Assert.EndsWith(";NSL=0;", s))
             End Sub)
    End Sub

    <Fact>
    Public Sub ShowHideIdTogglesTheOptionOfEachObject()
        OnUi(Sub()
                 Dim host = ElementDiagram()
                 Dim diagram = host.Repository.GetCurrentDiagram()
                 ' This keeps the first ';' field of each style and drops its first five
                 ' characters. The rest must match the key that the add-in writes as OPTIONS_<key>
                 ' in StyleEx.
                 Dim duids = Column(host, "SELECT ObjectStyle FROM t_diagramobjects ORDER BY Instance_ID").Select(Function(s) s.Split(";"c)(0).Substring(5)).ToList()
                 Assert.True(host.ClickMenu("Show/Hide ID"))
                 ' The diagram is fetched again by ID after each click, so StyleEx reflects what
                 ' was stored.
                 Dim hidden = host.Repository.GetDiagramByID(diagram.DiagramID).StyleEx
                 host.ClickMenu("Show/Hide ID")
                 Dim shown = host.Repository.GetDiagramByID(diagram.DiagramID).StyleEx
                 host.Close()
                 Assert.All(duids, Sub(d) Assert.Contains($"OPTIONS_{d}=ShowID=0:;", hidden))
                 Assert.All(duids, Sub(d) Assert.Contains($"OPTIONS_{d}=;", shown))
             End Sub)
    End Sub

    <Fact>
    Public Sub CheckerNarrowsTheDiagramToTheChosenElementsRelations()
        OnUi(Sub()
                 Dim host = OpenNewModel(drawing:=True)
                 host.AddDiagram("SRAD", "Reqs", host.AddPackage("Safety", 0).PackageID)
                 Dim a = host.AddElement("Requirement", "FSR", "Brake on request", 10, 10)
                 Dim b = host.AddElement("Requirement", "FSR", "Brake hold", 300, 10)
                 host.AddElement("Requirement", "FSR", "Warn driver", 600, 10)
                 Dim ecu = host.AddElement("Class", "", "ECU", 10, 200)
                 ' Only a and b are connected. Warn driver has no relation, and ECU is a class
                 ' rather than a requirement.
                 host.AddConnector("Association", "Interaction", a.ElementID, b.ElementID)
                 Assert.True(host.ClickMenu("Show Review Window"))
                 ' The review window is the last open form whose first control has the type name
                 ' ReviewView.
                 Dim window As Form = Application.OpenForms.Cast(Of Form)().Last(Function(f) f.Controls.Count > 0 AndAlso f.Controls(0).GetType().Name = "ReviewView")
                 CType(window.Controls.Find("CheckBoxChecker", True)(0), CheckBox).Checked = True
                 ' This stands in for the host reporting that a was selected, which makes the
                 ' ticked checker filter the diagram.
                 host.Addin.EA_OnContextItemChanged(host.Repository, a.ElementGUID, EA.ObjectType.otElement)
                 Dim filter = host.Repository.GetCurrentDiagram().FilterElements
                 host.Close()
                 window.Close()
                 ' The filter should hold a, its related b and the class ECU, but not the
                 ' unrelated requirement. IDs are sorted, so the order of the filter string
                 ' doesn't matter.
                 Assert.Equal({a.ElementID, b.ElementID, ecu.ElementID}, filter.Split(","c).Select(Function(s) CInt(s)).OrderBy(Function(i) i))
             End Sub)
    End Sub

    <Fact>
    Public Sub NewRequirementTypeIsStoredAndDeclaredAtTheNextStart()
        OnUi(Sub()
                 Dim host = OpenNewModel()
                 AddNewEntry("TextBoxName", "XSR", "TextBoxDisplayName", "Extra requirement", "TextBoxID", "XR")
                 Assert.True(host.ClickMenu("Requirement Types..."))
                 DialogDriver.Hook = Nothing
                 Dim stored = Column(host, Options).Single().Split(";"c)(2)
                 host.Close()
                 ' This second host is never opened on the file. The check is that the technology
                 ' it declares includes the stored type.
                 Dim reopened As New Host
                 Dim technology = XDocument.Parse(CStr(reopened.Addin.EA_OnInitializeTechnologies(reopened.Repository)))
                 Assert.Contains("#XSR:Extra requirement=White=XR#", stored) ' no colour chosen: white
                 ' 16777215 is 255 + 255×256 + 255×65536, which is white, matching White in the
                 ' stored entry.
                 Assert.Equal("16777215", technology.Descendants("Stereotype").Single(Function(s) s.@name = "XSR").@bgcolor)
             End Sub)
    End Sub

    <Fact>
    Public Sub NewGroupTypeIsStored()
        OnUi(Sub()
                 Dim host = OpenNewModel()
                 ' No colour is given, so the stored entry has an empty middle field:
                 ' Watchdog==WD.
                 AddNewEntry("TextBoxName", "Watchdog", "TextBoxID", "WD")
                 Assert.True(host.ClickMenu("Requirement Group Types..."))
                 DialogDriver.Hook = Nothing
                 Dim stored = Column(host, Options).Single().Split(";"c)(11)
                 host.Close()
                 Assert.EndsWith("#Watchdog==WD#", stored)
                 Assert.StartsWith("Redundancy=255, 204, 204=RED#", stored) ' the entry looked at keeps its colour
             End Sub)
    End Sub

    <Fact>
    Public Sub AboutShowsTheVersionWithoutWarning()
        OnUi(Sub()
                 Dim host = OpenNewModel()
                 Dim labels As New Dictionary(Of String, String)
                 ' This hook only reads the labels and closes the form, so the About window is
                 ' never confirmed.
                 DialogDriver.Hook = Sub(f)
                                         For Each name In {"LabelVersion", "LabelWarning"}
                                             labels(name) = f.Controls.Find(name, True)(0).Text
                                         Next
                                         f.Close()
                                     End Sub
                 Assert.True(host.ClickMenu("About..."))
                 DialogDriver.Hook = Nothing
                 host.Close()
                 Assert.Matches("^Version \d+\.\d+\.\d+\.\d+$", labels("LabelVersion")) ' the version of the process's program
                 ' An empty LabelWarning means no warning was shown.
                 Assert.Equal("", labels("LabelWarning"))
             End Sub)
    End Sub
End Class
