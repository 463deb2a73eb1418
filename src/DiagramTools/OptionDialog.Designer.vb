Namespace DiagramTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OptionDialog
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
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

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OptionDialog))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.StatusStripMode = New System.Windows.Forms.StatusStrip()
        Me.ShowMode = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TabControlOption = New System.Windows.Forms.TabControl()
        Me.TabPageProject = New System.Windows.Forms.TabPage()
        Me.TextBoxIDSeparatorOfMe = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CheckBoxInheritFromRoot = New System.Windows.Forms.CheckBox()
        Me.CheckBoxInheritASIL = New System.Windows.Forms.CheckBox()
        Me.CheckBoxApplyColorToInstance = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextBoxIDLength = New System.Windows.Forms.TextBox()
        Me.LabelLength = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextBoxIDSeparatorOfParent = New System.Windows.Forms.TextBox()
        Me.CheckBoxInheritID = New System.Windows.Forms.CheckBox()
        Me.CheckBoxAutoID = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBoxIDPrefix = New System.Windows.Forms.TextBox()
        Me.TabPageUser = New System.Windows.Forms.TabPage()
        Me.CheckBoxShowOutputWindow = New System.Windows.Forms.CheckBox()
        Me.GroupBoxDefault = New System.Windows.Forms.GroupBox()
        Me.CheckBoxReqDesc = New System.Windows.Forms.CheckBox()
        Me.CheckBoxReqType = New System.Windows.Forms.CheckBox()
        Me.CheckBoxReqID = New System.Windows.Forms.CheckBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.CheckBoxLayoutByType = New System.Windows.Forms.CheckBox()
        Me.CheckBoxShowReviewView = New System.Windows.Forms.CheckBox()
        Me.CheckBoxShowDisplayName = New System.Windows.Forms.CheckBox()
        Me.ComboBoxDividedPointType = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CheckBoxDuplicateInteraction = New System.Windows.Forms.CheckBox()
        Me.CheckBoxAutoUpdateASIL = New System.Windows.Forms.CheckBox()
        Me.LabelVersion = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.StatusStripMode.SuspendLayout()
        Me.TabControlOption.SuspendLayout()
        Me.TabPageProject.SuspendLayout()
        Me.TabPageUser.SuspendLayout()
        Me.GroupBoxDefault.SuspendLayout()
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
        Me.OK_Button.Name = "OK_Button"
        '
        'Cancel_Button
        '
        resources.ApplyResources(Me.Cancel_Button, "Cancel_Button")
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Name = "Cancel_Button"
        '
        'StatusStripMode
        '
        Me.StatusStripMode.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.StatusStripMode.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ShowMode})
        resources.ApplyResources(Me.StatusStripMode, "StatusStripMode")
        Me.StatusStripMode.Name = "StatusStripMode"
        Me.StatusStripMode.SizingGrip = False
        '
        'ShowMode
        '
        Me.ShowMode.Name = "ShowMode"
        resources.ApplyResources(Me.ShowMode, "ShowMode")
        '
        'TabControlOption
        '
        Me.TabControlOption.Controls.Add(Me.TabPageProject)
        Me.TabControlOption.Controls.Add(Me.TabPageUser)
        resources.ApplyResources(Me.TabControlOption, "TabControlOption")
        Me.TabControlOption.Name = "TabControlOption"
        Me.TabControlOption.SelectedIndex = 0
        '
        'TabPageProject
        '
        Me.TabPageProject.Controls.Add(Me.TextBoxIDSeparatorOfMe)
        Me.TabPageProject.Controls.Add(Me.Label5)
        Me.TabPageProject.Controls.Add(Me.CheckBoxInheritFromRoot)
        Me.TabPageProject.Controls.Add(Me.CheckBoxInheritASIL)
        Me.TabPageProject.Controls.Add(Me.CheckBoxApplyColorToInstance)
        Me.TabPageProject.Controls.Add(Me.Label4)
        Me.TabPageProject.Controls.Add(Me.TextBoxIDLength)
        Me.TabPageProject.Controls.Add(Me.LabelLength)
        Me.TabPageProject.Controls.Add(Me.Label3)
        Me.TabPageProject.Controls.Add(Me.TextBoxIDSeparatorOfParent)
        Me.TabPageProject.Controls.Add(Me.CheckBoxInheritID)
        Me.TabPageProject.Controls.Add(Me.CheckBoxAutoID)
        Me.TabPageProject.Controls.Add(Me.Label1)
        Me.TabPageProject.Controls.Add(Me.TextBoxIDPrefix)
        resources.ApplyResources(Me.TabPageProject, "TabPageProject")
        Me.TabPageProject.Name = "TabPageProject"
        Me.TabPageProject.UseVisualStyleBackColor = True
        '
        'TextBoxIDSeparatorOfMe
        '
        resources.ApplyResources(Me.TextBoxIDSeparatorOfMe, "TextBoxIDSeparatorOfMe")
        Me.TextBoxIDSeparatorOfMe.Name = "TextBoxIDSeparatorOfMe"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'CheckBoxInheritFromRoot
        '
        resources.ApplyResources(Me.CheckBoxInheritFromRoot, "CheckBoxInheritFromRoot")
        Me.CheckBoxInheritFromRoot.Name = "CheckBoxInheritFromRoot"
        Me.CheckBoxInheritFromRoot.UseVisualStyleBackColor = True
        '
        'CheckBoxInheritASIL
        '
        resources.ApplyResources(Me.CheckBoxInheritASIL, "CheckBoxInheritASIL")
        Me.CheckBoxInheritASIL.Name = "CheckBoxInheritASIL"
        Me.CheckBoxInheritASIL.UseVisualStyleBackColor = True
        '
        'CheckBoxApplyColorToInstance
        '
        resources.ApplyResources(Me.CheckBoxApplyColorToInstance, "CheckBoxApplyColorToInstance")
        Me.CheckBoxApplyColorToInstance.Name = "CheckBoxApplyColorToInstance"
        Me.CheckBoxApplyColorToInstance.UseVisualStyleBackColor = True
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'TextBoxIDLength
        '
        resources.ApplyResources(Me.TextBoxIDLength, "TextBoxIDLength")
        Me.TextBoxIDLength.Name = "TextBoxIDLength"
        '
        'LabelLength
        '
        resources.ApplyResources(Me.LabelLength, "LabelLength")
        Me.LabelLength.Name = "LabelLength"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'TextBoxIDSeparatorOfParent
        '
        resources.ApplyResources(Me.TextBoxIDSeparatorOfParent, "TextBoxIDSeparatorOfParent")
        Me.TextBoxIDSeparatorOfParent.Name = "TextBoxIDSeparatorOfParent"
        '
        'CheckBoxInheritID
        '
        resources.ApplyResources(Me.CheckBoxInheritID, "CheckBoxInheritID")
        Me.CheckBoxInheritID.Name = "CheckBoxInheritID"
        Me.CheckBoxInheritID.UseVisualStyleBackColor = True
        '
        'CheckBoxAutoID
        '
        resources.ApplyResources(Me.CheckBoxAutoID, "CheckBoxAutoID")
        Me.CheckBoxAutoID.Name = "CheckBoxAutoID"
        Me.CheckBoxAutoID.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'TextBoxIDPrefix
        '
        resources.ApplyResources(Me.TextBoxIDPrefix, "TextBoxIDPrefix")
        Me.TextBoxIDPrefix.Name = "TextBoxIDPrefix"
        '
        'TabPageUser
        '
        Me.TabPageUser.Controls.Add(Me.CheckBoxShowOutputWindow)
        Me.TabPageUser.Controls.Add(Me.GroupBoxDefault)
        Me.TabPageUser.Controls.Add(Me.CheckBoxLayoutByType)
        Me.TabPageUser.Controls.Add(Me.CheckBoxShowReviewView)
        Me.TabPageUser.Controls.Add(Me.CheckBoxShowDisplayName)
        Me.TabPageUser.Controls.Add(Me.ComboBoxDividedPointType)
        Me.TabPageUser.Controls.Add(Me.Label2)
        Me.TabPageUser.Controls.Add(Me.CheckBoxDuplicateInteraction)
        Me.TabPageUser.Controls.Add(Me.CheckBoxAutoUpdateASIL)
        resources.ApplyResources(Me.TabPageUser, "TabPageUser")
        Me.TabPageUser.Name = "TabPageUser"
        Me.TabPageUser.UseVisualStyleBackColor = True
        '
        'CheckBoxShowOutputWindow
        '
        resources.ApplyResources(Me.CheckBoxShowOutputWindow, "CheckBoxShowOutputWindow")
        Me.CheckBoxShowOutputWindow.Name = "CheckBoxShowOutputWindow"
        Me.CheckBoxShowOutputWindow.UseVisualStyleBackColor = True
        '
        'GroupBoxDefault
        '
        Me.GroupBoxDefault.Controls.Add(Me.CheckBoxReqDesc)
        Me.GroupBoxDefault.Controls.Add(Me.CheckBoxReqType)
        Me.GroupBoxDefault.Controls.Add(Me.CheckBoxReqID)
        Me.GroupBoxDefault.Controls.Add(Me.Label6)
        resources.ApplyResources(Me.GroupBoxDefault, "GroupBoxDefault")
        Me.GroupBoxDefault.Name = "GroupBoxDefault"
        Me.GroupBoxDefault.TabStop = False
        '
        'CheckBoxReqDesc
        '
        resources.ApplyResources(Me.CheckBoxReqDesc, "CheckBoxReqDesc")
        Me.CheckBoxReqDesc.Name = "CheckBoxReqDesc"
        Me.CheckBoxReqDesc.UseVisualStyleBackColor = True
        '
        'CheckBoxReqType
        '
        resources.ApplyResources(Me.CheckBoxReqType, "CheckBoxReqType")
        Me.CheckBoxReqType.Name = "CheckBoxReqType"
        Me.CheckBoxReqType.UseVisualStyleBackColor = True
        '
        'CheckBoxReqID
        '
        resources.ApplyResources(Me.CheckBoxReqID, "CheckBoxReqID")
        Me.CheckBoxReqID.Name = "CheckBoxReqID"
        Me.CheckBoxReqID.UseVisualStyleBackColor = True
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'CheckBoxLayoutByType
        '
        resources.ApplyResources(Me.CheckBoxLayoutByType, "CheckBoxLayoutByType")
        Me.CheckBoxLayoutByType.Name = "CheckBoxLayoutByType"
        Me.CheckBoxLayoutByType.UseVisualStyleBackColor = True
        '
        'CheckBoxShowReviewView
        '
        resources.ApplyResources(Me.CheckBoxShowReviewView, "CheckBoxShowReviewView")
        Me.CheckBoxShowReviewView.Name = "CheckBoxShowReviewView"
        Me.CheckBoxShowReviewView.UseVisualStyleBackColor = True
        '
        'CheckBoxShowDisplayName
        '
        resources.ApplyResources(Me.CheckBoxShowDisplayName, "CheckBoxShowDisplayName")
        Me.CheckBoxShowDisplayName.Name = "CheckBoxShowDisplayName"
        Me.CheckBoxShowDisplayName.UseVisualStyleBackColor = True
        '
        'ComboBoxDividedPointType
        '
        Me.ComboBoxDividedPointType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxDividedPointType.FormattingEnabled = True
        Me.ComboBoxDividedPointType.Items.AddRange(New Object() {resources.GetString("ComboBoxDividedPointType.Items"), resources.GetString("ComboBoxDividedPointType.Items1")})
        resources.ApplyResources(Me.ComboBoxDividedPointType, "ComboBoxDividedPointType")
        Me.ComboBoxDividedPointType.Name = "ComboBoxDividedPointType"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'CheckBoxDuplicateInteraction
        '
        resources.ApplyResources(Me.CheckBoxDuplicateInteraction, "CheckBoxDuplicateInteraction")
        Me.CheckBoxDuplicateInteraction.Name = "CheckBoxDuplicateInteraction"
        Me.CheckBoxDuplicateInteraction.UseVisualStyleBackColor = True
        '
        'CheckBoxAutoUpdateASIL
        '
        resources.ApplyResources(Me.CheckBoxAutoUpdateASIL, "CheckBoxAutoUpdateASIL")
        Me.CheckBoxAutoUpdateASIL.Name = "CheckBoxAutoUpdateASIL"
        Me.CheckBoxAutoUpdateASIL.UseVisualStyleBackColor = True
        '
        'LabelVersion
        '
        resources.ApplyResources(Me.LabelVersion, "LabelVersion")
        Me.LabelVersion.Name = "LabelVersion"
        '
        'OptionDialog
        '
        Me.AcceptButton = Me.OK_Button
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.Controls.Add(Me.LabelVersion)
        Me.Controls.Add(Me.TabControlOption)
        Me.Controls.Add(Me.StatusStripMode)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "OptionDialog"
        Me.ShowInTaskbar = False
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.StatusStripMode.ResumeLayout(False)
        Me.StatusStripMode.PerformLayout()
        Me.TabControlOption.ResumeLayout(False)
        Me.TabPageProject.ResumeLayout(False)
        Me.TabPageProject.PerformLayout()
        Me.TabPageUser.ResumeLayout(False)
        Me.TabPageUser.PerformLayout()
        Me.GroupBoxDefault.ResumeLayout(False)
        Me.GroupBoxDefault.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents OK_Button As Button
    Friend WithEvents Cancel_Button As Button
    Friend WithEvents StatusStripMode As StatusStrip
    Friend WithEvents ShowMode As ToolStripStatusLabel
    Friend WithEvents TabControlOption As TabControl
    Friend WithEvents TabPageProject As TabPage
    Friend WithEvents TextBoxIDSeparatorOfMe As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents CheckBoxInheritFromRoot As CheckBox
    Friend WithEvents CheckBoxInheritASIL As CheckBox
    Friend WithEvents CheckBoxApplyColorToInstance As CheckBox
    Friend WithEvents Label4 As Label
    Friend WithEvents TextBoxIDLength As TextBox
    Friend WithEvents LabelLength As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents TextBoxIDSeparatorOfParent As TextBox
    Friend WithEvents CheckBoxInheritID As CheckBox
    Friend WithEvents CheckBoxAutoID As CheckBox
    Friend WithEvents Label1 As Label
    Friend WithEvents TextBoxIDPrefix As TextBox
    Friend WithEvents TabPageUser As TabPage
    Friend WithEvents CheckBoxLayoutByType As CheckBox
    Friend WithEvents CheckBoxShowReviewView As CheckBox
    Friend WithEvents CheckBoxShowDisplayName As CheckBox
    Friend WithEvents ComboBoxDividedPointType As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents CheckBoxDuplicateInteraction As CheckBox
    Friend WithEvents CheckBoxAutoUpdateASIL As CheckBox
    Friend WithEvents GroupBoxDefault As GroupBox
    Friend WithEvents CheckBoxReqDesc As CheckBox
    Friend WithEvents CheckBoxReqType As CheckBox
    Friend WithEvents CheckBoxReqID As CheckBox
    Friend WithEvents Label6 As Label
    Friend WithEvents LabelVersion As Label
    Friend WithEvents CheckBoxShowOutputWindow As CheckBox
End Class
End Namespace
