Namespace DiagramTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RequirementGroupDefinitionDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RequirementGroupDefinitionDialog))
        Me.ButtonTableLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.ListLabel = New System.Windows.Forms.Label()
        Me.GroupListBox = New System.Windows.Forms.ListBox()
        Me.NameLabel = New System.Windows.Forms.Label()
        Me.NameTextBox = New System.Windows.Forms.TextBox()
        Me.ColorLabel = New System.Windows.Forms.Label()
        Me.SetColorButton = New System.Windows.Forms.Button()
        Me.DeleteButton = New System.Windows.Forms.Button()
        Me.NewButton = New System.Windows.Forms.Button()
        Me.LoadSettingButton = New System.Windows.Forms.Button()
        Me.IdLabel = New System.Windows.Forms.Label()
        Me.IdTextBox = New System.Windows.Forms.TextBox()
        Me.ButtonTableLayout.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonTableLayout
        '
        resources.ApplyResources(Me.ButtonTableLayout, "TableLayoutPanel1")
        Me.ButtonTableLayout.Controls.Add(Me.OkButton, 0, 0)
        Me.ButtonTableLayout.Controls.Add(Me.CancelButton, 1, 0)
        Me.ButtonTableLayout.Name = "TableLayoutPanel1"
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
        'ListLabel
        '
        resources.ApplyResources(Me.ListLabel, "Label1")
        Me.ListLabel.Name = "Label1"
        '
        'GroupListBox
        '
        Me.GroupListBox.FormattingEnabled = True
        resources.ApplyResources(Me.GroupListBox, "ListBoxType")
        Me.GroupListBox.Name = "ListBoxType"
        '
        'NameLabel
        '
        resources.ApplyResources(Me.NameLabel, "Label2")
        Me.NameLabel.Name = "Label2"
        '
        'NameTextBox
        '
        resources.ApplyResources(Me.NameTextBox, "TextBoxName")
        Me.NameTextBox.Name = "TextBoxName"
        '
        'ColorLabel
        '
        resources.ApplyResources(Me.ColorLabel, "Label4")
        Me.ColorLabel.Name = "Label4"
        '
        'SetColorButton
        '
        resources.ApplyResources(Me.SetColorButton, "ButtonSetColor")
        Me.SetColorButton.Name = "ButtonSetColor"
        Me.SetColorButton.UseVisualStyleBackColor = True
        '
        'DeleteButton
        '
        resources.ApplyResources(Me.DeleteButton, "ButtonDelete")
        Me.DeleteButton.Name = "ButtonDelete"
        Me.DeleteButton.UseVisualStyleBackColor = True
        '
        'NewButton
        '
        resources.ApplyResources(Me.NewButton, "ButtonNew")
        Me.NewButton.Name = "ButtonNew"
        Me.NewButton.UseVisualStyleBackColor = True
        '
        'LoadSettingButton
        '
        resources.ApplyResources(Me.LoadSettingButton, "ButtonLoadSetting")
        Me.LoadSettingButton.Name = "ButtonLoadSetting"
        Me.LoadSettingButton.UseVisualStyleBackColor = True
        '
        'IdLabel
        '
        resources.ApplyResources(Me.IdLabel, "Label5")
        Me.IdLabel.Name = "Label5"
        '
        'IdTextBox
        '
        resources.ApplyResources(Me.IdTextBox, "TextBoxID")
        Me.IdTextBox.Name = "TextBoxID"
        '
        'RequirementGroupDefinitionDialog
        '
        Me.AcceptButton = Me.OkButton
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        MyBase.CancelButton = Me.CancelButton
        Me.Controls.Add(Me.IdTextBox)
        Me.Controls.Add(Me.IdLabel)
        Me.Controls.Add(Me.LoadSettingButton)
        Me.Controls.Add(Me.NewButton)
        Me.Controls.Add(Me.DeleteButton)
        Me.Controls.Add(Me.SetColorButton)
        Me.Controls.Add(Me.ColorLabel)
        Me.Controls.Add(Me.NameTextBox)
        Me.Controls.Add(Me.NameLabel)
        Me.Controls.Add(Me.GroupListBox)
        Me.Controls.Add(Me.ListLabel)
        Me.Controls.Add(Me.ButtonTableLayout)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RequirementGroupDefinitionDialog"
        Me.ShowInTaskbar = False
        Me.ButtonTableLayout.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonTableLayout As TableLayoutPanel
    Friend WithEvents OkButton As Button
    Friend Shadows WithEvents CancelButton As Button
    Friend WithEvents ListLabel As Label
    Friend WithEvents GroupListBox As ListBox
    Friend WithEvents NameLabel As Label
    Friend WithEvents NameTextBox As TextBox
    Friend WithEvents ColorLabel As Label
    Friend WithEvents SetColorButton As Button
    Friend WithEvents DeleteButton As Button
    Friend WithEvents NewButton As Button
    Friend WithEvents LoadSettingButton As Button
    Friend WithEvents IdLabel As Label
    Friend WithEvents IdTextBox As TextBox
End Class
End Namespace
