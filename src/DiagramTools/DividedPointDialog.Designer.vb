Namespace DiagramTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DividedPointDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DividedPointDialog))
        Me.ButtonsLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.TypeLabel = New System.Windows.Forms.Label()
        Me.TypeCombo = New System.Windows.Forms.ComboBox()
        Me.DeleteButton = New System.Windows.Forms.Button()
        Me.ButtonsLayout.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonsLayout
        '
        resources.ApplyResources(Me.ButtonsLayout, "TableLayoutPanel1")
        Me.ButtonsLayout.Controls.Add(Me.OkButton, 0, 0)
        Me.ButtonsLayout.Controls.Add(Me.CancelButton, 1, 0)
        Me.ButtonsLayout.Name = "TableLayoutPanel1"
        '
        'OkButton
        '
        resources.ApplyResources(Me.OkButton, "OK_Button")
        Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OkButton.Name = "OK_Button"
        '
        'CancelButton
        '
        resources.ApplyResources(Me.CancelButton, "Cancel_Button")
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Name = "Cancel_Button"
        '
        'TypeLabel
        '
        resources.ApplyResources(Me.TypeLabel, "Label1")
        Me.TypeLabel.Name = "Label1"
        '
        'TypeCombo
        '
        resources.ApplyResources(Me.TypeCombo, "ComboBoxType")
        Me.TypeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TypeCombo.FormattingEnabled = True
        Me.TypeCombo.Items.AddRange(New Object() {resources.GetString("ComboBoxType.Items"), resources.GetString("ComboBoxType.Items1")})
        Me.TypeCombo.Name = "ComboBoxType"
        '
        'DeleteButton
        '
        resources.ApplyResources(Me.DeleteButton, "ButtonDelete")
        Me.DeleteButton.Name = "ButtonDelete"
        Me.DeleteButton.UseVisualStyleBackColor = True
        '
        'DividedPointDialog
        '
        Me.AcceptButton = Me.OkButton
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        MyBase.CancelButton = Me.CancelButton
        Me.Controls.Add(Me.DeleteButton)
        Me.Controls.Add(Me.TypeCombo)
        Me.Controls.Add(Me.TypeLabel)
        Me.Controls.Add(Me.ButtonsLayout)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DividedPointDialog"
        Me.ShowInTaskbar = False
        Me.ButtonsLayout.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonsLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents TypeLabel As System.Windows.Forms.Label
    Friend WithEvents TypeCombo As System.Windows.Forms.ComboBox
    Friend WithEvents DeleteButton As System.Windows.Forms.Button

End Class
End Namespace
