Namespace DiagramTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ReviewView
    Inherits System.Windows.Forms.UserControl

    'UserControl は コンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ReviewView))
        Me.TabControlReview = New System.Windows.Forms.TabControl()
        Me.TabPageFunction = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ButtonAddDividedPoint = New System.Windows.Forms.Button()
        Me.GroupBoxInteraction = New System.Windows.Forms.GroupBox()
        Me.ButtonUpdateProperties = New System.Windows.Forms.Button()
        Me.GroupBoxDisplay = New System.Windows.Forms.GroupBox()
        Me.ButtonShowDescription = New System.Windows.Forms.Button()
        Me.ButtonShowType = New System.Windows.Forms.Button()
        Me.ButtonShowID = New System.Windows.Forms.Button()
        Me.ButtonSelectElement = New System.Windows.Forms.Button()
        Me.GroupBoxDiagram = New System.Windows.Forms.GroupBox()
        Me.ButtonAutoLayout = New System.Windows.Forms.Button()
        Me.ButtonAddDiagram = New System.Windows.Forms.Button()
        Me.TabPageFilter = New System.Windows.Forms.TabPage()
        Me.ButtonReset = New System.Windows.Forms.Button()
        Me.ButtonApply = New System.Windows.Forms.Button()
        Me.GroupBoxCondition = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBoxSearchTerm = New System.Windows.Forms.TextBox()
        Me.GroupBoxTarget = New System.Windows.Forms.GroupBox()
        Me.ButtonUncheckAll = New System.Windows.Forms.Button()
        Me.ButtonCheckAll = New System.Windows.Forms.Button()
        Me.CheckBoxOther = New System.Windows.Forms.CheckBox()
        Me.CheckBoxNote = New System.Windows.Forms.CheckBox()
        Me.CheckBoxReqGroup = New System.Windows.Forms.CheckBox()
        Me.CheckBoxElement = New System.Windows.Forms.CheckBox()
        Me.CheckBoxSR = New System.Windows.Forms.CheckBox()
        Me.TabPageChecker = New System.Windows.Forms.TabPage()
        Me.GroupBoxChecker = New System.Windows.Forms.GroupBox()
        Me.CheckBoxChecker = New System.Windows.Forms.CheckBox()
        Me.TabControlReview.SuspendLayout()
        Me.TabPageFunction.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBoxInteraction.SuspendLayout()
        Me.GroupBoxDisplay.SuspendLayout()
        Me.GroupBoxDiagram.SuspendLayout()
        Me.TabPageFilter.SuspendLayout()
        Me.GroupBoxCondition.SuspendLayout()
        Me.GroupBoxTarget.SuspendLayout()
        Me.TabPageChecker.SuspendLayout()
        Me.GroupBoxChecker.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControlReview
        '
        Me.TabControlReview.Controls.Add(Me.TabPageFunction)
        Me.TabControlReview.Controls.Add(Me.TabPageFilter)
        Me.TabControlReview.Controls.Add(Me.TabPageChecker)
        resources.ApplyResources(Me.TabControlReview, "TabControlReview")
        Me.TabControlReview.Name = "TabControlReview"
        Me.TabControlReview.SelectedIndex = 0
        '
        'TabPageFunction
        '
        Me.TabPageFunction.Controls.Add(Me.GroupBox1)
        Me.TabPageFunction.Controls.Add(Me.GroupBoxInteraction)
        Me.TabPageFunction.Controls.Add(Me.GroupBoxDisplay)
        Me.TabPageFunction.Controls.Add(Me.GroupBoxDiagram)
        resources.ApplyResources(Me.TabPageFunction, "TabPageFunction")
        Me.TabPageFunction.Name = "TabPageFunction"
        Me.TabPageFunction.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.ButtonAddDividedPoint)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'ButtonAddDividedPoint
        '
        resources.ApplyResources(Me.ButtonAddDividedPoint, "ButtonAddDividedPoint")
        Me.ButtonAddDividedPoint.Name = "ButtonAddDividedPoint"
        Me.ButtonAddDividedPoint.UseVisualStyleBackColor = True
        '
        'GroupBoxInteraction
        '
        Me.GroupBoxInteraction.Controls.Add(Me.ButtonUpdateProperties)
        resources.ApplyResources(Me.GroupBoxInteraction, "GroupBoxInteraction")
        Me.GroupBoxInteraction.Name = "GroupBoxInteraction"
        Me.GroupBoxInteraction.TabStop = False
        '
        'ButtonUpdateProperties
        '
        resources.ApplyResources(Me.ButtonUpdateProperties, "ButtonUpdateProperties")
        Me.ButtonUpdateProperties.Name = "ButtonUpdateProperties"
        Me.ButtonUpdateProperties.UseVisualStyleBackColor = True
        '
        'GroupBoxDisplay
        '
        resources.ApplyResources(Me.GroupBoxDisplay, "GroupBoxDisplay")
        Me.GroupBoxDisplay.Controls.Add(Me.ButtonShowDescription)
        Me.GroupBoxDisplay.Controls.Add(Me.ButtonShowType)
        Me.GroupBoxDisplay.Controls.Add(Me.ButtonShowID)
        Me.GroupBoxDisplay.Controls.Add(Me.ButtonSelectElement)
        Me.GroupBoxDisplay.Name = "GroupBoxDisplay"
        Me.GroupBoxDisplay.TabStop = False
        '
        'ButtonShowDescription
        '
        resources.ApplyResources(Me.ButtonShowDescription, "ButtonShowDescription")
        Me.ButtonShowDescription.Name = "ButtonShowDescription"
        Me.ButtonShowDescription.UseVisualStyleBackColor = True
        '
        'ButtonShowType
        '
        resources.ApplyResources(Me.ButtonShowType, "ButtonShowType")
        Me.ButtonShowType.Name = "ButtonShowType"
        Me.ButtonShowType.UseVisualStyleBackColor = True
        '
        'ButtonShowID
        '
        resources.ApplyResources(Me.ButtonShowID, "ButtonShowID")
        Me.ButtonShowID.Name = "ButtonShowID"
        Me.ButtonShowID.UseVisualStyleBackColor = True
        '
        'ButtonSelectElement
        '
        resources.ApplyResources(Me.ButtonSelectElement, "ButtonSelectElement")
        Me.ButtonSelectElement.Name = "ButtonSelectElement"
        Me.ButtonSelectElement.UseVisualStyleBackColor = True
        '
        'GroupBoxDiagram
        '
        resources.ApplyResources(Me.GroupBoxDiagram, "GroupBoxDiagram")
        Me.GroupBoxDiagram.Controls.Add(Me.ButtonAutoLayout)
        Me.GroupBoxDiagram.Controls.Add(Me.ButtonAddDiagram)
        Me.GroupBoxDiagram.Name = "GroupBoxDiagram"
        Me.GroupBoxDiagram.TabStop = False
        '
        'ButtonAutoLayout
        '
        resources.ApplyResources(Me.ButtonAutoLayout, "ButtonAutoLayout")
        Me.ButtonAutoLayout.Name = "ButtonAutoLayout"
        Me.ButtonAutoLayout.UseVisualStyleBackColor = True
        '
        'ButtonAddDiagram
        '
        resources.ApplyResources(Me.ButtonAddDiagram, "ButtonAddDiagram")
        Me.ButtonAddDiagram.Name = "ButtonAddDiagram"
        Me.ButtonAddDiagram.UseVisualStyleBackColor = True
        '
        'TabPageFilter
        '
        Me.TabPageFilter.Controls.Add(Me.ButtonReset)
        Me.TabPageFilter.Controls.Add(Me.ButtonApply)
        Me.TabPageFilter.Controls.Add(Me.GroupBoxCondition)
        Me.TabPageFilter.Controls.Add(Me.GroupBoxTarget)
        resources.ApplyResources(Me.TabPageFilter, "TabPageFilter")
        Me.TabPageFilter.Name = "TabPageFilter"
        Me.TabPageFilter.UseVisualStyleBackColor = True
        '
        'ButtonReset
        '
        resources.ApplyResources(Me.ButtonReset, "ButtonReset")
        Me.ButtonReset.Name = "ButtonReset"
        Me.ButtonReset.UseVisualStyleBackColor = True
        '
        'ButtonApply
        '
        resources.ApplyResources(Me.ButtonApply, "ButtonApply")
        Me.ButtonApply.Name = "ButtonApply"
        Me.ButtonApply.UseVisualStyleBackColor = True
        '
        'GroupBoxCondition
        '
        Me.GroupBoxCondition.Controls.Add(Me.Label1)
        Me.GroupBoxCondition.Controls.Add(Me.TextBoxSearchTerm)
        resources.ApplyResources(Me.GroupBoxCondition, "GroupBoxCondition")
        Me.GroupBoxCondition.Name = "GroupBoxCondition"
        Me.GroupBoxCondition.TabStop = False
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'TextBoxSearchTerm
        '
        resources.ApplyResources(Me.TextBoxSearchTerm, "TextBoxSearchTerm")
        Me.TextBoxSearchTerm.Name = "TextBoxSearchTerm"
        '
        'GroupBoxTarget
        '
        Me.GroupBoxTarget.Controls.Add(Me.ButtonUncheckAll)
        Me.GroupBoxTarget.Controls.Add(Me.ButtonCheckAll)
        Me.GroupBoxTarget.Controls.Add(Me.CheckBoxOther)
        Me.GroupBoxTarget.Controls.Add(Me.CheckBoxNote)
        Me.GroupBoxTarget.Controls.Add(Me.CheckBoxReqGroup)
        Me.GroupBoxTarget.Controls.Add(Me.CheckBoxElement)
        Me.GroupBoxTarget.Controls.Add(Me.CheckBoxSR)
        resources.ApplyResources(Me.GroupBoxTarget, "GroupBoxTarget")
        Me.GroupBoxTarget.Name = "GroupBoxTarget"
        Me.GroupBoxTarget.TabStop = False
        '
        'ButtonUncheckAll
        '
        resources.ApplyResources(Me.ButtonUncheckAll, "ButtonUncheckAll")
        Me.ButtonUncheckAll.Name = "ButtonUncheckAll"
        Me.ButtonUncheckAll.UseVisualStyleBackColor = True
        '
        'ButtonCheckAll
        '
        resources.ApplyResources(Me.ButtonCheckAll, "ButtonCheckAll")
        Me.ButtonCheckAll.Name = "ButtonCheckAll"
        Me.ButtonCheckAll.UseVisualStyleBackColor = True
        '
        'CheckBoxOther
        '
        resources.ApplyResources(Me.CheckBoxOther, "CheckBoxOther")
        Me.CheckBoxOther.Checked = True
        Me.CheckBoxOther.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxOther.Name = "CheckBoxOther"
        Me.CheckBoxOther.UseVisualStyleBackColor = True
        '
        'CheckBoxNote
        '
        resources.ApplyResources(Me.CheckBoxNote, "CheckBoxNote")
        Me.CheckBoxNote.Checked = True
        Me.CheckBoxNote.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxNote.Name = "CheckBoxNote"
        Me.CheckBoxNote.UseVisualStyleBackColor = True
        '
        'CheckBoxReqGroup
        '
        resources.ApplyResources(Me.CheckBoxReqGroup, "CheckBoxReqGroup")
        Me.CheckBoxReqGroup.Checked = True
        Me.CheckBoxReqGroup.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxReqGroup.Name = "CheckBoxReqGroup"
        Me.CheckBoxReqGroup.UseVisualStyleBackColor = True
        '
        'CheckBoxElement
        '
        resources.ApplyResources(Me.CheckBoxElement, "CheckBoxElement")
        Me.CheckBoxElement.Checked = True
        Me.CheckBoxElement.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxElement.Name = "CheckBoxElement"
        Me.CheckBoxElement.UseVisualStyleBackColor = True
        '
        'CheckBoxSR
        '
        resources.ApplyResources(Me.CheckBoxSR, "CheckBoxSR")
        Me.CheckBoxSR.Checked = True
        Me.CheckBoxSR.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxSR.Name = "CheckBoxSR"
        Me.CheckBoxSR.UseVisualStyleBackColor = True
        '
        'TabPageChecker
        '
        Me.TabPageChecker.Controls.Add(Me.GroupBoxChecker)
        resources.ApplyResources(Me.TabPageChecker, "TabPageChecker")
        Me.TabPageChecker.Name = "TabPageChecker"
        Me.TabPageChecker.UseVisualStyleBackColor = True
        '
        'GroupBoxChecker
        '
        resources.ApplyResources(Me.GroupBoxChecker, "GroupBoxChecker")
        Me.GroupBoxChecker.Controls.Add(Me.CheckBoxChecker)
        Me.GroupBoxChecker.Name = "GroupBoxChecker"
        Me.GroupBoxChecker.TabStop = False
        '
        'CheckBoxChecker
        '
        resources.ApplyResources(Me.CheckBoxChecker, "CheckBoxChecker")
        Me.CheckBoxChecker.Name = "CheckBoxChecker"
        Me.CheckBoxChecker.UseVisualStyleBackColor = True
        '
        'ReviewView
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TabControlReview)
        Me.Name = "ReviewView"
        Me.TabControlReview.ResumeLayout(False)
        Me.TabPageFunction.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBoxInteraction.ResumeLayout(False)
        Me.GroupBoxDisplay.ResumeLayout(False)
        Me.GroupBoxDiagram.ResumeLayout(False)
        Me.TabPageFilter.ResumeLayout(False)
        Me.GroupBoxCondition.ResumeLayout(False)
        Me.GroupBoxCondition.PerformLayout()
        Me.GroupBoxTarget.ResumeLayout(False)
        Me.GroupBoxTarget.PerformLayout()
        Me.TabPageChecker.ResumeLayout(False)
        Me.GroupBoxChecker.ResumeLayout(False)
        Me.GroupBoxChecker.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TabControlReview As System.Windows.Forms.TabControl
    Friend WithEvents TabPageFilter As System.Windows.Forms.TabPage
    Friend WithEvents TabPageChecker As System.Windows.Forms.TabPage
    Friend WithEvents ButtonReset As System.Windows.Forms.Button
    Friend WithEvents ButtonApply As System.Windows.Forms.Button
    Friend WithEvents GroupBoxCondition As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBoxSearchTerm As System.Windows.Forms.TextBox
    Friend WithEvents GroupBoxTarget As System.Windows.Forms.GroupBox
    Friend WithEvents ButtonUncheckAll As System.Windows.Forms.Button
    Friend WithEvents ButtonCheckAll As System.Windows.Forms.Button
    Friend WithEvents CheckBoxOther As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxNote As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxReqGroup As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxElement As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxSR As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBoxChecker As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBoxChecker As System.Windows.Forms.CheckBox
    Friend WithEvents TabPageFunction As System.Windows.Forms.TabPage
    Friend WithEvents GroupBoxDisplay As System.Windows.Forms.GroupBox
    Friend WithEvents ButtonShowDescription As System.Windows.Forms.Button
    Friend WithEvents ButtonShowType As System.Windows.Forms.Button
    Friend WithEvents ButtonShowID As System.Windows.Forms.Button
    Friend WithEvents ButtonSelectElement As System.Windows.Forms.Button
    Friend WithEvents GroupBoxDiagram As System.Windows.Forms.GroupBox
    Friend WithEvents ButtonAutoLayout As System.Windows.Forms.Button
    Friend WithEvents ButtonAddDiagram As System.Windows.Forms.Button
    Friend WithEvents GroupBoxInteraction As System.Windows.Forms.GroupBox
    Friend WithEvents ButtonUpdateProperties As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ButtonAddDividedPoint As System.Windows.Forms.Button

End Class
End Namespace
