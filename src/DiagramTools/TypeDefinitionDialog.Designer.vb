Namespace DiagramTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TypeDefinitionDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TypeDefinitionDialog))
        Me.LayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TypeListBox = New System.Windows.Forms.ListBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.NameTextBox = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.DisplayNameTextBox = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.SetColorButton = New System.Windows.Forms.Button()
        Me.DeleteButton = New System.Windows.Forms.Button()
        Me.NewButton = New System.Windows.Forms.Button()
        Me.LoadSettingButton = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.IdTextBox = New System.Windows.Forms.TextBox()
        Me.LayoutPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'LayoutPanel
        '
        resources.ApplyResources(Me.LayoutPanel, "TableLayoutPanel1")
        Me.LayoutPanel.Controls.Add(Me.OkButton, 0, 0)
        Me.LayoutPanel.Controls.Add(Me.CancelButton, 1, 0)
        Me.LayoutPanel.Name = "TableLayoutPanel1"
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
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'TypeListBox
        '
        Me.TypeListBox.FormattingEnabled = True
        resources.ApplyResources(Me.TypeListBox, "ListBoxType")
        Me.TypeListBox.Name = "ListBoxType"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'NameTextBox
        '
        resources.ApplyResources(Me.NameTextBox, "TextBoxName")
        Me.NameTextBox.Name = "TextBoxName"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'DisplayNameTextBox
        '
        resources.ApplyResources(Me.DisplayNameTextBox, "TextBoxDisplayName")
        Me.DisplayNameTextBox.Name = "TextBoxDisplayName"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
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
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'IdTextBox
        '
        resources.ApplyResources(Me.IdTextBox, "TextBoxID")
        Me.IdTextBox.Name = "TextBoxID"
        '
        'TypeDefinitionDialog
        '
        Me.AcceptButton = Me.OkButton
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        MyBase.CancelButton = Me.CancelButton
        Me.Controls.Add(Me.IdTextBox)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.LoadSettingButton)
        Me.Controls.Add(Me.NewButton)
        Me.Controls.Add(Me.DeleteButton)
        Me.Controls.Add(Me.SetColorButton)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.DisplayNameTextBox)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.NameTextBox)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TypeListBox)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.LayoutPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "TypeDefinitionDialog"
        Me.ShowInTaskbar = False
        Me.LayoutPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LayoutPanel As Global.System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OkButton As Global.System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As Global.System.Windows.Forms.Button
    Friend WithEvents Label1 As Global.System.Windows.Forms.Label
    Friend WithEvents TypeListBox As Global.System.Windows.Forms.ListBox
    Friend WithEvents Label2 As Global.System.Windows.Forms.Label
    Friend WithEvents NameTextBox As Global.System.Windows.Forms.TextBox
    Friend WithEvents Label3 As Global.System.Windows.Forms.Label
    Friend WithEvents DisplayNameTextBox As Global.System.Windows.Forms.TextBox
    Friend WithEvents Label4 As Global.System.Windows.Forms.Label
    Friend WithEvents SetColorButton As Global.System.Windows.Forms.Button
    Friend WithEvents DeleteButton As Global.System.Windows.Forms.Button
    Friend WithEvents NewButton As Global.System.Windows.Forms.Button
    Friend WithEvents LoadSettingButton As Global.System.Windows.Forms.Button
    Friend WithEvents Label5 As Global.System.Windows.Forms.Label
    Friend WithEvents IdTextBox As Global.System.Windows.Forms.TextBox

End Class
End Namespace
