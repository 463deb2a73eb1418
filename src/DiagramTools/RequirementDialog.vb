' Edits one requirement element through an ElementWrapper held in _Adapter. BindElement has to run
' before the form loads, because Load, UpdateData and the reference button all read that wrapper.
' Load copies the wrapper's values into the text boxes, the type list and the attribute grid rows.
' OK writes them back through UpdateData and closes only when that succeeds. An edit to the ASIL
' cell rebuilds the after-decomposition row's choices, and the reference button opens a diagram
' that holds the base instance.
Imports EA

Namespace DiagramTools
Friend Class RequirementDialog
    Private _Adapter As ElementWrapper

    ''' <summary>
    ''' Returns False when the wrapper has no elements. Safety goals keep the plain ElementWrapper,
    ''' and NFSR-stereotyped elements are wrapped again as a RequirementGroup.
    ''' </summary>
    Public Function BindElement(ByRef eaReq As Element) As Boolean
        _Adapter = New ElementWrapper(eaReq)
        If _Adapter.HasElements() = False Then Return False
        If _Adapter.IsSafetyGoal() Then
            Return True
        End If
        If _Adapter.IsNfsrStereotype() Then _Adapter = New RequirementGroup(eaReq)
        Return True
    End Function
    Private Sub OkButton_Click(sender As Object, e As EventArgs) Handles OkButton.Click
        ' When UpdateData fails, the dialog stays open with no DialogResult set, so the user can
        ' correct the input.
        If (Me.UpdateData() = False) Then
            Return
        End If

        DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub RequirementDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AppState.WindowLayouts.RestorePosition(Me)

        NameTextBox.Text = _Adapter.Name
        AliasTextBox.Text = _Adapter.Alias
        IdTextBox.Text = _Adapter.Id
        NotesTextBox.Text = _Adapter.Notes
        Me.Text = $"{_Adapter.DisplayTypeName}: {_Adapter.Name}"
        ' With no elements, every control in the form's Controls collection is disabled and no
        ' grid rows or type items are loaded.
        If Not (_Adapter.HasElements()) Then
            For Each ctrl As Control In Controls
                ctrl.Enabled = False
            Next
        Else
            ' The ASIL row is read-only only when ASIL inheritance (InheritAsil) is on and a
            ' non-goal element has a nesting connector.
            Dim showOnTop As Boolean = True
            If (AppState.Project.InheritAsil) Then
                If (Not _Adapter.IsSafetyGoal() AndAlso _Adapter.HasNestingConnector()) Then
                    showOnTop = False
                End If
            End If
            ' The rating's Level fills the ASIL row and its Source fills the after-decomposition
            ' row. UpdateData reads both rows back into one rating.
            Dim rating As AsilRating = _Adapter.Asil
            AttributeGrid.AddSystemProperty("ASIL", rating.Level, "undefined", AsilRating.DefaultLabel(), showOnTop, -1)
            ' With IsInstanceModel, the row appears only for linked elements; otherwise it appears
            ' for every non-NFSR element.
            If (AppState.Project.IsInstanceModel) Then
                If (_Adapter.IsLinkedToOtherElement() And Not _Adapter.IsNfsrStereotype()) Then
                    AttributeGrid.AddSystemProperty(My.Resources.StringAfterDecomp, rating.Source, "undefined", AsilRating.DefaultLabel(), True, -1)
                End If
            Else
                If (Not _Adapter.IsNfsrStereotype()) Then
                    AttributeGrid.AddSystemProperty(My.Resources.StringAfterDecomp, rating.Source, "undefined", AsilRating.DefaultLabel(), True, -1)
                End If
            End If
            ' This has to follow both AddSystemProperty calls, since it reads both rows by name.
            ' It returns early when the after-decomposition value is empty.
            RefreshAfterDecompRow()
            ' A safety goal has no "after decomposition" row; it is removed once the rows exist.
            If _Adapter.IsSafetyGoal() Then AttributeGrid.RemoveRow(My.Resources.StringAfterDecomp)
            ' The button is shown for any non-empty BaseInstance but is enabled only at exactly 38
            ' characters, the same check ReferenceButton_Click repeats.
            If _Adapter.BaseInstance <> "" Then ReferenceButton.Visible = True
            If _Adapter.BaseInstance = "" Or Not (_Adapter.BaseInstance.Length = 38) Then ReferenceButton.Enabled = False
            Dim typeList As String
            If (_Adapter.IsNfsrStereotype()) Then
                If (AppState.Project.ShowDisplayName) Then
                    typeList = My.Resources.TypeNfsr
                Else
                    typeList = "NFSR"
                End If
            ElseIf AppState.Project.ShowDisplayName Then
                typeList = AppState.Project.SrTypes.GetDisplayNames()
            Else
                typeList = AppState.Project.SrTypes.GetKeys()
            End If

            ' typeList is a semicolon-separated string, and empty entries are skipped, so a
            ' trailing semicolon adds no blank item.
            For Each item As String In typeList.Split(";"c)
                If item <> "" Then
                    TypeComboBox.Items.Add(item)
                End If
            Next

            TypeComboBox.Text = _Adapter.DisplayTypeName

            AttributeGrid.AddSystemProperty(My.Resources.StringNotAllocated, _Adapter.Isolated, "false", "boolean", True, -1)
            ' The stored mark is passed through AppState.MapDisplayText for display, and
            ' UpdateData maps the grid text back the same way.
            AttributeGrid.AddSystemProperty(My.Resources.StringMark, AppState.MapDisplayText(_Adapter.Mark), My.Resources.StringNone, $"{My.Resources.StringNone},{My.Resources.StringCheck},{My.Resources.StringCross}", True, -1)
            AttributeGrid.LoadRequirementProperties(_Adapter)
        End If
    End Sub

    Private Function UpdateData() As Boolean
        ' The input is rejected only when both ID and name are blank after trimming, so either one
        ' alone is enough.
        If IdTextBox.Text.Trim().Length = 0 And NameTextBox.Text.Trim().Length = 0 Then
            Dialogs.ShowWarning(My.Resources.ErrorEmptyNameAndId)
            Return False
        End If
        _Adapter.Id = (IdTextBox.Text.Trim)
        _Adapter.Notes = NotesTextBox.Text
        ' IsIdAvailable runs after the new Id is assigned, so it checks the trimmed text from the
        ' box.
        If Not (_Adapter.IsIdAvailable()) Then Return False
        _Adapter.Name = NameTextBox.Text
        _Adapter.Alias = AliasTextBox.Text
        _Adapter.Stereotype = TypeComboBox.Text
        ' Lower-casing keeps the stored flag in the same form as its "false" default.
        _Adapter.Isolated = AttributeGrid.GetValue(My.Resources.StringNotAllocated).ToLower
        _Adapter.Mark = AppState.MapDisplayText(AttributeGrid.GetValue(My.Resources.StringMark))

        AttributeGrid.SaveUserValuesToElement(_Adapter)
        Dim value As AsilRating
        ' For example, ASIL "C" with after-decomposition "B" gives New AsilRating("B", "C"). An
        ' "undefined" after-decomposition value gives New AsilRating("C", "undefined").
        If AttributeGrid.GetValue(My.Resources.StringAfterDecomp) = "undefined" Then
            value = New AsilRating(AttributeGrid.GetValue("ASIL"), "undefined")
        Else
            value = New AsilRating(AttributeGrid.GetValue(My.Resources.StringAfterDecomp), AttributeGrid.GetValue("ASIL"))
        End If
        _Adapter.Asil.CopyFrom(value)
        _Adapter.Save(False)
        Return True
    End Function
    ''' <summary>
    ''' The row is removed and added again at the index RemoveRow returned, so its position in the
    ''' grid is kept.
    ''' </summary>
    Private Sub RefreshAfterDecompRow()
        If AttributeGrid.GetValue(My.Resources.StringAfterDecomp) = "" Then Return
        Dim asil As String = AttributeGrid.GetValue("ASIL")
        Dim afterDecomp As String = AttributeGrid.GetValue(My.Resources.StringAfterDecomp)
        Dim index As Integer = AttributeGrid.RemoveRow(My.Resources.StringAfterDecomp)

        If asil = "undefined" Or asil = "QM" Then
            ' It is added with the same False flag that Load uses for a read-only ASIL row, fixed
            ' at "undefined" with no choices.
            AttributeGrid.AddSystemProperty(My.Resources.StringAfterDecomp, "undefined", "", "", False, index)
        Else
            Dim choices As New UniqueStringList From {"undefined"}
            Dim rating As New AsilRating(asil, "undefined")
            ' The choices are "undefined" plus one entry for each level from 0 up to the current
            ' ASIL's ToNumber value, so a value of 2 offers levels 0, 1 and 2.
            For level As Integer = 0 To rating.ToNumber()
                Dim levelRating As New AsilRating(level)
                choices.Add(levelRating.ToString())
            Next
            ' A previous selection above the new ASIL is no longer offered, so it falls back to
            ' "undefined".
            If Not choices.Contains(afterDecomp) Then afterDecomp = "undefined"
            AttributeGrid.AddSystemProperty(My.Resources.StringAfterDecomp, afterDecomp, "undefined", choices.ToString(), True, index)
        End If
    End Sub

    Private Sub Window_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        NameTextBox.SelectAll()
        NameTextBox.Focus()
    End Sub

    Private Sub RequirementDialog_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' This runs on every close path, including the reference jump.
        AppState.WindowLayouts.SavePosition(Me)
    End Sub

    Private Sub ReferenceButton_Click(sender As Object, e As EventArgs) Handles ReferenceButton.Click
        Dim reference As String = _Adapter.BaseInstance
        If reference = "" Or Not (reference.Length = 38) Then Return
        ' Single quotes are doubled before the reference goes into the SQL literal, and the
        ' descending order puts the highest Diagram_ID first.
        Dim script As String = String.Format("SELECT d.Diagram_ID FROM t_diagramobjects d, t_object o WHERE d.Object_ID = o.Object_ID AND o.ea_guid = '{0}' ORDER BY d.Diagram_ID DESC", reference.Replace("'", "''"))
        Dim result As New QueryResult(script)
        If result.IsEmpty() Then Return
        Dim diagram As New MellanexDiagram(result.GetValue("Row,Diagram_ID"))
        diagram.OpenDiagram()
        Dim elem As Element = AppState.Repository.GetElementByGuid(reference)
        diagram.RemoveSelectionAndFind(elem.ElementID)
        ' The dialog closes with Cancel, so nothing edited in it is saved.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub AttributeGrid_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles AttributeGrid.CellValueChanged
        If AttributeGrid.CurrentRow Is Nothing Then Return
        ' Only edits to the ASIL row trigger the rebuild, since the after-decomposition choices
        ' depend only on that value.
        If AttributeGrid.CurrentRow.Cells(0).Value <> "ASIL" Then Return
        RefreshAfterDecompRow()
    End Sub
End Class
End Namespace
