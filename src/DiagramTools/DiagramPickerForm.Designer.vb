Namespace DiagramTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DiagramPickerForm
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DiagramPickerForm))
        Me.ButtonsLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.TreeViewDiagram = New System.Windows.Forms.TreeView()
        Me.IconList = New System.Windows.Forms.ImageList(Me.components)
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
        'TreeViewDiagram
        '
        resources.ApplyResources(Me.TreeViewDiagram, "TreeViewDiagram")
        Me.TreeViewDiagram.CausesValidation = False
        Me.TreeViewDiagram.HideSelection = False
        Me.TreeViewDiagram.ImageList = Me.IconList
        Me.TreeViewDiagram.ItemHeight = 21
        Me.TreeViewDiagram.Name = "TreeViewDiagram"
        '
        'IconList
        '
        Me.IconList.ImageStream = CType(resources.GetObject("MyImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IconList.TransparentColor = System.Drawing.Color.Transparent
        Me.IconList.Images.SetKeyName(0, "Package")
        Me.IconList.Images.SetKeyName(1, "ClassDiagram")
        Me.IconList.Images.SetKeyName(2, "ReqDiagram")
        '
        'DiagramPicker
        '
        Me.AcceptButton = Me.OkButton
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoValidate = System.Windows.Forms.AutoValidate.EnablePreventFocusChange
        MyBase.CancelButton = Me.CancelButton
        Me.Controls.Add(Me.TreeViewDiagram)
        Me.Controls.Add(Me.ButtonsLayout)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DiagramPicker"
        Me.ShowInTaskbar = False
        Me.ButtonsLayout.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ButtonsLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents TreeViewDiagram As System.Windows.Forms.TreeView
    Friend WithEvents IconList As System.Windows.Forms.ImageList

End Class
End Namespace
