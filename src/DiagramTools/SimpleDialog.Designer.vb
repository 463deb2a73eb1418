Namespace DiagramTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SimpleDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SimpleDialog))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBoxName = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextBoxNote = New System.Windows.Forms.TextBox()
        Me.LabelSubtype = New System.Windows.Forms.Label()
        Me.ComboBoxSubType = New System.Windows.Forms.ComboBox()
        Me.ButtonShowSameItem = New System.Windows.Forms.Button()
        Me.ButtonAddDividedPoint = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextBoxAlias = New System.Windows.Forms.TextBox()
        Me.TextBoxId = New System.Windows.Forms.TextBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        resources.ApplyResources(Me.TableLayoutPanel1, "TableLayoutPanel1")
        Me.TableLayoutPanel1.Controls.Add(Me.OkButton, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.CancelButton, 1, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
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
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'TextBoxName
        '
        resources.ApplyResources(Me.TextBoxName, "TextBoxName")
        Me.TextBoxName.Name = "TextBoxName"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'TextBoxNote
        '
        Me.TextBoxNote.AcceptsReturn = True
        resources.ApplyResources(Me.TextBoxNote, "TextBoxNote")
        Me.TextBoxNote.Name = "TextBoxNote"
        '
        'LabelSubtype
        '
        resources.ApplyResources(Me.LabelSubtype, "LabelSubtype")
        Me.LabelSubtype.Name = "LabelSubtype"
        '
        'ComboBoxSubType
        '
        resources.ApplyResources(Me.ComboBoxSubType, "ComboBoxSubType")
        Me.ComboBoxSubType.FormattingEnabled = True
        Me.ComboBoxSubType.Name = "ComboBoxSubType"
        '
        'ButtonShowSameItem
        '
        resources.ApplyResources(Me.ButtonShowSameItem, "ButtonShowSameItem")
        Me.ButtonShowSameItem.Name = "ButtonShowSameItem"
        Me.ButtonShowSameItem.UseVisualStyleBackColor = True
        '
        'ButtonAddDividedPoint
        '
        resources.ApplyResources(Me.ButtonAddDividedPoint, "ButtonAddDividedPoint")
        Me.ButtonAddDividedPoint.Name = "ButtonAddDividedPoint"
        Me.ButtonAddDividedPoint.UseVisualStyleBackColor = True
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'TextBoxAlias
        '
        resources.ApplyResources(Me.TextBoxAlias, "TextBoxAlias")
        Me.TextBoxAlias.Name = "TextBoxAlias"
        '
        'TextBoxId
        '
        resources.ApplyResources(Me.TextBoxId, "TextBoxID")
        Me.TextBoxId.Name = "TextBoxID"
        '
        'SimpleDialog
        '
        Me.AcceptButton = Me.OkButton
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        MyBase.CancelButton = Me.CancelButton
        Me.Controls.Add(Me.TextBoxId)
        Me.Controls.Add(Me.TextBoxAlias)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.ButtonAddDividedPoint)
        Me.Controls.Add(Me.ButtonShowSameItem)
        Me.Controls.Add(Me.ComboBoxSubType)
        Me.Controls.Add(Me.LabelSubtype)
        Me.Controls.Add(Me.TextBoxNote)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TextBoxName)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SimpleDialog"
        Me.ShowInTaskbar = False
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents OkButton As Button
    Friend Shadows WithEvents CancelButton As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents TextBoxName As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents TextBoxNote As TextBox
    Friend WithEvents LabelSubtype As Label
    Friend WithEvents ComboBoxSubType As ComboBox
    Friend WithEvents ButtonShowSameItem As Button
    Friend WithEvents ButtonAddDividedPoint As Button
    Friend WithEvents Label4 As Label
    Friend WithEvents TextBoxAlias As TextBox
    Friend WithEvents TextBoxId As TextBox
End Class
End Namespace
