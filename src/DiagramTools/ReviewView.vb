' A review panel that filters diagram objects, switches checker mode and runs actions on the
' current diagram. The filter controls pass their kind checkboxes and search term to
' AppState.Selection. The checker checkbox resets the filter, disables the filter controls and
' copies its state into AppState.CheckerMode. Each action button first calls LoadTargetDiagram,
' which rebinds TargetDiagram and stops with a warning unless IsMellanexDiagram is true.
' UpdateStatus copies checker mode into the checkbox and enables or disables the panel's controls.
Namespace DiagramTools
<System.Runtime.InteropServices.ProgId("MELLANEX.ReviewView")>
Public Class ReviewView
    ''' <summary>
    ''' Reassigned on every action click rather than kept between clicks, and set to Nothing when a
    ''' load fails.
    ''' </summary>
    Private TargetDiagram As MellanexDiagram

    Public Sub UpdateStatus(enable As Boolean)
        ' Assigning Checked raises CheckedChanged only when the value differs, which also resets
        ' the filter and writes the same value back to AppState.CheckerMode.
        CheckBoxChecker.Checked = AppState.CheckerMode

        If Not enable Then
            ChangeEnableStatus(False)
        Else
            ChangeEnableStatus(True)
            ' Only the enabling path shows the add-in window, titled from the resource string.
            AppState.Repository.ShowAddinWindow(My.Resources.TitleReviewView)
        End If
    End Sub
#Region "Filter"
    Private Sub ButtonApply_Click(sender As Object, e As EventArgs) Handles ButtonApply.Click
        ApplyFilter()
    End Sub

    Private Sub ApplyFilter()
        ' The five flags go in the order SR, Element, ReqGroup, Note, Other, followed by the raw
        ' search text, which may be empty.
        AppState.Selection.SelectDiagramObjects(CheckBoxSR.Checked, CheckBoxElement.Checked, CheckBoxReqGroup.Checked, CheckBoxNote.Checked, CheckBoxOther.Checked, TextBoxSearchTerm.Text)
    End Sub

    Private Sub ButtonCheckAll_Click(sender As Object, e As EventArgs) Handles ButtonCheckAll.Click
        ChangeStatusCheckboxes(True)
    End Sub

    Private Sub ButtonUncheckAll_Click(sender As Object, e As EventArgs) Handles ButtonUncheckAll.Click
        ChangeStatusCheckboxes(False)
    End Sub

    Private Sub ChangeStatusCheckboxes(checked As Boolean)
        ' Only direct children of GroupBoxTarget are visited, so a checkbox inside a nested
        ' container keeps its value.
        For Each item As Control In GroupBoxTarget.Controls
            If TypeOf item Is CheckBox Then
                Dim c = DirectCast(item, CheckBox)
                c.Checked = checked
            End If
        Next
    End Sub

    Private Sub TextBoxSearchTerm_KeyUp(sender As Object, e As KeyEventArgs) Handles TextBoxSearchTerm.KeyUp
        ' KeyData holds the modifiers too, so Shift+Enter or Ctrl+Enter does not apply the filter.
        If e.KeyData = Keys.Enter Then
            ApplyFilter()
        End If
    End Sub

    Private Sub ButtonReset_Click(sender As Object, e As EventArgs) Handles ButtonReset.Click
        ' Without a selection, nothing is reset, including the checkboxes and the search text.
        If AppState.Selection Is Nothing Then Return

        ' The selection's filter is cleared first, and the controls are then set to match it:
        ' every kind ticked and no search term.
        AppState.Selection.ResetFilter()

        For Each item As Control In GroupBoxTarget.Controls
            If TypeOf item Is CheckBox Then
                Dim c = DirectCast(item, CheckBox)
                c.Checked = True
            End If
        Next

        TextBoxSearchTerm.Text = ""
    End Sub
#End Region

#Region "Checker"
    Private Sub CheckBoxChecker_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxChecker.CheckedChanged
        ' The filter is reset before its controls are disabled, so checker mode starts with all
        ' kinds ticked and an empty search term. If AppState.Selection is Nothing, the reset returns
        ' early and the controls keep their values.
        ButtonReset_Click(sender, e)

        SetCheckingstatus(CheckBoxChecker.Checked)
    End Sub

    Private Sub SetCheckingstatus(status As Boolean)
        ' Turning checker mode on disables the filter controls, and turning it off enables them
        ' again; AppState is written last.
        GroupBoxTarget.Enabled = Not status
        GroupBoxCondition.Enabled = Not status

        ButtonApply.Enabled = Not status
        ButtonReset.Enabled = Not status

        AppState.CheckerMode = status
    End Sub

    Public Sub ChangeEnableStatus(state As Boolean)
        ' Goes through the view's top-level controls only; children of the group boxes follow
        ' their container's Enabled state.
        For Each item As Control In Me.Controls
            item.Enabled = state
        Next

    End Sub

#End Region

#Region "Function Button"
    Private Sub ButtonSelectElement_Click(sender As Object, e As EventArgs) Handles ButtonSelectElement.Click
        If LoadTargetDiagram() Then TargetDiagram.CheckDiagram(True)
    End Sub

    Private Sub ButtonShowID_Click(sender As Object, e As EventArgs) Handles ButtonShowID.Click
        If LoadTargetDiagram() Then TargetDiagram.SetDiagramOption("ShowID", AppState.Project.ShowReqId)
    End Sub

    Private Sub ButtonShowType_Click(sender As Object, e As EventArgs) Handles ButtonShowType.Click
        If LoadTargetDiagram() Then TargetDiagram.SetDiagramOption("ShowType", AppState.Project.ShowReqType)
    End Sub

    Private Sub ButtonShowDescription_Click(sender As Object, e As EventArgs) Handles ButtonShowDescription.Click
        If LoadTargetDiagram() Then TargetDiagram.SetDiagramOption("ShowNotes", AppState.Project.ShowReqDescription)
    End Sub

    Private Sub ButtonAutoLayout_Click(sender As Object, e As EventArgs) Handles ButtonAutoLayout.Click
        If LoadTargetDiagram() Then TargetDiagram.AutoLayout(True)
    End Sub

    Private Sub ButtonAddDiagram_Click(sender As Object, e As EventArgs) Handles ButtonAddDiagram.Click
        If LoadTargetDiagram() Then TargetDiagram.MergeDiagram()
    End Sub
#End Region

#Region "Update Properties Button"
    Private Sub UpdatePropertiesButton_Click(sender As Object, e As EventArgs) Handles ButtonUpdateProperties.Click
        If LoadTargetDiagram() Then
            ' Warns and opens no dialog when nothing is selected in the diagram.
            If Not TargetDiagram.HasSelectedObjects() Then
                Dialogs.ShowWarning(My.Resources.ErrorNotSelectInDiagram)
            Else
                ' Using disposes the dialog once the modal ShowDialog returns; a new ProcessWindow
                ' is passed as its owner.
                Using dialog = New UpdateMultiPropertiesDialog()
                    dialog.ShowDialog(New ProcessWindow)
                End Using
            End If
        End If
    End Sub
#End Region

#Region "UtilFuncs"

    Private Function LoadTargetDiagram() As Boolean
        ' Runs again on each click, so every action works on whichever diagram is current at that
        ' moment.
        TargetDiagram = MellanexDiagram.FromCurrentDiagram()
        If Not TargetDiagram.IsMellanexDiagram() Then
            Dialogs.ShowWarning(My.Resources.MsgOpenTargetDiagram)
            ' Cleared so that a rejected diagram is not left in TargetDiagram.
            TargetDiagram = Nothing
            Return False
        Else
            Return True
        End If
    End Function


    Private Sub ButtonAddDividedPoint_Click(sender As Object, e As EventArgs) Handles ButtonAddDividedPoint.Click
        If LoadTargetDiagram() Then TargetDiagram.ProcessSelection()
    End Sub

#End Region

End Class
End Namespace
