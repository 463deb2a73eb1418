Namespace DiagramTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DecompositionDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DecompositionDialog))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBoxNFSRName = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ComboBoxRule = New System.Windows.Forms.ComboBox()
        Me.ListBoxGroup2 = New System.Windows.Forms.ListBox()
        Me.LabelDecomposition = New System.Windows.Forms.Label()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ListBoxGroup1 = New System.Windows.Forms.ListBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        resources.ApplyResources(Me.TableLayoutPanel1, "TableLayoutPanel1")
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        '
        'OK_Button
        '
        resources.ApplyResources(Me.OK_Button, "OK_Button")
        Me.OK_Button.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OK_Button.Name = "OK_Button"
        '
        'Cancel_Button
        '
        resources.ApplyResources(Me.Cancel_Button, "Cancel_Button")
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Name = "Cancel_Button"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'TextBoxNFSRName
        '
        resources.ApplyResources(Me.TextBoxNFSRName, "TextBoxNFSRName")
        Me.TextBoxNFSRName.Name = "TextBoxNFSRName"
        Me.TextBoxNFSRName.ReadOnly = True
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'ComboBoxRule
        '
        resources.ApplyResources(Me.ComboBoxRule, "ComboBoxRule")
        Me.ComboBoxRule.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxRule.FormattingEnabled = True
        Me.ComboBoxRule.Items.AddRange(New Object() {resources.GetString("ComboBoxRule.Items"), resources.GetString("ComboBoxRule.Items1"), resources.GetString("ComboBoxRule.Items2"), resources.GetString("ComboBoxRule.Items3"), resources.GetString("ComboBoxRule.Items4"), resources.GetString("ComboBoxRule.Items5"), resources.GetString("ComboBoxRule.Items6"), resources.GetString("ComboBoxRule.Items7"), resources.GetString("ComboBoxRule.Items8"), resources.GetString("ComboBoxRule.Items9"), resources.GetString("ComboBoxRule.Items10"), resources.GetString("ComboBoxRule.Items11"), resources.GetString("ComboBoxRule.Items12"), resources.GetString("ComboBoxRule.Items13")})
        Me.ComboBoxRule.Name = "ComboBoxRule"
        '
        'ListBoxGroup2
        '
        resources.ApplyResources(Me.ListBoxGroup2, "ListBoxGroup2")
        Me.ListBoxGroup2.FormattingEnabled = True
        Me.ListBoxGroup2.Name = "ListBoxGroup2"
        Me.ListBoxGroup2.SelectionMode = System.Windows.Forms.SelectionMode.None
        '
        'LabelDecomposition
        '
        resources.ApplyResources(Me.LabelDecomposition, "LabelDecomposition")
        Me.LabelDecomposition.Name = "LabelDecomposition"
        '
        'TableLayoutPanel2
        '
        resources.ApplyResources(Me.TableLayoutPanel2, "TableLayoutPanel2")
        Me.TableLayoutPanel2.Controls.Add(Me.Label2, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Label4, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.ListBoxGroup2, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.ListBoxGroup1, 1, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'ListBoxGroup1
        '
        resources.ApplyResources(Me.ListBoxGroup1, "ListBoxGroup1")
        Me.ListBoxGroup1.FormattingEnabled = True
        Me.ListBoxGroup1.Name = "ListBoxGroup1"
        Me.ListBoxGroup1.SelectionMode = System.Windows.Forms.SelectionMode.None
        '
        'DecompositionDialog
        '
        Me.AcceptButton = Me.OK_Button
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.Controls.Add(Me.TableLayoutPanel2)
        Me.Controls.Add(Me.LabelDecomposition)
        Me.Controls.Add(Me.ComboBoxRule)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TextBoxNFSRName)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DecompositionDialog"
        Me.ShowInTaskbar = False
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBoxNFSRName As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxRule As System.Windows.Forms.ComboBox
    Friend WithEvents ListBoxGroup2 As System.Windows.Forms.ListBox
    Friend WithEvents LabelDecomposition As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ListBoxGroup1 As System.Windows.Forms.ListBox

End Class
End Namespace
