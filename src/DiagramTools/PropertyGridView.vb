' Shows attributes as grid rows of three cells (name, value, and a kind of "System" or "User") and
' picks a text, check box or drop-down editor for each value from the attribute's value list. The
' Load methods fill user rows from the shared list in AppState.Attributes. They read current
' tagged values from the given object, or show the unchanged placeholder text when no object is
' given. The Save methods walk the rows back, look each name up in that list again, and write
' edited user values only to the matching target. Clicks on the value column open drop-downs or
' flip check boxes in one step.
Namespace DiagramTools
Friend Class PropertyGridView
    Public Sub New()
        InitializeComponent()

    End Sub
    Public Sub AddSystemProperty(ByVal name As String, ByVal value As String, ByVal defaultvalue As String,
                                 ByVal valueList As String, Optional ByVal enabled As Boolean = True,
                                 Optional index As Integer = -1)
        AddAttributeItem(name, value, defaultvalue, valueList, "System", enabled, index)
    End Sub
    Public Sub AddUserAttributeItem(ByVal name As String, ByVal value As String, ByVal defaultvalue As String,
                                    ByVal valueList As String, Optional ByVal enabled As Boolean = True,
                                    Optional index As Integer = -1)
        AddAttributeItem(name, value, defaultvalue, valueList, "User", enabled, index)
    End Sub
    Private Sub AddAttributeItem(ByVal name As String, ByVal value As String, ByVal defaultvalue As String,
                                 ByVal valueList As String, ByVal valueType As String, ByVal enabled As Boolean, index As Integer)
        ' An empty value falls back to the default before any list handling, so the default also
        ' decides which list entry or check state is shown.
        If value = "" Then
            value = defaultvalue
        End If
        ' Contains is a substring test on the whole list text. A "boolean" list is rewritten only
        ' for the unchanged placeholder, turning the cell into a drop-down of placeholder, True
        ' and False. Any other list gets the value put first, e.g. value "Med" with "Low,High"
        ' gives "Med,Low,High".
        If Not valueList.Contains(value) Then
            Select Case valueList
                Case "boolean"
                    If (value = My.Resources.StringUnchange) Then
                        valueList = String.Format("{0},True,False", value)
                    End If
                Case ""
                Case Else
                    valueList = String.Format("{0},{1}", value, valueList)
            End Select
        End If
        Dim row As New DataGridViewRow()
        Dim cellName As New DataGridViewTextBoxCell()
        cellName.Value = name
        row.Cells.Add(cellName)
        Dim cellValue As DataGridViewCell
        If Not enabled Then
            cellValue = New DataGridViewTextBoxCell
        Else
            ' A list still equal to "boolean" means a real value was given; text that does not
            ' parse as True or False is replaced by the default.
            If valueList = "boolean" Then
                Dim chk As New DataGridViewCheckBoxCell
                cellValue = chk
                Dim curvalue As Boolean
                If Not Boolean.TryParse(value, curvalue) Then
                    value = defaultvalue
                End If
            ElseIf valueList.Contains(",") Then
                Dim com As New DataGridViewComboBoxCell()
                com.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox
                cellValue = com
                Dim found As Boolean = False
                ' Items are matched exactly here, while the earlier test was a substring one:
                ' value "Lo" with list "Low,High" was not put first, is not found among the items,
                ' and so becomes the default.
                For Each choice As String In valueList.Split(",")
                    com.Items.Add(choice)
                    If choice = value Then
                        found = True
                    End If
                Next
                If Not found Then
                    value = defaultvalue
                End If
            Else
                cellValue = New DataGridViewTextBoxCell
            End If
        End If
        cellValue.Value = value
        row.Cells.Add(cellValue)

        Dim cellType As New DataGridViewTextBoxCell()
        cellType.Value = valueType
        row.Cells.Add(cellType)
        ' Disabled rows get a plain text cell, and their name and value text is greyed; the kind
        ' cell keeps its colour.
        row.ReadOnly = Not enabled
        If row.ReadOnly Then
            row.Cells(0).Style.ForeColor = Color.Gray
            row.Cells(1).Style.ForeColor = Color.Gray
        End If
        ' -1 appends. Any other value inserts at that row, such as an index returned by
        ' RemoveRow.
        If index = -1 Then
            Me.Rows.Add(row)
        Else
            Me.Rows.Insert(index, row)
        End If

    End Sub
    ''' <summary>
    ''' Returns the value cell of the first row whose name matches, or "" when no row has that name.
    ''' </summary>
    Public Function GetValue(ByVal name As String) As String
        For Each row As DataGridViewRow In Me.Rows
            If row.Cells(0).Value <> name Then
                Continue For
            End If
            Return row.Cells(1).Value
        Next
        Return ""
    End Function
    ''' <summary>
    ''' Removes only the first matching row and returns its former index, or -1 when none matched;
    ''' returning at once after Remove stops the loop over the changed row collection.
    ''' </summary>
    Public Function RemoveRow(ByVal name As String) As Integer
        For Each row As DataGridViewRow In Me.Rows
            If row.Cells(0).Value <> name Then
                Continue For
            End If
            Dim index As Integer = row.Index
            Me.Rows.Remove(row)
            Return index
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Adds one user row per attribute aimed at "Element", in the order of AppState.Attributes.
    ''' With no element, each row shows the unchanged placeholder, so a "boolean" attribute becomes
    ''' a placeholder/True/False drop-down.
    ''' </summary>
    Public Sub LoadElementProperties(ByRef elem As ElementEditor)
        If AppState.Attributes Is Nothing Then
            Return
        End If

        For Each attr As AttributeItem In AppState.Attributes
            If attr.Target <> "Element" Then
                Continue For
            End If
            Dim value As String
            If elem Is Nothing Then
                value = My.Resources.StringUnchange
            Else
                value = elem.GetTaggedValue(attr.Name)
            End If
            AddUserAttributeItem(attr.Name, value, attr.Value, attr.Type)
        Next

    End Sub
    ''' <summary>
    ''' Works like LoadElementProperties but takes attributes aimed at "Requirement" and reads their
    ''' values from the wrapper.
    ''' </summary>
    Public Sub LoadRequirementProperties(Optional ByRef requirement As ElementWrapper = Nothing)
        If AppState.Attributes Is Nothing Then
            Return
        End If

        For Each attr As AttributeItem In AppState.Attributes
            If attr.Target <> "Requirement" Then
                Continue For
            End If
            Dim value As String
            If requirement Is Nothing Then
                value = My.Resources.StringUnchange
            Else
                value = requirement.GetTaggedValue(attr.Name)
            End If
            AddUserAttributeItem(attr.Name, value, attr.Value, attr.Type)
        Next
    End Sub
    ''' <summary>
    ''' Writes only user rows whose value is not the unchanged placeholder, so attributes left
    ''' untouched keep what the requirement already holds.
    ''' </summary>
    Public Sub SaveUserValuesToElement(ByRef requirement As ElementWrapper)
        For Each row As DataGridViewRow In Me.Rows
            If row.Cells(2).Value <> "User" Then
                Continue For
            End If
            If Not row.Cells(1).Value Is Nothing AndAlso
               row.Cells(1).Value.ToString = My.Resources.StringUnchange Then
                Continue For
            End If
            ' A grid loaded for several kinds of element also holds rows of other targets.
            If AppState.Attributes.FindItem(row.Cells(0).Value).Target <> "Requirement" Then
                Continue For
            End If
            requirement.SetTaggedValue(row.Cells(0).Value, row.Cells(1).Value, True)
        Next
    End Sub
    ''' <summary>
    ''' Mirrors SaveUserValuesToElement for attributes aimed at "Element".
    ''' </summary>
    Public Sub SaveUserValuesToSource(ByRef element As ElementEditor)
        For Each row As DataGridViewRow In Me.Rows
            If row.Cells(2).Value <> "User" Then
                Continue For
            End If
            If Not row.Cells(1).Value Is Nothing AndAlso
               row.Cells(1).Value.ToString = My.Resources.StringUnchange Then
                Continue For
            End If
            If AppState.Attributes.FindItem(row.Cells(0).Value).Target <> "Element" Then
                Continue For
            End If
            element.SetTaggedValue(row.Cells(0).Value, row.Cells(1).Value, True)
        Next
    End Sub


    Private Sub PropertyGridView_CellMouseClick(sender As Object, e As Windows.Forms.DataGridViewCellMouseEventArgs) Handles Me.CellMouseClick
        ' Header clicks have a negative row index; only the value column, index 1, reacts.
        If e.RowIndex < 0 Then
            Return
        End If
        If e.ColumnIndex <> 1 Then
            Return
        End If
        Dim cell As DataGridViewCell = Me(e.ColumnIndex, e.RowIndex)
        If TypeOf (cell) Is DataGridViewComboBoxCell Then
            If cell.IsInEditMode Then
                Return
            End If
            ' F4 opens the drop-down of the current combo box cell, so one click shows the
            ' choices; a cell already being edited is left alone.
            SendKeys.SendWait("{F4}")
        ElseIf TypeOf (cell) Is DataGridViewCheckBoxCell Then
            Dim chk As DataGridViewCheckBoxCell = CType(cell, DataGridViewCheckBoxCell)
            ' CBool turns the stored True/False text, or Nothing, into a Boolean before flipping
            ' it; RefreshEdit reloads the current cell's editor from the new value.
            chk.Value = Not CBool(chk.Value)
            Me.RefreshEdit()
        End If
    End Sub


    Private Sub PropertyGridView_CellMouseDoubleClick(sender As Object,
                                                    e As DataGridViewCellMouseEventArgs) Handles Me.CellMouseDoubleClick
        ' Double clicks go through the same handler, so they also open the drop-down or toggle the
        ' check box.
        PropertyGridView_CellMouseClick(sender, e)
    End Sub


End Class
End Namespace
