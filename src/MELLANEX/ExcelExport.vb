' Writes model data from the repository into a new Excel workbook through late-bound COM, using
' the layout chosen by Export's rule name. Export starts Excel and then runs one of these: a flat
' table writer (ExportByRule), a diagram report that puts a requirement table above a constraint
' table, or one of two tree writers that give each nesting level its own band of columns. It then
' shows Excel and drops its COM references. All writers work on the shared worksheet fields and
' the _row cursor, and the tree writers also share _lastLevel and _maxLevel. Each entry point
' resets _row before it writes. InitializeExcel must succeed before any writer runs.
Option Explicit On
Option Infer Off

Imports System
Imports System.Collections.Generic
Imports System.Xml

Namespace MELLANEX
Friend Class ExcelExport
    ''' <summary>
    ''' _xlsApp, _xlsWkbk and _xlsSheet are late-bound COM objects typed Object, so every member
    ''' call on them is resolved at run time; _xlsSheet is the only sheet any writer touches.
    ''' </summary>
    Private _xlsApp As Object 'Excel._Application
    Private _xlsWkbk As Object 'Excel._Workbook
    Private _xlsSheet As Object 'Excel._Worksheet
    ''' <summary>
    ''' Deepest level written by a tree export; it decides how many header bands row 1 gets.
    ''' </summary>
    Private _maxLevel As Integer
    ''' <summary>
    ''' Level of the item most recently written by a tree export. A later item at a shallower level
    ''' forces a new row and closes the vertical spans of the deeper levels; -1 means nothing has
    ''' been written yet.
    ''' </summary>
    Private _lastLevel As Integer
    ''' <summary>
    ''' Current worksheet row. PutText, PutHeader and every writer write at this row, so its value
    ''' between calls carries the layout from one step to the next.
    ''' </summary>
    Private _row As Integer
    ''' <summary>
    ''' Maps a stereotype to a fixed level, as given by AutoLayouter; read only when
    ''' g_option.LayoutByType is set.
    ''' </summary>
    Private _levelInfoByType As Dictionary(Of String, Integer)
    ''' <summary>
    ''' Columns per level band in the element tree: the Element headers plus the Element attribute
    ''' columns.
    ''' </summary>
    Private _columnWidth As Integer

    ''' <summary>
    ''' Line feed that joins several values inside one cell; the Trim calls strip it from both ends
    ''' of the joined text.
    ''' </summary>
    Private Const SEPARATOR As String = vbLf

#Region "Constructor"
    Public Sub New()
    End Sub

#End Region 'Constructor

#Region "Entry point for export to an Excel file"
    ''' <summary>
    ''' Unknown rule names fall through to ExportByRule. ClearExcelVariables and the completion
    ''' message follow every branch that was dispatched, including one that returned after showing
    ''' its own error.
    ''' </summary>
    Public Sub [Export](ByVal ruleName As String, ByVal searchTerm As String)
        If Not InitializeExcel() Then Exit Sub

        Select Case ruleName
            Case "ALL"
                ExportAllRequirements()

            Case "Element"
                ExportAllElements()

            Case "Diagram", "Diagram-ByElement"
                ExportRequirementsInCurrentDiagram(ruleName, searchTerm)

            Case Else
                ' Flat rule exports write their header row at row 1 and their data from row 2.
                _row = 1
                ExportByRule(ruleName, searchTerm)
                FitColumnAndRow()
        End Select

        ClearExcelVariables()
        MyMsgBox.Show(My.Resources.MSG_COMPLETE_EXECUTE)
    End Sub

#End Region 'Entry point for export to an Excel file

#Region "Initialize/close Excel"
    ''' <summary>
    ''' On Error Resume Next lets a failed CreateObject leave _xlsApp as Nothing, so the failure is
    ''' reported rather than thrown. Error trapping is switched back on before the workbook is
    ''' created, so later COM failures raise normally.
    ''' </summary>
    Private Function InitializeExcel() As Boolean
        'Create new worksheet
        On Error Resume Next
        ' ReSharper disable once LateBindingObjectIsNotDisposed
        _xlsApp = CreateObject("Excel.Application")
        If _xlsApp Is Nothing Then
            MyMsgBox.ShowError(My.Resources.ERROR_FAILED_EXCEL)
            Return False
        End If

        On Error GoTo 0
        _xlsWkbk = _xlsApp.Workbooks.Add
        ' The first worksheet becomes _xlsSheet, the target of every writer.
        _xlsSheet = _xlsApp.Worksheets(1)

        Return True
    End Function

    ''' <summary>
    ''' Leaves the workbook open and makes Excel visible so the user sees the result; clearing the
    ''' fields means this instance holds no COM references afterwards.
    ''' </summary>
    Private Sub ClearExcelVariables()
        'finalize Excel
        If _xlsApp Is Nothing Then Exit Sub

        _xlsApp.Visible = True
        _xlsSheet = Nothing
        _xlsWkbk = Nothing
        _xlsApp = Nothing
    End Sub

#End Region ' Initialize/close Excel

#Region "Export all requirements in current diagram"
    ''' <summary>
    ''' Writes two tables on one sheet: first the requirements for searchTerm under ruleName, then,
    ''' two rows lower, the NFSR constraint table. Each ExportByRule call deletes its ASIL2 column
    ''' from the whole sheet, so the second call also removes column 5 of the first table. Both
    ''' requirement layouts hold a dummy column that sits at column 5 after the first deletion. For
    ''' Diagram this lines up ID, Name, Type, ASIL and Description in both tables.
    ''' </summary>
    Private Sub ExportRequirementsInCurrentDiagram(ByVal ruleName As String, ByVal searchTerm As String)
        _row = 1

        If Not g_option.UseInstance Then
            Dim adjuster As New ModelAdjuster
            Dim targetDiagram As New Diagram(searchTerm)
            adjuster.UpdateRequirementParent(targetDiagram)
        End If

        ' PutHeader writes the title at row 1 and moves _row to 2, so ExportByRule puts its column
        ' headers at row 2 and its data from row 3, which is the range MergeSameNameCells assumes.
        PutHeader(My.Resources.TYPE_REQUIREMENT)
        ExportByRule(ruleName, searchTerm)

        ' Grouping by element: columns 1 and 2 hold the belonging element ID and name and are
        ' merged over each element's rows. They sit left of the deleted ASIL2 column, so the
        ' deletion did not move them.
        If ruleName = "Diagram-ByElement" Then
            MergeSameNameCells(1)
            MergeSameNameCells(2)
        End If

        ' After ExportByRule, _row is one past the last data row; adding 2 leaves two blank rows
        ' before the constraint title.
        _row += 2
        PutHeader(My.Resources.TYPE_CONSTRAINT)
        ExportByRule("NFSR", searchTerm)

        FitColumnAndRow()
    End Sub

    ''' <summary>
    ''' Turns runs of equal values in one column of the data rows (row 3 to _row - 1) into merged
    ''' cells. The first pass clears each cell that equals the one above it. It runs bottom-up
    ''' because top-down clearing would empty the cell the next comparison reads. Example with A, A,
    ''' A in rows 3-5: bottom-up clears rows 5 and 4. Top-down would clear row 4, then compare row 5
    ''' with the now empty row 4 and keep row 5.
    ''' </summary>
    Private Sub MergeSameNameCells(column As Integer)
        'When a same group name exists in several contiguous cells, merge the cells.
        Dim prevString As String
        Dim firstRow As Integer = 0

        For row As Integer = _row To 3 Step -1
            Dim c As Object = _xlsSheet.Cells(row - 1, column)
            prevString = c.Value2

            c = _xlsSheet.Cells(row, column)
            If c.Value2 = prevString Then
                c.Value2 = Nothing
            End If
        Next

        ' Each non-blank cell starts a run, and the run before it is merged when it covers more
        ' than one row. Only the cells cleared above read as blank here. PutText stores an empty
        ' value as a single space, which counts as a value. Example: G1 at row 3, blanks at rows
        ' 4-5, G2 at row 6; reaching row 6 merges rows 3-5.
        For row As Integer = 3 To _row
            Dim c As Object = _xlsSheet.Cells(row, column)
            If c.Value2 = "" Then
                Continue For
            End If

            If firstRow <> 0 And firstRow <> row - 1 Then
                MergeCells(firstRow, column, row - 1, column)
            End If
            firstRow = row
        Next
        ' Closes the last run, which ends at the last data row, _row - 1.
        If firstRow <> 0 And firstRow <> _row - 1 Then
            MergeCells(firstRow, column, _row - 1, column)
        End If
    End Sub

#End Region 'Export all requirements in current diagram

#Region "Export each rule"
    ''' <summary>
    ''' Writes one flat table starting at _row: a formatted header row, then one row per query
    ''' result. Each child value of a result goes into the column whose tag, from GetHeadersTag, has
    ''' the same name. Headers and tags are parallel arrays, so an index means the same column in
    ''' both. On return, _row is one past the last written row and any ASIL2 column has been deleted
    ''' from the whole sheet.
    ''' </summary>
    Private Sub ExportByRule(ruleName As String, searchTerm As String)
        Dim requirementType1 As String = ""
        Dim requirementType2 As String = ""
        Dim requirementName1 As String = ""
        Dim requirementName2 As String = ""

        ' For this rule searchTerm holds two requirement types separated by a comma, and nothing
        ' is written without the comma. The first type becomes the search term, the second fills
        ' the second placeholder, and both name the header columns; any text after a second comma
        ' is ignored.
        If ruleName = "MELLANEX-2Requirements" Then
            If Not searchTerm.Contains(",") Then
                Return
            End If

            requirementType1 = searchTerm.Split(","c)(0)
            requirementType2 = searchTerm.Split(","c)(1)
            searchTerm = requirementType1
            If g_option.ShowUserFriendlyName Then
                requirementName1 = g_option.RequirementTypes.GetDisplayName(requirementType1)
                requirementName2 = g_option.RequirementTypes.GetDisplayName(requirementType2)
            Else
                requirementName1 = requirementType1
                requirementName2 = requirementType2
            End If
        End If

        Dim headers() As String = GetHeaders(ruleName, requirementName1, requirementName2)
        If headers.Length = 0 Then
            MyMsgBox.ShowError(My.Resources.ERROR_EXCEL_FAIL_BADVALUE)
            Return
        End If

        'Write headers
        Dim headerLength As Integer = headers.Length
        For i As Integer = 1 To headerLength
            Dim c As Object = _xlsSheet.Cells(_row, i)
            c.Value2 = headers(i - 1)
        Next

        'Write rows
        Dim headerTags() As String = GetHeadersTag(ruleName)

        Dim r As Object = _xlsSheet.Range(_xlsSheet.Cells(_row, 1), _xlsSheet.Cells(_row, headerLength))
        r.Font.Bold = True
        r.Interior.Color = 10551295
        r.Borders.LineStyle = 1
        r.HorizontalAlignment = 3

        ' Doubling single quotes keeps the term inside an SQL string literal, e.g. it's becomes
        ' it''s.
        Dim searchSQL As String = GetSearchSQL(ruleName).Replace(My.Resources.STRING_SEARCHTERM, searchTerm.Replace("'", "''"))
        If ruleName = "MELLANEX-2Requirements" Then
            searchSQL = searchSQL.Replace(My.Resources.STRING_SEARCHTERM2, requirementType2.Replace("'", "''"))
        End If

        Dim sql As New SQLQuery(searchSQL)
        If Not sql.IsEmpty() Then
            ' Data starts on the row below the header row.
            _row += 1
            For Each node As XmlNode In sql
                ' Only Row nodes are results; any other node the query yields is skipped.
                If node.Name <> "Row" Then Continue For
                Dim isNotAllocated As Boolean = False
                Dim targetElement As EA.Element = Nothing
                For Each child As XmlNode In node.ChildNodes
                    ' The not-allocated flag goes into no column. It must come before the
                    ' belonging-element children in the row for their placeholder text to apply.
                    If child.Name = My.Resources.STRING_NOTALLOCATED Then
                        If child.InnerText = "True" Then
                            isNotAllocated = True
                        End If
                        Continue For
                    End If
                    ' targetElement is set only when the CLASSGUID child is reached. The PAIRING
                    ' and CONNECTOR_TYPE columns therefore see it only if the query lists
                    ' CLASSGUID before them; until then it is Nothing.
                    If child.Name = "CLASSGUID" Then
                        targetElement = g_repository.GetElementByGuid(child.InnerText)
                    End If

                    ' Each child is matched by name against every tag. A tag with no matching
                    ' child leaves its column unwritten by this loop.
                    For j As Integer = 1 To headerTags.Length
                        If child.Name <> headerTags(j - 1) Then Continue For
                        Select Case headerTags(j - 1)
                            Case "ASIL"
                                PutText(child.InnerText, j)

                            Case "ASIL2"
                                ' ASIL2 goes into no column of its own. The ASIL already written
                                ' one column to the left is combined with this value by the ASIL
                                ' type and written back there, so the ASIL child must come first.
                                ' Example for MELLANEX-Requirement: column 4 gets the combined
                                ' value, and the empty column 5 is deleted after the loop, moving
                                ' Description to column 5.
                                Dim asilValue As New ASIL(GetText(_row, j - 1), child.InnerText)
                                PutText(asilValue.ToString(), j - 1)

                            Case My.Resources.STRING_TYPE
                                If g_option.ShowUserFriendlyName Then
                                    PutText(g_option.RequirementTypes.GetDisplayName(child.InnerText), j)
                                Else
                                    PutText(child.InnerText, j)
                                End If

                            Case "CLASSGUID"
                                Select Case ruleName
                                    Case "Diagram", "Diagram-ByElement"
                                        ' Fills three columns: j gets the groups, j + 1 and j + 2
                                        ' get the connected requirements. The two dummy tags after
                                        ' CLASSGUID give those columns headers, while this case
                                        ' fills them.
                                        PutBelongingGroupsAndInOutInfo(targetElement, j)

                                    Case "NFSR"
                                        Dim nfsr As New MyNFSR(targetElement)
                                        ' Related group names arrive comma-separated and are put
                                        ' on separate lines within the cell.
                                        PutText(nfsr.RelatedGroupsName.Replace(",", SEPARATOR), j)

                                End Select

                            Case "PAIRING"
                                PutText(GetOppositeGroup(targetElement), j)

                            Case "CONNECTOR_TYPE"
                                Dim nfsr As New MyNFSR(targetElement)
                                PutText(nfsr.GetPairingType(), j)

                            Case My.Resources.STRING_DESCRIPTION
                                ' Description is the one column written with alignment 1 instead
                                ' of PutText's default 3.
                                PutText(child.InnerText, j, 1)

                            Case Else
                                ' A not-allocated row shows the placeholder in both
                                ' belonging-element columns instead of their query values;
                                ' Continue For moves on to the next tag.
                                If isNotAllocated Then
                                    If (headerTags(j - 1) = My.Resources.HEADER_BELONGELEMENT Or
                                        headerTags(j - 1) = My.Resources.HEADER_BELONGELEMENTID) Then
                                        PutText(String.Format("({0})", My.Resources.STRING_NOTALLOCATED), j)
                                        Continue For
                                    End If
                                End If

                                ' Tags containing ID, such as ID, ID1 and ID2, get the configured
                                ' prefix. The prefix is added only to a non-empty value, so a
                                ' missing ID stays blank.
                                If headerTags(j - 1).Contains("ID") Then
                                    If child.InnerText.Length > 0 Then
                                        PutText(g_option.IDPrefix + child.InnerText, j)
                                    Else
                                        PutText("", j)
                                    End If
                                Else
                                    PutText(child.InnerText, j)
                                End If
                        End Select
                    Next
                Next
                ' write attributes of Requirement in MELLANEX-Requirement rule
                If ruleName = "MELLANEX-Requirement" And targetElement IsNot Nothing Then
                    ' The Requirement attribute columns are the last ones added by
                    ' AddMyAttributeHeader, so the first one is headers.Length minus their count
                    ' plus one. Example: six fixed headers plus two attributes gives length 8 and
                    ' a start at column 7. Values follow the same list order as their headers.
                    Dim col As Integer = headers.Length - g_myAttributesList.Count("Requirement") + 1
                    For Each pAttribute As Attribute In g_myAttributesList
                        If pAttribute.AttributeTarget <> "Requirement" Then Continue For
                        Dim value As String = TaggedValues.GetTaggedValue(targetElement, pAttribute.Name,
                                                                          pAttribute.DefaultValue)
                        PutText(value, col)
                        col += 1
                    Next
                End If

                ' Every result row advances _row, so after the loop _row is one past the last data
                ' row.
                _row += 1
            Next
        End If

        'Delete the ASIL2 column in the specific rule
        For i As Integer = 1 To headerLength
            ' Only the first ASIL2 column is removed. Deleting it shifts the columns to its right
            ' one place left on the whole sheet, including in any table already written above.
            If headers(i - 1) <> "ASIL2" Then Continue For
            Dim columnRange = _xlsSheet.Columns(i)
            columnRange.Delete()
            Exit For
        Next
    End Sub

    ''' <summary>
    ''' Only columns 1 to 10 and rows 1 to _row are fitted; columns past the tenth keep their width.
    ''' </summary>
    Private Sub FitColumnAndRow()
        'Fit row and column size to cell
        'Do not use Cells.EntireColumn.AutoFit for a performance issue
        For i As Integer = 1 To 10
            Dim column = _xlsSheet.Columns(i)
            column.AutoFit()
        Next

        For i As Integer = 1 To _row
            Dim row = _xlsSheet.Rows(i)
            row.AutoFit()
        Next
    End Sub

    ''' <summary>
    ''' Returns the visible header texts for a rule, one per column and in the same positions as
    ''' GetHeadersTag; an unknown rule yields a single empty header. Element and
    ''' MELLANEX-Requirement also get the user attribute names appended.
    ''' </summary>
    Private Function GetHeaders(ByVal rule As String, Optional ByVal requirementName1 As String = "", Optional ByVal requirementName2 As String = "") As String()
        Select Case rule
            Case "Element"
                Return AddMyAttributeHeader("Element", {"ID", My.Resources.HEADER_NAME,
                                           "ASIL", My.Resources.HEADER_DESCRIPTION
                                          })
            Case "MELLANEX-Requirement"
                Return AddMyAttributeHeader("Requirement", {"ID", My.Resources.HEADER_NAME,
                                           My.Resources.HEADER_TYPE,
                                           "ASIL", "ASIL2",
                                           My.Resources.HEADER_DESCRIPTION
                                          })
            Case "MELLANEX-2Requirements"
                ' The two requirement names are formatted into the ID and name templates, giving a
                ' pair of columns for each type.
                Return New String() {String.Format(My.Resources.HEADER_OFID, requirementName1),
                                     String.Format(My.Resources.HEADER_OFNAME, requirementName1),
                                     String.Format(My.Resources.HEADER_OFID, requirementName2),
                                     String.Format(My.Resources.HEADER_OFNAME, requirementName2)
                                    }
            Case "Diagram"
                Return New String() {"ID", My.Resources.HEADER_NAME,
                                     My.Resources.HEADER_TYPE,
                                     "ASIL", "ASIL2",
                                     "dummy",
                                     My.Resources.HEADER_DESCRIPTION,
                                     My.Resources.HEADER_BELONGELEMENTID,
                                     My.Resources.HEADER_BELONGELEMENT,
                                     My.Resources.HEADER_BELONGGROUP,
                                     My.Resources.HEADER_INPUT,
                                     My.Resources.HEADER_OUTPUT
                                    }
            Case "Diagram-ByElement"
                Return New String() {My.Resources.HEADER_BELONGELEMENTID,
                                     My.Resources.HEADER_BELONGELEMENT,
                                     "ID", My.Resources.HEADER_NAME,
                                     "dummy",
                                     My.Resources.HEADER_TYPE,
                                     "ASIL", "ASIL2",
                                     My.Resources.HEADER_DESCRIPTION,
                                     My.Resources.HEADER_BELONGGROUP,
                                     My.Resources.HEADER_INPUT,
                                     My.Resources.HEADER_OUTPUT
                                    }
            Case "NFSR"
                Return {"ID",
                        My.Resources.HEADER_NAME,
                        My.Resources.HEADER_TYPE,
                        "ASIL",
                        "ASIL2",
                        My.Resources.HEADER_DESCRIPTION,
                        My.Resources.HEADER_BELONGELEMENTID,
                        My.Resources.HEADER_BELONGELEMENT,
                        My.Resources.HEADER_RELATEDITEM
                    }
            Case "MELLANEX-Requirement-WithoutNote"
                Return New String() {"ID", My.Resources.HEADER_NAME,
                                     My.Resources.HEADER_TYPE,
                                     "ASIL",
                                     My.Resources.HEADER_DESCRIPTION
                                    }
            Case Else
                Return {""}
        End Select
    End Function

    ''' <summary>
    ''' Grows headers with ReDim Preserve by the attribute count for target, keeping the fixed
    ''' headers, and fills the new slots in g_myAttributesList order. With no matching attributes
    ''' the array keeps its size. The writers put attribute values in the same order, so the loops
    ''' must stay in step.
    ''' </summary>
    Private Function AddMyAttributeHeader(target As String, headers As String()) As String()
        Dim index As Integer = headers.Length
        ReDim Preserve headers(headers.Length + g_myAttributesList.Count(target) - 1)

        For Each att As Attribute In g_myAttributesList
            If att.AttributeTarget <> target Then Continue For
            headers(index) = att.Name
            index += 1
        Next
        Return headers
    End Function

    ''' <summary>
    ''' Returns, for each column, the name of the query result child that fills it. Where a tag
    ''' differs from its header, the column is filled from another source: NFSR's type column from
    ''' CONNECTOR_TYPE, and the group or related-item column from CLASSGUID.
    ''' </summary>
    Private Function GetHeadersTag(ByVal rule As String) As String()
        Select Case rule
            Case "Element"
                Return {"ID", My.Resources.HEADER_NAME,
                        "ASIL",
                        My.Resources.HEADER_DESCRIPTION
                    }
            Case "MELLANEX-Requirement"
                Return {"ID", My.Resources.HEADER_NAME,
                        My.Resources.HEADER_TYPE,
                        "ASIL", "ASIL2",
                        My.Resources.HEADER_DESCRIPTION
                    }
            Case "MELLANEX-2Requirements"
                ' Names the children the two-requirement query must return: ID1, ID2, and the name
                ' header with 1 or 2 appended.
                Return New String() {"ID1", My.Resources.HEADER_NAME & "1",
                                     "ID2", My.Resources.HEADER_NAME & "2"
                                    }
            Case "Diagram"
                Return {"ID", My.Resources.HEADER_NAME,
                        My.Resources.HEADER_TYPE,
                        "ASIL", "ASIL2",
                        "dummy",
                        My.Resources.HEADER_DESCRIPTION,
                        My.Resources.HEADER_BELONGELEMENTID,
                        My.Resources.HEADER_BELONGELEMENT,
                        "CLASSGUID",
                        "dummy", "dummy"
                    }
            Case "Diagram-ByElement"
                Return {My.Resources.HEADER_BELONGELEMENTID,
                        My.Resources.HEADER_BELONGELEMENT,
                        "ID", My.Resources.HEADER_NAME,
                        "dummy",
                        My.Resources.HEADER_TYPE,
                        "ASIL", "ASIL2",
                        My.Resources.HEADER_DESCRIPTION,
                        "CLASSGUID",
                        "dummy", "dummy"
                    }
            Case "NFSR"
                Return {"ID", My.Resources.HEADER_NAME,
                        "CONNECTOR_TYPE",
                        "ASIL", "ASIL2",
                        My.Resources.HEADER_DESCRIPTION,
                        My.Resources.HEADER_BELONGELEMENTID,
                        My.Resources.HEADER_BELONGELEMENT,
                        "CLASSGUID"
                    }
            Case "MELLANEX-Requirement-WithoutNote"
                Return {"ID", My.Resources.HEADER_NAME,
                        My.Resources.HEADER_TYPE,
                        "ASIL",
                        My.Resources.HEADER_DESCRIPTION
                    }
            Case Else
                Return {""}
        End Select
    End Function
#End Region ' Export each rule

#Region "Export all requirements in project"
    ''' <summary>
    ''' Writes the requirement tree of the open requirement diagram with one five-column band per
    ''' level: ID, name, type, ASIL and description. A first child continues on its parent's row,
    ''' and siblings go on the rows below. Row 1 is kept for headers, so data starts at row 2.
    ''' </summary>
    Private Sub ExportAllRequirements()
        Dim dgm As Diagram = Diagram.CurrentDiagram
        If Not dgm.IsValid OrElse dgm.Type <> "RTD" Then
            MyMsgBox.ShowError(My.Resources.ERROR_NOTOPEN_REQDIAGRAM)
            Exit Sub
        End If

        _maxLevel = 0
        _row = 2
        _lastLevel = -1

        '(2)Get the level information
        Dim layouter As New AutoLayouter
        ' Stereotype-to-level map that ExportRequirementInfo uses when laying out by type.
        _levelInfoByType = layouter.DetermineLevelInfo(dgm)

        '(3)Add requirements
        Dim addedIDs As New IDList
        Dim nullElement As EA.Element = Nothing
        AddRequirementsRecursive(dgm, 0, nullElement, addedIDs)

        ' Moves _row past the last written row so CombineColumns, which works on _row - 1, closes
        ' the spans left open under the last item.
        _row += 1

        CombineColumns(0, 5)

        'write header
        For i As Integer = 0 To _maxLevel
            For j As Integer = 1 To 5
                Dim c As Object = _xlsSheet.Cells(1, i * 5 + j)
                c.Value2 = GetHeaders("MELLANEX-Requirement-WithoutNote", "", "")(j - 1)

                c.Font.Bold = True
                c.Interior.Color = 10551295
                c.Borders.LineStyle = 1
                c.HorizontalAlignment = 3

                c = _xlsSheet.Columns(i * 5 + j)
                c.AutoFit()
            Next
        Next

        For i As Integer = 1 To _row - 1
            Dim c = _xlsSheet.Rows(i)
            c.AutoFit()
        Next
    End Sub

    ''' <summary>
    ''' Depth-first walk over Nesting connectors among the diagram's objects. Level 0 takes
    ''' requirements and SRInstance objects that nest into nothing. Deeper calls take every diagram
    ''' object nesting into parent, so and/or Note objects show up there. Only objects with an ID
    ''' property row are returned, sorted through SortAndReturnXmlElement on the ID value and then
    ''' the name. addedIDs stops an element reached by several nesting paths from being written or
    ''' walked twice.
    ''' </summary>
    Private Sub AddRequirementsRecursive(ByRef dgm As Diagram, ByVal level As Integer, ByRef parent As EA.Element, ByRef addedIDs As IDList)
        'get requirements not belonging to any and/or
        Dim sql As String
        If level = 0 Then
            sql = String.Format("SELECT o.Object_ID, o.Name, p.Value, o.Object_Type " &
                                "FROM t_object o, t_diagramobjects do, t_objectproperties p " &
                                "WHERE o.Object_ID = do.Object_ID AND " &
                                "(o.Object_Type = 'Requirement' OR o.Stereotype = 'SRInstance') AND " &
                                "do.Diagram_ID = {0} AND p.Object_ID = o.Object_ID AND " &
                                "p.Property = 'ID' AND " &
                                "NOT EXISTS (SELECT Connector_ID FROM t_connector c WHERE " &
                                    "c.Start_Object_ID = o.Object_ID AND c.Connector_Type = 'Nesting')", dgm.ID)
        Else
            sql = String.Format("SELECT o.Object_ID, o.Name, p.Value, o.Object_Type " &
                                "FROM t_object o, t_diagramobjects do, t_connector c, t_objectproperties p " &
                                "WHERE o.Object_ID = do.Object_ID AND do.Diagram_ID = {0} AND p.Object_ID = o.Object_ID AND p.Property = 'ID'", dgm.ID)
            sql += String.Format(" AND c.Start_Object_ID = o.Object_ID AND c.End_Object_ID = {0} AND c.Connector_Type = 'Nesting'", parent.ElementID)
        End If

        Dim q As New SQLQuery(sql)
        If q.IsEmpty() Then
            Exit Sub
        End If

        Dim items() As System.Xml.XmlElement = q.SortAndReturnXmlElement("Value", "Name")

        For Each node As System.Xml.XmlNode In items
            Dim elem As EA.Element = MyGetElementByID(CInt(node.Item("Object_ID").InnerText))
            If addedIDs.Contains(elem.ElementID) Then
                Continue For
            End If

            addedIDs.Add(elem.ElementID)
            ' A Note is an and/or node: it takes a cell at this level and its children go one
            ' level deeper. A requirement may be placed deeper by ExportRequirementInfo, so its
            ' children start below the level it was actually written at.
            If node.Item("Object_Type").InnerText = "Note" Then
                ExportAndOrInfo(elem, level)
                AddRequirementsRecursive(dgm, level + 1, elem, addedIDs)
            Else
                Dim res As Integer = ExportRequirementInfo(elem, level)
                ' Only requirement levels count toward _maxLevel; and/or nodes do not.
                If _maxLevel < res Then
                    _maxLevel = res
                End If

                AddRequirementsRecursive(dgm, res + 1, elem, addedIDs)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes one requirement's five cells and returns the level actually used, which is deeper
    ''' when layout by type applies. For SRInstance elements the ID, name and type come from the
    ''' classifier, while ASIL and description come from the instance itself.
    ''' </summary>
    Private Function ExportRequirementInfo(ByRef elem As EA.Element, ByVal level As Integer) As Integer
        'Decide row number
        If GetText(_row, level * 5 + 1).Length <> 0 Or _lastLevel > level Then
            _row += 1
        End If

        'Concatenate row if required element type exists in multi-level
        If g_option.LayoutByType AndAlso _
           _levelInfoByType.ContainsKey(elem.Stereotype) AndAlso _
           _levelInfoByType(elem.Stereotype) > level Then

            Dim fromLevel As Integer = level
            level = _levelInfoByType(elem.Stereotype)
            CombineRows(fromLevel, level - 1)
        End If

        ' Going back to a shallower level merges the empty cells of the previous rows in the
        ' levels from this one down to the previous item's level, each up to the value above it.
        If _lastLevel > level Then
            CombineColumns(level, 5)
        End If

        'Export ID, Name
        Dim levelIndex As Integer = level * 5 + 1
        Dim definition As EA.Element = elem
        If elem.Stereotype.Contains("SRInstance") Then
            definition = MyGetElementByID(elem.ClassifierID)
        End If

        Dim id As String = TaggedValues.GetTaggedValue(definition, "ID")
        ' An empty ID still goes through PutText, which stores a space, so the cell counts as
        ' taken when the next sibling checks it.
        If id.Length > 0 Then
            PutText(g_option.IDPrefix & id, levelIndex)
        Else
            PutText("", levelIndex)
        End If
        levelIndex += 1
        PutText(definition.Name, levelIndex)
        levelIndex += 1
        Dim requirementType As String = definition.Stereotype
        If g_option.ShowUserFriendlyName Then
            requirementType = g_option.RequirementTypes.GetDisplayName(requirementType)
        End If

        'Export Type
        PutText(requirementType, levelIndex)
        levelIndex += 1

        'Export ASIL
        Dim asilValue As New ASIL(elem)
        PutText(asilValue.ToString(), levelIndex)
        levelIndex += 1

        'Export Description
        PutText(elem.Notes, levelIndex)

        _lastLevel = level
        Return level
    End Function

    ''' <summary>
    ''' An and/or node is a single row cell, merged across its level's five columns, that holds the
    ''' stereotype without the "MELLANEX_" prefix.
    ''' </summary>
    Private Sub ExportAndOrInfo(ByRef elem As EA.Element, ByVal level As Integer)
        'Decide row number
        If GetText(_row, level * 5 + 1).Length <> 0 Or _lastLevel > level Then
            _row += 1
        End If

        If _lastLevel > level Then
            CombineColumns(level, 5)
        End If

        ' Writes the stereotype without its prefix into one cell merged across this level's five
        ' columns; e.g. MELLANEX_AND gives AND, which CombineCellsRow later recognizes in order to
        ' extend the block downward.
        CombineRows(level, level, elem.Stereotype.Replace("MELLANEX_", ""))
        _lastLevel = level
    End Sub

    ''' <summary>
    ''' Fills the current row from fromLevel to toLevel with one merged cell holding cellText, and a
    ''' reversed range does nothing. Before merging, CombineColumns runs for each level in the range
    ''' to close the spans in the previous row.
    ''' </summary>
    Private Sub CombineRows(fromLevel As Integer, toLevel As Integer, Optional cellText As String = "-")
        'Combine horizontal cells in the row
        If fromLevel > toLevel Then
            Exit Sub
        End If

        For i As Integer = fromLevel To toLevel
            CombineColumns(i, 5)
        Next

        ' Only the first cell gets the text; the merge then reaches the last column of toLevel,
        ' toLevel * 5 + 5.
        Dim c As Object = _xlsSheet.Range(_xlsSheet.Cells(_row, fromLevel * 5 + 1), _xlsSheet.Cells(_row, fromLevel * 5 + 1))
        c.Value2 = cellText
        MergeCells(_row, fromLevel * 5 + 1, _row, toLevel * 5 + 5)
    End Sub

    ''' <summary>
    ''' Merges the rectangle between the two corners, and callers use it for row spans, column spans
    ''' and blocks; borders and alignment 3 apply to the whole range.
    ''' </summary>
    Private Sub MergeCells(fromRow As Integer, fromColumn As Integer, toRow As Integer, toColumn As Integer)
        'Merge horizontal cells
        Dim c As Object = _xlsSheet.Range(_xlsSheet.Cells(fromRow, fromColumn), _xlsSheet.Cells(toRow, toColumn))
        c.MergeCells = True
        c.Borders.LineStyle = 1
        c.HorizontalAlignment = 3
    End Sub
#End Region 'Export all requirements in project

#Region "Export all elements in current model"
    ''' <summary>
    ''' Writes the element tree by following ParentID down from the top-level elements. Each level
    ''' gets a band of _columnWidth columns: ID, name, ASIL, description and the Element attributes.
    ''' It uses the same row and span rules as the requirement tree, without and/or nodes.
    ''' </summary>
    Private Sub ExportAllElements()
        _maxLevel = 0
        _row = 2

        ' Band width comes from the header array, so the header row and the cell writers agree.
        ' Example: 4 fixed headers plus 2 Element attributes gives 6, and level 1 starts at column
        ' 7.
        _columnWidth = GetHeaders("Element").Length

        'Get all elements of instance, and export them
        Dim nullElement As EA.Element = Nothing
        AddElementsRecursive(0, nullElement)

        ' As in the requirement tree, _row moves past the last row so CombineColumns closes the
        ' spans left under the last element.
        _row += 1
        CombineColumns(0, _columnWidth)

        'write header
        For i As Integer = 0 To _maxLevel
            For j As Integer = 1 To _columnWidth
                Dim c As Object = _xlsSheet.Cells(1, i * _columnWidth + j)
                c.Value2 = GetHeaders("Element")(j - 1)

                c.Font.Bold = True
                c.Interior.Color = 10551295
                c.Borders.LineStyle = 1
                c.HorizontalAlignment = 3

                c = _xlsSheet.Columns(i * _columnWidth + j)
                c.AutoFit()
            Next
        Next

        For i As Integer = 1 To _row - 1
            Dim c = _xlsSheet.Rows(i)
            c.AutoFit()
        Next
    End Sub

    ''' <summary>
    ''' Depth-first walk over ParentID, where a parent of Nothing queries ParentID 0. Only Class or
    ''' Object elements whose stereotype ends in Element and that have an ID property are taken,
    ''' sorted by ID value and then name.
    ''' </summary>
    Private Sub AddElementsRecursive(ByVal level As Integer, ByRef parent As EA.Element)
        'get elements.
        Dim parentID As Integer = 0
        If parent IsNot Nothing Then
            parentID = parent.ElementID
        End If
        Dim sql As String = String.Format("SELECT o.Object_ID, o.Name, p.Value " &
                                          "FROM t_object o, t_objectproperties p " &
                                          "WHERE (o.Object_Type = 'Class' OR o.Object_Type = 'Object') AND " &
                                          "o.Stereotype LIKE '%Element' AND " &
                                          "o.ParentID = {0} AND p.Object_ID = o.Object_ID AND p.Property = 'ID'", parentID)

        Dim q As New SQLQuery(sql)
        If q.IsEmpty() Then
            Exit Sub
        End If

        Dim items() As System.Xml.XmlElement = q.SortAndReturnXmlElement("Value", "Name")

        For Each node As System.Xml.XmlNode In items
            Dim elem As EA.Element = MyGetElementByID(CInt(node.Item("Object_ID").InnerText))

            ' Tracks the deepest level reached, so that each level gets a header band.
            If _maxLevel < level Then
                _maxLevel = level
            End If

            ExportElementInfo(elem, level)
            AddElementsRecursive(level + 1, elem)
        Next
    End Sub

    Private Sub ExportElementInfo(ByRef element As EA.Element, ByVal level As Integer)
        Dim levelIndex As Integer = level * _columnWidth + 1
        'Decide row number
        If GetText(_row, levelIndex).Length <> 0 Or _lastLevel > level Then
            _row += 1
        End If

        If _lastLevel > level Then
            CombineColumns(level, _columnWidth)
        End If

        Dim id As String = TaggedValues.GetTaggedValue(element, "ID")
        If id.Length > 0 Then
            PutText(String.Format("{0}{1}", g_option.IDPrefix, id), levelIndex)
        Else
            PutText("", levelIndex)
        End If
        levelIndex += 1
        PutText(element.Name, levelIndex)
        levelIndex += 1

        'Export ASIL
        Dim asilValue As New ASIL(element)
        PutText(asilValue.ToString(), levelIndex)
        levelIndex += 1

        ' Notes are converted to plain text through the repository's GetFormatFromField with the
        ' TXT format before writing.
        PutText(g_repository.GetFormatFromField("TXT", element.Notes), levelIndex)
        levelIndex += 1
        ' Attribute values follow the same list order as the attribute headers from
        ' AddMyAttributeHeader.
        For Each pAttribute As Attribute In g_myAttributesList
            If pAttribute.AttributeTarget <> "Element" Then Continue For
            Dim value As String = TaggedValues.GetTaggedValue(element, pAttribute.Name, pAttribute.DefaultValue)
            PutText(value, levelIndex)
            levelIndex += 1
        Next

        _lastLevel = level
    End Sub

    ''' <summary>
    ''' For each level from currentLevel to _lastLevel - 1, merges the empty cells of the previous
    ''' row (_row - 1) in that level's columns up to the nearest value above. A level stops at the
    ''' first column CombineCellsRow declines to merge, or after an and/or block has been merged
    ''' across the whole band.
    ''' </summary>
    Private Sub CombineColumns(ByVal currentLevel As Integer, ByVal width As Integer)
        'Combine all similar values of the cell which is higher than current level
        For i As Integer = currentLevel To _lastLevel - 1
            For k As Integer = 1 To width
                If Not CombineCellsRow(_row - 1, i * width + k, width) Then
                    Exit For
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Walks up the column from startRow toward row 2 to find where the span starts. An AND or OR
    ''' cell merges the block from there to startRow across the full band and returns False. A
    ''' merged cell, even one with text, starts the span just below it, and a cell holding a value
    ''' starts it at that cell. Returns False without merging when startRow holds another value or
    ''' is merged, or when nothing is found above row 2. Example: a value at row 2 and blanks at
    ''' rows 3-4 with startRow 4 merges rows 2-4 and returns True.
    ''' </summary>
    Private Function CombineCellsRow(startRow As Integer, column As Integer, width As Integer) As Boolean
        Dim lastRow As Integer
        For lastRow = startRow To 2 Step -1
            Dim c As Object = _xlsSheet.Cells(lastRow, column)

            If c.value2 IsNot Nothing AndAlso (c.value2 = "AND" Or c.value2 = "OR") Then
                MergeCells(lastRow, column, startRow, column + width - 1)
                Return False
            End If

            If c.MergeCells Then
                lastRow += 1
                Exit For
            End If

            If Not c.Value2 Is Nothing AndAlso c.value2.Length > 0 Then
                Exit For
            End If
        Next

        If lastRow >= startRow Or lastRow < 2 Then
            Return False
        End If

        MergeCells(lastRow, column, startRow, column)
        Return True
    End Function

    ''' <summary>
    ''' An empty cell reads as an empty string so callers can test Length; a cell PutText wrote from
    ''' empty text reads as a single space.
    ''' </summary>
    Private Function GetText(row As Integer, column As Integer) As String
        'Get text of the cell
        Dim c As Object = _xlsSheet.Cells(row, column)
        If c.value2 Is Nothing Then
            Return ""
        End If
        Return c.Value2
    End Function

#End Region ' Export all elements in current model

#Region "Cell Formatter"
    ''' <summary>
    ''' Writes at the current _row. The text number format is set before the value, so strings such
    ''' as IDs stay text instead of being converted to numbers or dates.
    ''' </summary>
    Private Sub PutText(text As String, column As Integer, Optional alignment As Integer = 3)
        Dim c As Object = _xlsSheet.Cells(_row, column)
        c.NumberFormatLocal = "@"

        ' The single space makes the cell count as occupied in the checks done by GetText,
        ' CombineCellsRow and MergeSameNameCells.
        If text.Length = 0 Then
            text = " "
        End If
        c.Value2 = text
        c.Borders.LineStyle = 1
        c.HorizontalAlignment = alignment
    End Sub

    ''' <summary>
    ''' A title uses only column 1 and moves _row down one, so the next table starts directly below
    ''' it.
    ''' </summary>
    Private Sub PutHeader(title As String)
        Dim c1 As Object = _xlsSheet.Cells(_row, 1)
        c1.Value2 = title
        c1.Font.Bold = True
        _row += 1
    End Sub
#End Region ' Cell Formatter

#Region "Get Connected Information"
    ''' <summary>
    ''' Fills three adjacent cells from elem's connectors. Column gets the elements joined by
    ''' Participation connectors. Column + 1 gets the requirements reached over Interaction
    ''' connectors where elem is the supplier, and column + 2 those where elem is the client.
    ''' Interaction connector names go into the same sets, the sets drop duplicates reached by
    ''' several paths, and empty names are skipped when joined.
    ''' </summary>
    Private Sub PutBelongingGroupsAndInOutInfo(elem As EA.Element, column As Integer)
        Dim groupStr As String = ""

        Dim forwardReqs As New HashSet(Of String)
        Dim previousReqs As New HashSet(Of String)
        For Each connector As EA.Connector In elem.Connectors
            Select Case connector.Stereotype
                Case "Participation"
                    Dim targetElement As EA.Element
                    If connector.SupplierID = elem.ElementID Then
                        targetElement = MyGetElementByID(connector.ClientID)
                    Else
                        targetElement = MyGetElementByID(connector.SupplierID)
                    End If
                    groupStr &= GetNameAndIdIfExists(targetElement) & SEPARATOR
                Case "Interaction"
                    If connector.SupplierID = elem.ElementID Then
                        GetNextRequirementNames(connector.ClientID, "forward", forwardReqs)
                        forwardReqs.Add(connector.Name)
                    Else
                        previousReqs.Add(connector.Name)
                        GetNextRequirementNames(connector.SupplierID, "previous", previousReqs)
                    End If
            End Select
        Next

        ' With no Participation connectors, the groups tagged value is used instead; for an
        ' instance it is read from its classifier.
        If groupStr = "" Then
            If elem.ClassifierID = 0 Then
                groupStr = TaggedValues.GetTaggedValue(elem, "groups")
            Else
                Dim classifierElement As EA.Element = MyGetElementByID(elem.ClassifierID)
                groupStr = TaggedValues.GetTaggedValue(classifierElement, "groups")
            End If
        End If
        ' Each group was added with a trailing line feed, and Trim removes the line feeds from the
        ' ends only.
        PutText(groupStr.Trim(SEPARATOR.ToCharArray()), column)
        PutText(HashSetToString(forwardReqs), column + 1)
        PutText(HashSetToString(previousReqs), column + 2)
    End Sub

    ''' <summary>
    ''' Joins the non-empty values with line feeds in the set's enumeration order, which is not
    ''' sorted.
    ''' </summary>
    Private Function HashSetToString(hash As HashSet(Of String)) As String
        Dim result As String = ""
        For Each val As String In hash
            If val = "" Then Continue For
            result &= val & SEPARATOR
        Next
        Return result.Trim(SEPARATOR.ToCharArray())
    End Function

    ''' <summary>
    ''' Follows Interaction connectors in one direction only, through non-requirement elements, and
    ''' stops each path at the first requirement it reaches. Each element is visited once, so a
    ''' loop of connectors ends.
    ''' </summary>
    Private Sub GetNextRequirementNames(elementID As Integer, direction As String, ByRef hash As HashSet(Of String), Optional visited As HashSet(Of Integer) = Nothing)
        ' The outermost call creates the visited set and passes it down, so all branches of one
        ' walk share it; Add returning False marks an element already seen.
        If visited Is Nothing Then visited = New HashSet(Of Integer)
        If Not visited.Add(elementID) Then Exit Sub
        Dim elem As EA.Element = MyGetElementByID(elementID)
        If IsMELLANEXRequirement(elem) Then
            hash.Add(GetNameAndIdIfExists(elem))
        Else
            For Each c As EA.Connector In elem.Connectors
                If c.Stereotype <> "Interaction" Then Continue For
                If c.ClientID = elem.ElementID And direction = "previous" Then
                    GetNextRequirementNames(c.SupplierID, direction, hash, visited)
                ElseIf c.SupplierID = elem.ElementID And direction = "forward" Then
                    GetNextRequirementNames(c.ClientID, direction, hash, visited)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Collects the element at the other end of every GroupPair connector, whichever end elem is
    ''' on, as name-and-ID text on separate lines.
    ''' </summary>
    Private Function GetOppositeGroup(elem As EA.Element) As String
        'Get opposite group connected by GroupPair relationship
        Dim groupStr As String = ""
        For Each c As EA.Connector In elem.Connectors
            If c.Stereotype <> "GroupPair" Then
                Continue For
            End If
            Dim targetElement As EA.Element
            If c.SupplierID = elem.ElementID Then
                targetElement = MyGetElementByID(c.ClientID)
            Else
                targetElement = MyGetElementByID(c.SupplierID)
            End If
            groupStr &= GetNameAndIdIfExists(targetElement) & SEPARATOR
        Next
        Return groupStr.Trim(SEPARATOR.ToCharArray())
    End Function

    ''' <summary>
    ''' Climbs through ParentID past FFIEndpoint elements and returns the name and ID of the first
    ''' other element. A zero ID at any step yields the unknown-text resource.
    ''' </summary>
    Private Function GetTargetName(ByVal baseElementID As Integer) As String
        If baseElementID = 0 Then
            Return My.Resources.STRING_UNKNOWN
        End If
        Dim baseElement As EA.Element = MyGetElementByID(baseElementID)
        If baseElement.MetaType = "FFIEndpoint" Then
            Return GetTargetName(baseElement.ParentID)
        End If

        Return GetNameAndIdIfExists(baseElement)
    End Function

    ''' <summary>
    ''' Returns the name alone when there is no ID tagged value, otherwise the name followed by the
    ''' prefixed ID in parentheses. Example: name Brake, prefix R- and ID 7 give Brake (R-7). With
    ''' instances enabled, an unnamed instance is described by its classifier instead.
    ''' </summary>
    Private Function GetNameAndIdIfExists(elem As EA.Element) As String
        If g_option.UseInstance And elem.Name = "" And elem.ClassifierID <> 0 Then
            Dim classifierElement As EA.Element = MyGetElementByID(elem.ClassifierID)
            Return GetNameAndIdIfExists(classifierElement)
        End If

        Dim id As String = TaggedValues.GetTaggedValue(elem, "ID")
        If id = "" Then
            Return elem.Name
        Else
            Return String.Format("{0} ({1}{2})", elem.Name, g_option.IDPrefix, id)
        End If
    End Function

#End Region ' Get Connected Information

End Class
End Namespace
