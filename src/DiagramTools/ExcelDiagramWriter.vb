' Builds requirement reports in a new Excel workbook through late-bound COM calls, choosing the
' table layout from a report-type string. Export opens Excel, dispatches to one writer, and in a
' Finally block makes Excel visible and drops its references. Flat tables write a title row and
' then one sheet row per "Row" node of a query result, placing each XML field in the column whose
' key has the same name. Tree tables give each nesting level its own block of columns and merge a
' parent's cells downward over the rows of its descendants. All writers share the sheetrow cursor
' and the level bookkeeping fields, so each entry point sets them before any cell is written.
Imports System.Xml

Namespace DiagramTools
Friend Class ExcelDiagramWriter
    ''' <summary>
    ''' Application, workbook and worksheet objects. They are typed Object, so every Excel member is
    ''' resolved at run time.
    ''' </summary>
    Private exApp As Object
    Private exBoo As Object
    Private exSht As Object
    ''' <summary>
    ''' Deepest 0-based level written in a tree table. Header blocks are written for levels 0
    ''' through this value inclusive.
    ''' </summary>
    Private levelCount As Integer
    ''' <summary>
    ''' Level of the most recently written tree row, or -1 before any row of the diagram overview.
    ''' It decides when a new sheet row is needed and which open spans must be merged.
    ''' </summary>
    Private sheetrow_last_content As Integer
    ''' <summary>
    ''' 1-based row that Write_Cell_Value2 and Write_Row write into. Writers advance it as they go.
    ''' </summary>
    Private sheetrow As Integer
    ''' <summary>
    ''' Maps a stereotype to the level its elements are forced down to in the diagram overview. It
    ''' is consulted only when the project lays out by type.
    ''' </summary>
    Private stereotypeLevels As Dictionary(Of String, Integer)
    ''' <summary>
    ''' Columns per level in the element tree: the four fixed element titles plus one per attribute
    ''' that targets "Element".
    ''' </summary>
    Private elementColumnCount As Integer

    ''' <summary>
    ''' Joins several values inside one cell so that each value sits on its own line.
    ''' </summary>
    Private Const LINEBREAK As String = Chr(10)  'see http://www.asciitable.com/

    ''' <summary>
    ''' reportType picks the writer. itemGuid is the search term for flat and diagram tables; for
    ''' "MELLANEX-2Requirements" it carries two comma-separated values.
    ''' </summary>
    Public Sub Export(ByVal reportType As String, ByVal itemGuid As String)

        ' If Excel cannot be created, the warning has already been shown, and the completion
        ' message is skipped.
        If Open_Excel_Sheet() = False Then Exit Sub
        ' Excel, started hidden, is shown and released also when writing fails.
        Try
            Select Case reportType
                Case "ALL"
                    Diagram_Overview_With_Multi_Column_Table_for_Each_Requirement_Type()
                Case "Element"
                    Multi_Requirement_Table_for_Each_Element()
                Case "Diagram", "Diagram-ByElement"
                    Multi_Requirement_Table_for_Diagram(reportType, itemGuid)
                Case Else
                    ' Any other report type is written as a single flat table whose title row is
                    ' row 1.
                    sheetrow = 1
                    Write_Requirement_Table(reportType, itemGuid)
                    Multi_Requirement_Table_Modify_Formatting()
            End Select
        Finally
            Save_and_Close_Excel_Sheet()
        End Try
        ' Reached only when no exception left the writers, because the Finally block does not
        ' swallow one.
        Dialogs.ShowInfo(My.Resources.MsgCompleteExecute) 'operation finished message

    End Sub

    ''' <summary>
    ''' Returns False when Excel cannot be created. Otherwise it leaves exApp, exBoo and exSht set
    ''' to a new workbook and its first sheet.
    ''' </summary>
    Private Function Open_Excel_Sheet() As Boolean
        ' Makes a failed CreateObject leave exApp as Nothing instead of throwing, so the check
        ' below can report it.
        On Error Resume Next
        exApp = CreateObject("Excel.Application")
        If exApp Is Nothing Then
            Dialogs.ShowWarning(My.Resources.ErrorFailedExcel) 'Excel could not be found. Application is not available on this computer.
            Return False
        End If
        ' From here on, errors from Workbooks.Add or Worksheets propagate to Export again.
        On Error GoTo 0
        exBoo = exApp.Workbooks.Add
        exSht = exApp.Worksheets(1)
        Return True

    End Function

    ''' <summary>
    ''' Shows the finished workbook to the user and releases the references. No file is written, so
    ''' the workbook stays open in Excel and unsaved.
    ''' </summary>
    Private Sub Save_and_Close_Excel_Sheet()

        If exApp Is Nothing Then Exit Sub
        exApp.Visible = True
        exSht = Nothing
        exBoo = Nothing
        exApp = Nothing
    End Sub

    ''' <summary>
    ''' Writes a heading and the requirement table for the diagram, leaves two blank rows, then
    ''' writes a heading and an "NFSR" table for the same diagram. The ASIL2 column deletion in the
    ''' second table also deletes sheet column 5 of the first table. In both diagram layouts that
    ''' column holds "dummy" once ASIL2 has been removed.
    ''' </summary>
    Private Sub Multi_Requirement_Table_for_Diagram(ByVal connectorType As String, ByVal itemGUID As String)

        'Write requirement tables for one diagram
        sheetrow = 1
        ' For models that are not instance models, the diagram is laid out before it is queried.
        If Not AppState.Project.IsInstanceModel Then
            Dim layout As New DiagramLayout()
            Dim diagram As New MellanexDiagram(itemGUID)
            layout.LayoutDiagram(diagram)
        End If
        Write_Row(My.Resources.TypeRequirement)
        Write_Requirement_Table(connectorType, itemGUID)
        If connectorType = "Diagram-ByElement" Then
            ' Merges only the first table. It starts at row 1 (heading), row 2 (titles), row 3
            ' (data), and sheetrow is still the row just after that table's last data row.
            Merge_Repeated_Cells_in_Column(1)
            Merge_Repeated_Cells_in_Column(2)
        End If
        ' Leaves one blank row between the tables. If the first table had no data, sheetrow is
        ' still on its title row, so the gap is one row less.
        sheetrow += 2
        Write_Row(My.Resources.TypeConstraint)
        Write_Requirement_Table("NFSR", itemGUID)

        'Modify formatting of diagram-overview-table
        Multi_Requirement_Table_Modify_Formatting()

    End Sub

    ''' <summary>
    ''' Turns runs of equal values in a column into one merged cell. For example, "A" in rows 3 to 5
    ''' and "B" in row 6 give one merged cell "A" over rows 3 to 5, and "B" stays in row 6.
    ''' </summary>
    Private Sub Merge_Repeated_Cells_in_Column(ByVal column As Integer)
        'merge cells with the same content in one column

        Dim firstRow As Integer
        Dim previousValue As String
        Dim exRng As Object
        Dim i As Integer

        'clear a cell if it repeats the value of the cell above
        For i = sheetrow To 3 Step -1
            exRng = exSht.Cells(i - 1, column)
            previousValue = exRng.Value2
            exRng = exSht.Cells(i, column)
            If exRng.Value2 = previousValue Then exRng.Value2 = Nothing
        Next

        'merge each filled cell with the empty cells below it
        For j As Integer = 3 To sheetrow
            exRng = exSht.Cells(j, column)
            ' Cleared cells are empty here. Cells written with an empty value hold a single space,
            ' so they count as filled and start a new group.
            If exRng.Value2 = "" Then Continue For
            ' A filled cell closes the previous group. The group is merged only if it spans more
            ' than one row, that is, if empty cells lie between.
            If firstRow <> 0 And Not firstRow = (j - 1) Then
                Write_Cell_Range(firstRow, column, j - 1, column)
            End If
            firstRow = j
        Next

        'for last cell merge cells
        If firstRow <> 0 And Not firstRow = (sheetrow - 1) Then
            Write_Cell_Range(firstRow, column, sheetrow - 1, column)
        End If

    End Sub

    ''' <summary>
    ''' Writes a flat table at sheetrow. titles and keys are aligned by index, so a field lands
    ''' under the title at the same index as its matching key. Afterwards sheetrow is one row past
    ''' the last data row, or still on the title row when the query returns nothing.
    ''' </summary>
    Private Sub Write_Requirement_Table(ByVal reportType As String, ByVal itemGUID As String)

        Dim cell As Object
        Dim firstItem As String = ""
        Dim secondItem As String = ""
        Dim firstCaption As String = ""
        Dim secondCaption As String = ""
        Dim titles() As String
        Dim columnCount As Integer
        Dim keys() As String
        Dim sql As String
        Dim result As QueryResult

        If reportType = "MELLANEX-2Requirements" Then
            ' Without a comma nothing is written. Only the first two comma-separated parts are
            ' used, and the first becomes the main search term.
            If Not itemGUID.Contains(",") Then Exit Sub
            firstItem = itemGUID.Split(","c)(0)
            secondItem = itemGUID.Split(","c)(1)
            itemGUID = firstItem
            If AppState.Project.ShowDisplayName Then
                firstCaption = AppState.Project.SrTypes.ToDisplayValue(firstItem)
                secondCaption = AppState.Project.SrTypes.ToDisplayValue(secondItem)
            Else
                firstCaption = firstItem
                secondCaption = secondItem
            End If
        End If

        titles = Table_Title_Array(reportType, firstCaption, secondCaption)
        If titles.Length = 0 Then
            Dialogs.ShowWarning(My.Resources.ErrorExcelFailBadValue)
        Else
            'title row
            columnCount = titles.Length
            For column As Integer = 1 To columnCount
                cell = exSht.Cells(sheetrow, column)
                cell.Value2 = titles(column - 1)
            Next
            keys = Table_Column_Keys(reportType)
            ' Styles the whole title row at once: bold, a fill colour, borders and the same
            ' alignment value that data cells use by default.
            cell = exSht.Range(exSht.Cells(sheetrow, 1), exSht.Cells(sheetrow, columnCount))
            cell.Font.Bold = True
            cell.Interior.Color = 10551295
            cell.Borders.LineStyle = 1
            cell.HorizontalAlignment = 3

            ' Doubling single quotes keeps the value inside its SQL string literal. For example,
            ' O'Neil becomes O''Neil.
            sql = AppState.BuildReportQuery(reportType).Replace(My.Resources.StringSearchTerm, itemGUID.Replace("'", "''"))
            If reportType = "MELLANEX-2Requirements" Then
                sql = sql.Replace(My.Resources.StringSearchTerm2, secondItem.Replace("'", "''"))
            End If
            result = New QueryResult(sql)
            ' With no rows, sheetrow stays on the title row.
            If Not result.IsEmpty() Then
                sheetrow += 1
                For Each row As XmlNode In result
                    If row.Name = "Row" Then
                        Dim notAllocated As Boolean = False
                        Dim element As EA.Element = Nothing
                        For Each field As XmlNode In row.ChildNodes
                            ' The not-allocated field is never written. It only marks
                            ' belonging-element columns that come after it in the same row, so the
                            ' field order in the result matters.
                            If field.Name = My.Resources.StringNotAllocated Then
                                If field.InnerText = "True" Then
                                    notAllocated = True
                                End If
                            Else
                                ' element stays Nothing until the CLASSGUID field is read. The
                                ' CLASSGUID, PAIRING, CONNECTOR_TYPE and attribute columns depend
                                ' on it.
                                If field.Name = "CLASSGUID" Then
                                    element = AppState.Repository.GetElementByGuid(field.InnerText)
                                End If
                                ' Scans every key, so a field is written to each column whose key
                                ' matches its name.
                                For column As Integer = 1 To keys.Length
                                    If field.Name <> keys(column - 1) Then Continue For
                                    Select Case keys(column - 1)
                                        Case "ASIL"
                                            Write_Cell_Value2(field.InnerText, column)
                                        Case "ASIL2"
                                            ' Combines the ASIL already written in the column to
                                            ' the left with this value and writes the result back
                                            ' there. Every key list that has "ASIL2" puts it
                                            ' directly after "ASIL".
                                            Dim rating As New AsilRating(Get_Cell_Value2(sheetrow, column - 1), field.InnerText)
                                            Write_Cell_Value2(rating.ToString(), column - 1)
                                        Case My.Resources.StringType
                                            If AppState.Project.ShowDisplayName Then
                                                Write_Cell_Value2(AppState.Project.SrTypes.ToDisplayValue(field.InnerText), column)
                                            Else
                                                Write_Cell_Value2(field.InnerText, column)
                                            End If
                                        Case "CLASSGUID"
                                            Select Case reportType
                                                ' Fills three adjacent cells: groups, forward and
                                                ' previous interactions. This is why the two keys
                                                ' after "CLASSGUID" in the diagram key lists are
                                                ' "dummy".
                                                Case "Diagram", "Diagram-ByElement"
                                                    Write_Group_And_Interactions(element, column)
                                                Case "NFSR"
                                                    Dim group As New RequirementGroup(element)
                                                    ' Each comma in the label summary becomes a line
                                                    ' break within the cell.
                                                    Write_Cell_Value2(group.LabelSummary.Replace(",", LINEBREAK), column)
                                            End Select
                                        Case "PAIRING"
                                            Write_Cell_Value2(Get_Pairing_Elements(element), column)
                                        Case "CONNECTOR_TYPE"
                                            Dim connectorGroup As New RequirementGroup(element)
                                            Write_Cell_Value2(connectorGroup.GetGroupTypeCaption(), column)
                                        Case My.Resources.StringDescription
                                            ' The description alone is written with alignment
                                            ' value 1 instead of the default 3.
                                            Write_Cell_Value2(field.InnerText, column, 1)
                                        Case Else
                                            If notAllocated Then
                                                If keys(column - 1) = My.Resources.HeaderBelongElement Or keys(column - 1) = My.Resources.HeaderBelongElementId Then
                                                    ' The belonging element and its ID show the
                                                    ' not-allocated text in parentheses instead of the
                                                    ' field value.
                                                    Write_Cell_Value2(String.Format("({0})", My.Resources.StringNotAllocated), column)
                                                    Continue For
                                                End If
                                            End If
                                            ' Any key containing "ID" gets the project prefix. For
                                            ' example, prefix "SR-" and value "12" give "SR-12",
                                            ' while an empty value stays empty.
                                            If keys(column - 1).Contains("ID") Then
                                                If field.InnerText.Length > 0 Then
                                                    Write_Cell_Value2(AppState.Project.IdPrefix & field.InnerText, column)
                                                Else
                                                    Write_Cell_Value2("", column)
                                                End If
                                            Else
                                                Write_Cell_Value2(field.InnerText, column)
                                            End If
                                    End Select
                                Next
                            End If
                        Next
                        If reportType = "MELLANEX-Requirement" And element IsNot Nothing Then
                            ' Attribute columns are the last titles. For example, 6 fixed titles
                            ' and 2 requirement attributes give 8 titles, so attributes go into
                            ' columns 7 and 8. They move left by one when the ASIL2 column is
                            ' deleted.
                            Dim attributeColumn As Integer = titles.Length - AppState.Attributes.CountByTarget("Requirement") + 1
                            For Each attr As AttributeItem In AppState.Attributes
                                If attr.Target = "Requirement" Then
                                    Dim val As String = ElementTagHelper.GetTaggedValue(element, attr.Name, attr.Value)
                                    Write_Cell_Value2(val, attributeColumn)
                                    attributeColumn += 1
                                End If
                            Next
                        End If
                        sheetrow += 1
                    End If
                Next
            End If

            'the second ASIL column is merged into the first one
            For column As Integer = 1 To columnCount
                If titles(column - 1) <> "ASIL2" Then Continue For
                cell = exSht.Columns(column)
                cell.Delete()
                Exit For
            Next
        End If

    End Sub

    ''' <summary>
    ''' Autofits only the first ten columns, but every row up to sheetrow.
    ''' </summary>
    Private Sub Multi_Requirement_Table_Modify_Formatting()

        Dim range As Object
        For column As Integer = 1 To 10
            range = exSht.Columns(column)
            range.AutoFit()
        Next
        For i As Integer = 1 To sheetrow
            range = exSht.Rows(i)
            range.AutoFit()
        Next

    End Sub

    ''' <summary>
    ''' Returns header texts indexed like Table_Column_Keys. An unknown report type yields one empty
    ''' title, so such a table has a single blank header column.
    ''' </summary>
    Private Function Table_Title_Array(ByVal reportType As String, Optional ByVal firstCaption As String = "", Optional ByVal secondCaption As String = "") As String()

        Select Case reportType
            Case "Element"
                Return Append_Attribute_Titles("Element", New String() {"ID", My.Resources.HeaderName, "ASIL", My.Resources.HeaderDescription})
            Case "MELLANEX-Requirement"
                Return Append_Attribute_Titles("Requirement", New String() {"ID", My.Resources.HeaderName, My.Resources.HeaderType, "ASIL", "ASIL2", My.Resources.HeaderDescription})
            Case "MELLANEX-2Requirements"
                Return New String() {String.Format(My.Resources.HeaderOfId, firstCaption), String.Format(My.Resources.HeaderOfName, firstCaption), String.Format(My.Resources.HeaderOfId, secondCaption), String.Format(My.Resources.HeaderOfName, secondCaption)}
            Case "Diagram"
                Return New String() {"ID", My.Resources.HeaderName, My.Resources.HeaderType, "ASIL", "ASIL2", "dummy", My.Resources.HeaderDescription, My.Resources.HeaderBelongElementId, My.Resources.HeaderBelongElement, My.Resources.HeaderBelongGroup, My.Resources.HeaderInput, My.Resources.HeaderOutput}
            Case "Diagram-ByElement"
                Return New String() {My.Resources.HeaderBelongElementId, My.Resources.HeaderBelongElement, "ID", My.Resources.HeaderName, "dummy", My.Resources.HeaderType, "ASIL", "ASIL2", My.Resources.HeaderDescription, My.Resources.HeaderBelongGroup, My.Resources.HeaderInput, My.Resources.HeaderOutput}
            Case "NFSR"
                Return New String() {"ID", My.Resources.HeaderName, My.Resources.HeaderType, "ASIL", "ASIL2", My.Resources.HeaderDescription, My.Resources.HeaderBelongElementId, My.Resources.HeaderBelongElement, My.Resources.HeaderRelatedItem}
            Case "MELLANEX-Requirement-WithoutNote"
                Return New String() {"ID", My.Resources.HeaderName, My.Resources.HeaderType, "ASIL", My.Resources.HeaderDescription}
            Case Else
                Return New String() {""}
        End Select

    End Function

    ''' <summary>
    ''' Grows the array by the number of attributes with this target and fills them in enumeration
    ''' order. For example, 4 base titles plus 2 attributes fill indices 4 and 5.
    ''' </summary>
    Private Function Append_Attribute_Titles(ByVal target As String, ByVal titles As String()) As String()

        Dim index As Integer = titles.Length
        ReDim Preserve titles(titles.Length + AppState.Attributes.CountByTarget(target) - 1)
        For Each attr As AttributeItem In AppState.Attributes
            If attr.Target = target Then
                titles(index) = attr.Name
                index += 1
            End If
        Next
        Return titles

    End Function

    ''' <summary>
    ''' Keys are the XML field names expected in the query result. "CLASSGUID" and "dummy" mark
    ''' columns filled by the CLASSGUID handler rather than by a field of the same name.
    ''' </summary>
    Private Function Table_Column_Keys(ByVal reportType As String) As String()

        Select Case reportType
            Case "Element"
                Return New String() {"ID", My.Resources.HeaderName, "ASIL", My.Resources.HeaderDescription}
            Case "MELLANEX-Requirement"
                Return New String() {"ID", My.Resources.HeaderName, My.Resources.HeaderType, "ASIL", "ASIL2", My.Resources.HeaderDescription}
            Case "MELLANEX-2Requirements"
                Return New String() {"ID1", My.Resources.HeaderName & "1", "ID2", My.Resources.HeaderName & "2"}
            Case "Diagram"
                Return New String() {"ID", My.Resources.HeaderName, My.Resources.HeaderType, "ASIL", "ASIL2", "dummy", My.Resources.HeaderDescription, My.Resources.HeaderBelongElementId, My.Resources.HeaderBelongElement, "CLASSGUID", "dummy", "dummy"}
            Case "Diagram-ByElement"
                Return New String() {My.Resources.HeaderBelongElementId, My.Resources.HeaderBelongElement, "ID", My.Resources.HeaderName, "dummy", My.Resources.HeaderType, "ASIL", "ASIL2", My.Resources.HeaderDescription, "CLASSGUID", "dummy", "dummy"}
            Case "NFSR"
                Return New String() {"ID", My.Resources.HeaderName, "CONNECTOR_TYPE", "ASIL", "ASIL2", My.Resources.HeaderDescription, My.Resources.HeaderBelongElementId, My.Resources.HeaderBelongElement, "CLASSGUID"}
            Case "MELLANEX-Requirement-WithoutNote"
                Return New String() {"ID", My.Resources.HeaderName, My.Resources.HeaderType, "ASIL", My.Resources.HeaderDescription}
            Case Else
                Return New String() {""}
        End Select

    End Function

    Private Sub Diagram_Overview_With_Multi_Column_Table_for_Each_Requirement_Type()

        ' Writes the diagram's requirement nesting as a tree. Level n uses columns n*5+1 to n*5+5,
        ' and data starts at row 2, since the headers can only be written once levelCount is
        ' known.
        Dim diagram As MellanexDiagram = MellanexDiagram.FromCurrentDiagram()
        ' Only MELLANEX diagrams of kind "RTD" are exported.
        If Not diagram.IsMellanexDiagram() OrElse diagram.DiagramKind <> "RTD" Then
            Dialogs.ShowWarning(My.Resources.ErrorNotOpenReqDiagram)
        Else
            levelCount = 0
            sheetrow = 2
            sheetrow_last_content = -1
            Dim importer As New DiagramLayoutImporter()
            stereotypeLevels = importer.ComputeStereotypeDepths(diagram)
            Dim visited As New IdSet()
            Dim range As Object
            Dim rootElement As EA.Element = Nothing ' to get all elements on Root-level
            ' visited is shared across the whole recursion, so each element appears only once.
            Diagram_Table_Recurse(diagram, 0, rootElement, visited)

            ' Moves one row past the last data row, because the reset merges up to sheetrow - 1.
            ' Resetting from level 0 then closes every span still open.
            sheetrow += 1
            Multi_requirement_table_reset_the_used_cells_in_row(0, 5)

            ' Repeats the five-column header for each level. For example, levelCount 2 writes
            ' headers in columns 1 to 15.
            For i As Integer = 0 To levelCount
                For j As Integer = 1 To 5

                    range = exSht.Cells(1, (i * 5) + j)
                    range.Value2 = Table_Title_Array("MELLANEX-Requirement-WithoutNote")(j - 1)
                    range.Font.Bold = True
                    range.Interior.Color = 10551295
                    range.Borders.LineStyle = 1
                    range.HorizontalAlignment = 3
                    range = exSht.Columns((i * 5) + j)
                    range.AutoFit()

                Next
            Next
            For i As Integer = 1 To sheetrow - 1 Step 1
                range = exSht.Rows(i)
                range.AutoFit()
            Next
        End If

    End Sub

    ''' <summary>
    ''' Level 0 reads the requirements and SRInstance objects on the diagram that start no Nesting
    ''' connector. Deeper levels read the objects on the diagram that nest into parentObject, which
    ''' must then be set. Rows are sorted by the ID property value, then by name.
    ''' </summary>
    Private Sub Diagram_Table_Recurse(ByRef diagram As MellanexDiagram, ByVal Recurlevel As Integer, ByRef parentObject As EA.Element, ByRef visited As IdSet)

        Dim sql As String

        If Recurlevel = 0 Then
            sql = String.Format("SELECT o.Object_ID, o.Name, p.Value, o.Object_Type " +
                            "FROM t_object o, t_diagramobjects do, t_objectproperties p " +
                            "WHERE o.Object_ID = do.Object_ID AND (o.Object_Type = 'Requirement' OR o.Stereotype = 'SRInstance') " +
                            "AND do.Diagram_ID = {0} AND p.Object_ID = o.Object_ID AND p.Property = 'ID' " +
                            "AND NOT EXISTS (SELECT Connector_ID FROM t_connector c WHERE c.Start_Object_ID = o.Object_ID AND c.Connector_Type = 'Nesting')", diagram.DiagramId)
        Else
            sql = String.Format("SELECT o.Object_ID, o.Name, p.Value, o.Object_Type " +
                            "FROM t_object o, t_diagramobjects do, t_connector c, t_objectproperties p " +
                            "WHERE o.Object_ID = do.Object_ID AND do.Diagram_ID = {0} " +
                            "AND p.Object_ID = o.Object_ID AND p.Property = 'ID'", diagram.DiagramId)
            ' This clause also supplies the only join condition for the connector table in the
            ' deeper-level query.
            sql += String.Format(" AND c.Start_Object_ID = o.Object_ID AND c.End_Object_ID = {0} AND c.Connector_Type = 'Nesting'", parentObject.ElementID)
        End If
        Dim result As New QueryResult(sql)
        If result.IsEmpty() Then Exit Sub

        Dim rows() As XmlElement = result.GetSortedRows("Value", "Name")
        For Each node As XmlNode In rows
            Dim childElement As EA.Element = AppState.GetCachedElement(CInt(node("Object_ID").InnerText))
            If Not visited.Contains(childElement.ElementID) Then
                visited.Add(childElement.ElementID)
                ' Notes come only from the nesting query. A note becomes a label row, and its
                ' children go one level below the note.
                If node("Object_Type").InnerText = "Note" Then
                    Diagram_write_note_row(childElement, Recurlevel)
                    Diagram_Table_Recurse(diagram, Recurlevel + 1, childElement, visited)
                Else
                    ' The element may land deeper than Recurlevel because of its stereotype. Its
                    ' children go one level below where it actually landed.
                    Dim writtenLevel As Integer = Diagram_write_row(childElement, Recurlevel)
                    If levelCount < writtenLevel Then levelCount = writtenLevel
                    Diagram_Table_Recurse(diagram, writtenLevel + 1, childElement, visited)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Writes one tree row and returns the level actually used.
    ''' </summary>
    Private Function Diagram_write_row(ByRef element As EA.Element, ByVal element_level As Integer) As Integer

        Dim requirement_column As Integer
        Dim classifier As EA.Element
        Dim id As String
        Dim stereotype As String
        Dim rating As AsilRating

        ' Starts a new row when this level's first cell is already taken, or when the last row
        ' went deeper. Otherwise a child shares its parent's row. For example, a parent at level 0
        ' in row 2 gets its first child in columns 6 to 10 of row 2, and the next child moves to
        ' row 3.
        If Get_Cell_Value2(sheetrow, element_level * 5 + 1).Length <> 0 Or sheetrow_last_content > element_level Then
            sheetrow += 1
        End If
        ' When the stereotype's level is deeper, the element jumps there and the skipped levels
        ' get one merged "-". For example, level 1 jumping to 3 merges columns 6 to 15 and writes
        ' the element in columns 16 to 20.
        If AppState.Project.LayoutByType AndAlso stereotypeLevels.ContainsKey(element.Stereotype) AndAlso stereotypeLevels(element.Stereotype) > element_level Then
            Dim startLevel As Integer = element_level
            element_level = stereotypeLevels(element.Stereotype)
            Write_Merged_Label(startLevel, element_level - 1, "-")
        End If
        ' Merges the earlier entries at this and deeper levels down to the previous row, so each
        ' spans its descendants.
        If sheetrow_last_content > element_level Then
            Multi_requirement_table_reset_the_used_cells_in_row(element_level, 5)
        End If

        requirement_column = element_level * 5 + 1
        classifier = element
        ' For an SRInstance, the ID, name and type come from its classifier, while ASIL and notes
        ' come from the instance itself.
        If element.Stereotype.Contains("SRInstance") Then classifier = AppState.GetCachedElement(element.ClassifierID)

        'write ID in first column
        id = ElementTagHelper.GetTaggedValue(classifier, "ID", "")
        If id.Length > 0 Then
            Write_Cell_Value2(AppState.Project.IdPrefix & id, requirement_column)
        Else
            Write_Cell_Value2("", requirement_column)
        End If

        'write element name in second column
        requirement_column += 1
        Write_Cell_Value2(classifier.Name, requirement_column)

        'write type in third column
        requirement_column += 1
        stereotype = classifier.Stereotype
        If AppState.Project.ShowDisplayName Then stereotype = AppState.Project.SrTypes.ToDisplayValue(stereotype)
        Write_Cell_Value2(stereotype, requirement_column)

        'write ASIL in fourth column
        requirement_column += 1
        rating = New AsilRating(element, Nothing)
        Write_Cell_Value2(rating.ToString(), requirement_column)

        'write Note in last column
        requirement_column += 1
        Write_Cell_Value2(element.Notes, requirement_column)

        'save level of last written row
        sheetrow_last_content = element_level
        Return element_level

    End Function

    ''' <summary>
    ''' Uses the same new-row and span-closing rules as Diagram_write_row, but writes a label
    ''' instead of requirement data and keeps the level unchanged.
    ''' </summary>
    Private Sub Diagram_write_note_row(ByRef note As EA.Element, ByVal element_level As Integer)

        If Get_Cell_Value2(sheetrow, element_level * 5 + 1).Length <> 0 Or sheetrow_last_content > element_level Then
            sheetrow += 1
        End If
        If sheetrow_last_content > element_level Then
            Multi_requirement_table_reset_the_used_cells_in_row(element_level, 5)
        End If
        ' The note's stereotype, without the "MELLANEX_" prefix, is written as one merged label across
        ' the note's level.
        Write_Merged_Label(element_level, element_level, note.Stereotype.Replace("MELLANEX_", ""))
        ' For example, a stereotype "MELLANEX_OR" becomes the label "OR".
        sheetrow_last_content = element_level

    End Sub

    ''' <summary>
    ''' Closes open spans at each covered level, writes the label in the first cell and merges the
    ''' current row from firstLevel's first column to lastLevel's fifth. Nothing happens when
    ''' firstLevel is greater than lastLevel.
    ''' </summary>
    Private Sub Write_Merged_Label(ByVal firstLevel As Integer, ByVal lastLevel As Integer, Optional ByVal label As String = "-")

        Dim exRng As Object
        If firstLevel <= lastLevel Then
            For level As Integer = firstLevel To lastLevel
                Multi_requirement_table_reset_the_used_cells_in_row(level, 5)
            Next
            exRng = exSht.Range(exSht.Cells(sheetrow, firstLevel * 5 + 1), exSht.Cells(sheetrow, firstLevel * 5 + 1))
            exRng.Value2 = label
            Write_Cell_Range(sheetrow, firstLevel * 5 + 1, sheetrow, lastLevel * 5 + 5)
        End If

    End Sub

    ''' <summary>
    ''' Every merged area also gets borders and alignment value 3, which matches the default of
    ''' Write_Cell_Value2.
    ''' </summary>
    Private Sub Write_Cell_Range(ByVal firstRow As Integer, ByVal firstColumn As Integer, ByVal lastRow As Integer, ByVal lastColumn As Integer)

        'merge cells, draw borders and center
        Dim exRng As Object
        exRng = exSht.Range(exSht.Cells(firstRow, firstColumn), exSht.Cells(lastRow, lastColumn))
        exRng.MergeCells = True
        exRng.Borders.LineStyle = 1
        exRng.HorizontalAlignment = 3

    End Sub

    ''' <summary>
    ''' Writes the element hierarchy as a tree like the diagram overview, but each level is
    ''' elementColumnCount columns wide and includes element attribute columns.
    ''' </summary>
    Private Sub Multi_Requirement_Table_for_Each_Element()

        levelCount = 0
        sheetrow = 2
        elementColumnCount = Table_Title_Array("Element").Length
        Dim range As Object
        Dim rootElement As EA.Element = Nothing
        Element_Table_Recurse(0, rootElement)

        ' As in the diagram overview, this moves past the last data row so that the reset from
        ' level 0 closes every open span.
        sheetrow += 1
        Multi_requirement_table_reset_the_used_cells_in_row(0, elementColumnCount)

        For ii As Integer = 0 To levelCount
            For j As Integer = 1 To elementColumnCount

                'activesheet.Cells(row, column)
                range = exSht.Cells(1, (ii * elementColumnCount) + j)
                range.Value2 = Table_Title_Array("Element")(j - 1)
                range.Font.Bold = True
                range.Interior.Color = 10551295
                range.Borders.LineStyle = 1
                range.HorizontalAlignment = 3
                'activesheet.Columns(column)
                range = exSht.Columns((ii * elementColumnCount) + j)
                range.AutoFit()

            Next
        Next

        For i As Integer = 1 To sheetrow - 1 Step 1
            'activesheet.Rows(Row)
            range = exSht.Rows(i)
            range.AutoFit()
        Next

    End Sub

    ''' <summary>
    ''' Level 0 reads elements with ParentID 0. Each deeper call reads the children of parentObject.
    ''' Only Class or Object elements whose stereotype ends in "Element" and that have an ID
    ''' property are included, so an element without one hides its whole subtree.
    ''' </summary>
    Private Sub Element_Table_Recurse(ByVal Recurlevel As Integer, ByRef parentObject As EA.Element)

        Dim parentId As Integer = 0
        If parentObject IsNot Nothing Then parentId = parentObject.ElementID
        Dim sql As String = String.Format("SELECT o.Object_ID, o.Name, p.Value " +
                            "FROM t_object o, t_objectproperties p " +
                            "WHERE (o.Object_Type = 'Class' OR o.Object_Type = 'Object') " +
                            "AND o.Stereotype LIKE '%Element' AND o.ParentID = {0} " +
                            "AND p.Object_ID = o.Object_ID AND p.Property = 'ID'", parentId)
        Dim result As New QueryResult(sql)
        If result.IsEmpty() Then Exit Sub

        Dim rows() As XmlElement = result.GetSortedRows("Value", "Name")
        For Each node As XmlNode In rows
            Dim childElement As EA.Element = AppState.GetCachedElement(CInt(node("Object_ID").InnerText))

            ' levelCount is raised before writing, so the header loop covers every level that has
            ' rows.
            If levelCount < Recurlevel Then
                levelCount = Recurlevel
            End If
            Element_write_row(childElement, Recurlevel)
            Element_Table_Recurse(Recurlevel + 1, childElement)
        Next

    End Sub

    Private Sub Element_write_row(ByRef element As EA.Element, ByVal element_level As Integer)

        Dim requirement_column As Integer = element_level * elementColumnCount + 1
        Dim id As String
        Dim rating As AsilRating

        ' Uses the same new-row rule as Diagram_write_row, with elementColumnCount columns per
        ' level.
        If Get_Cell_Value2(sheetrow, requirement_column).Length <> 0 Or sheetrow_last_content > element_level Then
            sheetrow += 1
        End If
        If sheetrow_last_content > element_level Then
            Multi_requirement_table_reset_the_used_cells_in_row(element_level, elementColumnCount)
        End If

        'write ID in first column
        id = ElementTagHelper.GetTaggedValue(element, "ID", "")
        If id.Length > 0 Then
            Write_Cell_Value2(String.Format("{0}{1}", AppState.Project.IdPrefix, id), requirement_column)
        Else
            Write_Cell_Value2("", requirement_column)
        End If

        'write element name in second column
        requirement_column += 1
        Write_Cell_Value2(element.Name, requirement_column)

        'write ASIL in third column
        requirement_column += 1
        rating = New AsilRating(element, Nothing)
        Write_Cell_Value2(rating.ToString(), requirement_column)

        'write Note in fourth column
        requirement_column += 1
        ' Notes are converted to plain text before writing.
        Write_Cell_Value2(AppState.Repository.GetFormatFromField("TXT", element.Notes), requirement_column)
        requirement_column += 1

        ' Attribute values follow in the same order as the titles added by
        ' Append_Attribute_Titles, each defaulting to the attribute's Value.
        For Each attr As AttributeItem In AppState.Attributes
            If attr.Target = "Element" Then
                Dim val As String = ElementTagHelper.GetTaggedValue(element, attr.Name, attr.Value)
                Write_Cell_Value2(val, requirement_column)
                requirement_column = requirement_column + 1
            End If
        Next
        'save level of last written row
        sheetrow_last_content = element_level

    End Sub

    ''' <summary>
    ''' For each level from fromLevel to one above the last written level, merges each column's
    ''' latest entry down to row sheetrow - 1. For example, last level 2 and fromLevel 0 handle
    ''' levels 0 and 1. When sheetrow_last_content is not above fromLevel, nothing is merged.
    ''' </summary>
    Private Sub Multi_requirement_table_reset_the_used_cells_in_row(ByVal fromLevel As Integer, ByVal columnsPerLevel As Integer)

        For level As Integer = fromLevel To sheetrow_last_content - 1
            For column As Integer = 1 To columnsPerLevel
                ' A False result ends that level's columns, either because an AND/OR label already
                ' covered the whole level or because there is nothing to merge.
                If Not Merge_Column_Upwards(sheetrow - 1, level * columnsPerLevel + column, columnsPerLevel) Then
                    Exit For
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Scans upward from lastRow, never into header row 1, for the start of the span to merge. For
    ''' example, a value in row 4 with empty rows 5 and 6 and lastRow 6 merges rows 4 to 6 and
    ''' returns True.
    ''' </summary>
    Private Function Merge_Column_Upwards(ByVal lastRow As Integer, ByVal column As Integer, ByVal columnsPerLevel As Integer) As Boolean

        Dim exRng As Object
        Dim row As Integer
        For row = lastRow To 2 Step -1
            exRng = exSht.Cells(row, column)
            ' An AND or OR label is merged as a full-width block down to lastRow.
            If exRng.value2 IsNot Nothing AndAlso (exRng.value2 = "AND" Or exRng.value2 = "OR") Then
                Write_Cell_Range(row, column, lastRow, column + columnsPerLevel - 1)
                Return False
            End If
            If exRng.MergeCells Then
                ' An existing merged area is an already closed span, so the new span starts just
                ' below it.
                row += 1
                Exit For
            End If
            If exRng.value2 IsNot Nothing AndAlso exRng.value2.Length > 0 Then
                Exit For
            End If
        Next
        ' If the loop ends without an exit, row is 1. A start at or below lastRow leaves a single
        ' row, which needs no merge.
        If row >= lastRow Or row < 2 Then
            Return False
        Else
            Write_Cell_Range(row, column, lastRow, column)
            Return True
        End If

    End Function

    ''' <summary>
    ''' An empty cell reads as "". Cells written by Write_Cell_Value2 are text-formatted, so their
    ''' Value2 is a string.
    ''' </summary>
    Private Function Get_Cell_Value2(ByVal row As Integer, ByVal column As Integer) As String

        Dim exRng As Object
        exRng = exSht.Cells(row, column)
        If exRng.value2 Is Nothing Then
            Return ""
        Else
            Return exRng.Value2
        End If

    End Function

    Private Sub Write_Cell_Value2(ByVal value As String, ByVal column As Integer, Optional ByVal alignment As Integer = 3)

        Dim exRng As Object
        exRng = exSht.Cells(sheetrow, column)
        ' The text format is set before the value, so values such as IDs stay text instead of
        ' being converted to numbers.
        exRng.NumberFormatLocal = "@"
        If value.Length = 0 Then
            ' An empty value is stored as one space. The cell then counts as occupied in the
            ' new-row checks and in the upward merge scan.
            value = " "
        End If
        exRng.Value2 = value
        exRng.Borders.LineStyle = 1
        exRng.HorizontalAlignment = alignment

    End Sub

    ''' <summary>
    ''' Writes a bold heading in column 1 and moves to the next row.
    ''' </summary>
    Private Sub Write_Row(ByVal title As String)

        Dim exRng As Object
        exRng = exSht.Cells(sheetrow, 1)
        exRng.Value2 = title
        exRng.Font.Bold = True
        sheetrow += 1

    End Sub

    ''' <summary>
    ''' Fills three cells starting at column. The first lists the other ends of Participation
    ''' connectors. The second lists forward interaction partners plus the names of incoming
    ''' Interaction connectors. The third lists the names of outgoing Interaction connectors plus
    ''' previous partners.
    ''' </summary>
    Private Sub Write_Group_And_Interactions(ByVal element As EA.Element, ByVal column As Integer)

        Dim groups As String = ""
        Dim forwardNames As New HashSet(Of String)
        Dim previousNames As New HashSet(Of String)

        For Each connector As EA.Connector In element.Connectors
            Select Case connector.Stereotype
                Case "Participation"
                    Dim partner As EA.Element
                    If connector.SupplierID = element.ElementID Then
                        partner = AppState.GetCachedElement(connector.ClientID)
                    Else
                        partner = AppState.GetCachedElement(connector.SupplierID)
                    End If
                    groups = groups & Get_Display_Name(partner) & LINEBREAK
                Case "Interaction"
                    ' When the element is the supplier, the search follows forward from the client
                    ' end. Otherwise it follows backward from the supplier end.
                    If connector.SupplierID = element.ElementID Then
                        Collect_Interaction_Partners(connector.ClientID, "forward", forwardNames)
                        forwardNames.Add(connector.Name)
                    Else
                        previousNames.Add(connector.Name)
                        Collect_Interaction_Partners(connector.SupplierID, "previous", previousNames)
                    End If
            End Select
        Next

        ' Without Participation connectors, the "groups" tagged value is used, taken from the
        ' classifier when the element has one.
        If groups = "" Then
            If element.ClassifierID = 0 Then
                groups = ElementTagHelper.GetTaggedValue(element, "groups", "")
            Else
                Dim classifier As EA.Element = AppState.GetCachedElement(element.ClassifierID)
                groups = ElementTagHelper.GetTaggedValue(classifier, "groups", "")
            End If
        End If
        Write_Cell_Value2(groups.Trim(LINEBREAK.ToCharArray()), column)
        Write_Cell_Value2(Join_Lines(forwardNames), column + 1)
        Write_Cell_Value2(Join_Lines(previousNames), column + 2)

    End Sub

    ''' <summary>
    ''' Skips empty names, such as unnamed connectors, and joins the rest with line breaks, with no
    ''' line break at either end.
    ''' </summary>
    Private Function Join_Lines(ByVal names As HashSet(Of String)) As String

        Dim text As String = ""
        For Each name As String In names
            If name <> "" Then
                text = text & name & LINEBREAK
            End If
        Next
        Return text.Trim(ControlChars.Lf)

    End Function

    ''' <summary>
    ''' Follows Interaction connectors in one direction through elements that are not requirements,
    ''' and collects the first requirement reached on each path. The HashSet removes duplicates.
    ''' Each element is visited once, so a loop of connectors ends.
    ''' </summary>
    Private Sub Collect_Interaction_Partners(ByVal elementId As Integer, ByVal direction As String, ByRef names As HashSet(Of String), Optional ByVal visited As HashSet(Of Integer) = Nothing)

        ' The first call creates the set, and recursive calls share it.
        If visited Is Nothing Then visited = New HashSet(Of Integer)
        If Not visited.Add(elementId) Then Exit Sub
        Dim element As EA.Element = AppState.GetCachedElement(elementId)
        If AppState.IsRequirementElement(element, False) Then
            names.Add(Get_Display_Name(element))
        Else
            For Each connector As EA.Connector In element.Connectors
                If connector.Stereotype = "Interaction" Then
                    ' "previous" moves from client to supplier, and "forward" moves from supplier
                    ' to client.
                    If connector.ClientID = element.ElementID And direction = "previous" Then
                        Collect_Interaction_Partners(connector.SupplierID, direction, names, visited)
                    ElseIf connector.SupplierID = element.ElementID And direction = "forward" Then
                        Collect_Interaction_Partners(connector.ClientID, direction, names, visited)
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Lists the display name of the other end of each GroupPair connector, one per line.
    ''' </summary>
    Private Function Get_Pairing_Elements(ByVal element As EA.Element) As String

        Dim text As String = ""
        For Each connector As EA.Connector In element.Connectors
            If connector.Stereotype = "GroupPair" Then
                Dim partner As EA.Element
                If connector.SupplierID = element.ElementID Then
                    partner = AppState.GetCachedElement(connector.ClientID)
                Else
                    partner = AppState.GetCachedElement(connector.SupplierID)
                End If
                text = text & Get_Display_Name(partner) & LINEBREAK
            End If
        Next
        Return text.Trim(LINEBREAK.ToCharArray())

    End Function

    ''' <summary>
    ''' In an instance model, an unnamed instance with a classifier shows its classifier's name.
    ''' Otherwise an ID is appended; for example, name "Brake", prefix "SR-" and ID "7" give "Brake
    ''' (SR-7)", and without an ID only the name is returned.
    ''' </summary>
    Private Function Get_Display_Name(ByVal element As EA.Element) As String

        Dim id As String
        If AppState.Project.IsInstanceModel And element.Name = "" And element.ClassifierID <> 0 Then
            Dim classifier As EA.Element = AppState.GetCachedElement(element.ClassifierID)
            Return Get_Display_Name(classifier)
        Else
            id = ElementTagHelper.GetTaggedValue(element, "ID", "")
            If id = "" Then
                Return element.Name
            Else
                Return String.Format("{0} ({1}{2})", element.Name, AppState.Project.IdPrefix, id)
            End If
        End If

    End Function

End Class
End Namespace
