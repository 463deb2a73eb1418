Namespace DiagramTools
''' <summary>
''' Sets user attributes on every requirement and element selected in the current diagram. Each row
''' starts with the unchanged marker, and only the rows the user changed are written.
''' </summary>
Friend Class UpdateMultiPropertiesDialog
    Private _diagram As MellanexDiagram

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    Private Sub UpdateMultiPropertiesDialog_Load(sender As Object, e As EventArgs) Handles Me.Load
        AppState.WindowLayouts.RestorePosition(Me)
        _diagram = MellanexDiagram.FromCurrentDiagram()
        If _diagram.SelectedElements.Any(Function(selected) AppState.IsRequirementElement(selected)) Then
            Me.AttributeGrid.LoadRequirementProperties(Nothing)
        End If
        If _diagram.SelectedElements.Any(Function(selected) AppState.IsElementClass(selected)) Then
            Me.AttributeGrid.LoadElementProperties(Nothing)
        End If
        Me.Text = My.Resources.MenuUpdateProperties
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OkButton.Click
        _diagram.SaveDiagram()
        For Each selected As EA.Element In _diagram.SelectedElements
            If AppState.IsRequirementElement(selected) Then
                Dim requirement As New ElementWrapper(selected)
                ' As in RequirementDialog.BindElement: no base element, no update.
                If requirement.HasElements() = False Then Continue For
                If requirement.IsNfsrStereotype() Then requirement = New RequirementGroup(selected)
                Me.AttributeGrid.SaveUserValuesToElement(requirement)
                requirement.Save(False)
            ElseIf AppState.IsElementClass(selected) Then
                Dim source As New ElementEditor(selected)
                Me.AttributeGrid.SaveUserValuesToSource(source)
                source.Save()
            End If
        Next
        Dialogs.ShowInfo(My.Resources.MsgCompleteUpdate)
        _diagram.ReloadDiagram()
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub UpdateMultiPropertiesDialog_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        AppState.WindowLayouts.SavePosition(Me)
    End Sub
End Class
End Namespace
