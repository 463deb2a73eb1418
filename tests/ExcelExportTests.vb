Imports Example

Public Class ExcelExportTests
    ''' <summary>Clicks the export menu with the list answered; the workbook's rows as "cell|cell|..." (trimmed), or Nothing when none was written.</summary>
    Private Shared Function Export(host As Host, ParamArray answers() As String) As List(Of String)
        ' Each export gets a fresh file name, so a file left over from an earlier call cannot be
        ' mistaken for new output.
        Dim fileName As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xlsx")
        ' The output path is handed over through this variable, which is set only around the menu
        ' click and cleared afterwards.
        Environment.SetEnvironmentVariable("MELLANEX_EXCEL_OUT", fileName)
        Answer(answers)
        Assert.True(host.ClickMenu("Export List to Excel..."))
        Environment.SetEnvironmentVariable("MELLANEX_EXCEL_OUT", Nothing)
        ' No file means the export was refused; callers test for Nothing.
        If Not IO.File.Exists(fileName) Then Return Nothing
        Using book As New ClosedXML.Excel.XLWorkbook(fileName)
            ' Each used row is joined from column 1 to its last used cell, so empty cells in
            ' between become empty fields and columns keep their positions.
            Return book.Worksheet(1).RowsUsed().Select(Function(r) String.Join("|", r.Cells(1, r.LastCellUsed().Address.ColumnNumber).Select(Function(c) c.GetString().Trim()))).ToList()
        End Using
    End Function

    <Fact>
    Public Sub ExportListWritesTheOpenDiagramsRequirementsWithTheirElement()
        OnUi(Sub()
                 Dim host = OpenNewModel(drawing:=True)
                 host.AddDiagram("SRAD", "Architecture", host.AddPackage("Safety", 0).PackageID)
                 Dim ecu = host.AddElement("Class", "Element", "Brake ECU", 10, 10)
                 Dim fsr = host.AddElement("Requirement", "FSR", "Brake on request", 300, 10)
                 Dim tsr = host.AddElement("Requirement", "TSR", "Brake pressure control", 300, 200)
                 Answer("TextBoxID", "E1")
                 host.DoubleClickElement(ecu.ElementID)
                 Answer("TextBoxID", "7", "ASIL", "C")
                 host.DoubleClickElement(fsr.ElementID)
                 Answer("TextBoxID", "8", "ASIL", "B", "TextBoxNotes", "Within 10 ms")
                 host.DoubleClickElement(tsr.ElementID)
                 ' Ownership is set through the API, and it shows in the export as OwnerElementID
                 ' E1 and OwnerElement "Brake ECU" on the FSR row.
                 Dim owned As EA.Element = host.Repository.GetElementByID(fsr.ElementID)
                 owned.ParentID = ecu.ElementID
                 owned.Update()
                 Dim valve = host.AddElement("Class", "Element", "Valve", 600, 10)
                 Dim pump = host.AddElement("Class", "Element", "Pump", 600, 200)
                 ' The valve and pump point at each other; the export must still finish, and the
                 ' TSR row's Outputs field stays empty.
                 host.AddConnector("Association", "Interaction", tsr.ElementID, valve.ElementID) ' its outputs run into a loop of elements
                 host.AddConnector("Association", "Interaction", valve.ElementID, pump.ElementID)
                 host.AddConnector("Association", "Interaction", pump.ElementID, valve.ElementID)
                 Dim rows = Export(host, "ComboBoxTarget", "Requirements of the open diagram")
                 host.Close()
                 ' Index 1 is the header, and the requirement rows follow in the order they were
                 ' added.
                 Assert.Equal("ID|Name|Type|ASIL|Description|OwnerElementID|OwnerElement|Groups|Inputs|Outputs", rows(1))
                 Assert.Equal("7|Brake on request|FSR|C||E1|Brake ECU|||", rows(2))
                 Assert.Equal("8|Brake pressure control|TSR|B|Within 10 ms|||||", rows(3))
             End Sub)
    End Sub

    <Fact>
    Public Sub ExportListWithoutTargetOrTypeWarnsAndWritesNothing()
        OnUi(Sub()
                 Dim host = OpenNewModel(drawing:=True)
                 host.AddDiagram("SRAD", "Architecture", host.AddPackage("Safety", 0).PackageID)
                 host.AddElement("Requirement", "FSR", "Brake on request", 10, 10)
                 ' With no answers, no target is set; the second call gives a target that needs a
                 ' requirement type but gives no type.
                 Assert.Null(Export(host))
                 Assert.Null(Export(host, "ComboBoxTarget", "Requirements of one type"))
                 host.Close()
                 ' Exactly one warning per refused export, matched by how the message ends.
                 Assert.Equal(2, DialogDriver.Seen.Where(Function(s) s.EndsWith("Select an export target (and the requirement types it needs).")).Count())
             End Sub)
    End Sub

    ''' <summary>The element list orders IDs as people read them: E2 before E10.</summary>
    <Fact>
    Public Sub ElementListOrdersIdsByTheirNumbers()
        OnUi(Sub()
                 Dim host = OpenNewModel(drawing:=True)
                 host.AddDiagram("ELSD", "Elements", host.AddPackage("Safety", 0).PackageID)
                 ' E10 is created first, so the expected E2-before-E10 order differs both from
                 ' creation order and from plain string order, where "E10" sorts before "E2".
                 For Each id As String In {"E10", "E2"}
                     Answer("TextBoxID", id)
                     host.DoubleClickElement(host.AddElement("Class", "", id, 10, 10).ElementID)
                 Next
                 Dim rows = Export(host, "ComboBoxTarget", "Element list")
                 host.Close()
                 ' The first row is skipped, and the first field of each remaining row holds the
                 ' ID.
                 Assert.Equal({"E2", "E10"}, rows.Skip(1).Select(Function(r) r.Split("|"c)(0)))
             End Sub)
    End Sub
End Class
