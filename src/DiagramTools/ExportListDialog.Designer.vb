Namespace DiagramTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExportListDialog
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ExportListDialog))
    Me.ButtonLayout = New System.Windows.Forms.TableLayoutPanel()
    Me.OkButton = New System.Windows.Forms.Button()
    Me.CancelButton = New System.Windows.Forms.Button()
    Me.TargetComboBox = New System.Windows.Forms.ComboBox()
    Me.TargetLabel = New System.Windows.Forms.Label()
    Me.TypeLabel = New System.Windows.Forms.Label()
    Me.RequirementTypeBox = New System.Windows.Forms.ComboBox()
    Me.RequirementLabel = New System.Windows.Forms.Label()
    Me.SecondRequirementBox = New System.Windows.Forms.ComboBox()
    Me.ButtonLayout.SuspendLayout()
    Me.SuspendLayout()
    '
    'ButtonLayout
    '
    resources.ApplyResources(Me.ButtonLayout, "TableLayoutPanel1")
    Me.ButtonLayout.Controls.Add(Me.OkButton, 0, 0)
    Me.ButtonLayout.Controls.Add(Me.CancelButton, 1, 0)
    Me.ButtonLayout.Name = "TableLayoutPanel1"
    '
    'OkButton
    '
    resources.ApplyResources(Me.OkButton, "OK_Button")
    Me.OkButton.Name = "OK_Button"
    '
    'CancelButton
    '
    resources.ApplyResources(Me.CancelButton, "Cancel_Button")
    Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.CancelButton.Name = "Cancel_Button"
    '
    'TargetComboBox
    '
    Me.TargetComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.TargetComboBox.FormattingEnabled = True
    Me.TargetComboBox.Items.AddRange(New Object() {resources.GetString("ComboBoxTarget.Items"), resources.GetString("ComboBoxTarget.Items1"), resources.GetString("ComboBoxTarget.Items2"), resources.GetString("ComboBoxTarget.Items3"), resources.GetString("ComboBoxTarget.Items4"), resources.GetString("ComboBoxTarget.Items5")})
    resources.ApplyResources(Me.TargetComboBox, "ComboBoxTarget")
    Me.TargetComboBox.Name = "ComboBoxTarget"
    '
    'TargetLabel
    '
    resources.ApplyResources(Me.TargetLabel, "Label1")
    Me.TargetLabel.Name = "Label1"
    '
    'TypeLabel
    '
    resources.ApplyResources(Me.TypeLabel, "Label2")
    Me.TypeLabel.Name = "Label2"
    '
    'RequirementTypeBox
    '
    Me.RequirementTypeBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    resources.ApplyResources(Me.RequirementTypeBox, "ComboBoxReqType")
    Me.RequirementTypeBox.FormattingEnabled = True
    Me.RequirementTypeBox.Name = "ComboBoxReqType"
    '
    'RequirementLabel
    '
    resources.ApplyResources(Me.RequirementLabel, "Label3")
    Me.RequirementLabel.Name = "Label3"
    '
    'SecondRequirementBox
    '
    Me.SecondRequirementBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    resources.ApplyResources(Me.SecondRequirementBox, "ComboBoxReqType2")
    Me.SecondRequirementBox.FormattingEnabled = True
    Me.SecondRequirementBox.Name = "ComboBoxReqType2"
    '
    'ExportListDialog
    '
    Me.AcceptButton = Me.OkButton
    resources.ApplyResources(Me, "$this")
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    MyBase.CancelButton = Me.CancelButton
    Me.Controls.Add(Me.SecondRequirementBox)
    Me.Controls.Add(Me.RequirementLabel)
    Me.Controls.Add(Me.RequirementTypeBox)
    Me.Controls.Add(Me.TypeLabel)
    Me.Controls.Add(Me.TargetLabel)
    Me.Controls.Add(Me.TargetComboBox)
    Me.Controls.Add(Me.ButtonLayout)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "ExportListDialog"
    Me.ShowInTaskbar = False
    Me.ButtonLayout.ResumeLayout(False)
    Me.ResumeLayout(False)
    Me.PerformLayout()

End Sub
    Friend WithEvents ButtonLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents TargetComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents TargetLabel As System.Windows.Forms.Label
    Friend WithEvents TypeLabel As System.Windows.Forms.Label
    Friend WithEvents RequirementTypeBox As System.Windows.Forms.ComboBox
    Friend WithEvents RequirementLabel As System.Windows.Forms.Label
    Friend WithEvents SecondRequirementBox As System.Windows.Forms.ComboBox

End Class
End Namespace
