Namespace DiagramTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ModeSpeficyDialog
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ModeSpeficyDialog))
    Me.OkButton = New System.Windows.Forms.Button()
    Me.ModeHintLabel = New System.Windows.Forms.Label()
    Me.DrawingLabel = New System.Windows.Forms.Label()
    Me.DrawingRadio = New System.Windows.Forms.RadioButton()
    Me.ModelingRadio = New System.Windows.Forms.RadioButton()
    Me.ModelingLabel = New System.Windows.Forms.Label()
    Me.CancelButton = New System.Windows.Forms.Button()
    Me.SuspendLayout()
    '
    'OkButton
    '
    resources.ApplyResources(Me.OkButton, "OK_Button")
    Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.OkButton.Name = "OK_Button"
    '
    'ModeHintLabel
    '
    resources.ApplyResources(Me.ModeHintLabel, "Label1")
    Me.ModeHintLabel.Name = "Label1"
    '
    'DrawingLabel
    '
    resources.ApplyResources(Me.DrawingLabel, "Label_Drawing")
    Me.DrawingLabel.Name = "Label_Drawing"
    '
    'DrawingRadio
    '
    resources.ApplyResources(Me.DrawingRadio, "RadioButtonDrawing")
    Me.DrawingRadio.Checked = True
    Me.DrawingRadio.Name = "RadioButtonDrawing"
    Me.DrawingRadio.TabStop = True
    Me.DrawingRadio.UseVisualStyleBackColor = True
    '
    'ModelingRadio
    '
    resources.ApplyResources(Me.ModelingRadio, "RadioButtonModeling")
    Me.ModelingRadio.Name = "RadioButtonModeling"
    Me.ModelingRadio.TabStop = True
    Me.ModelingRadio.UseVisualStyleBackColor = True
    '
    'ModelingLabel
    '
    resources.ApplyResources(Me.ModelingLabel, "Label_Modeling")
    Me.ModelingLabel.Name = "Label_Modeling"
    '
    'CancelButton
    '
    Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
    resources.ApplyResources(Me.CancelButton, "ButtonCancel")
    Me.CancelButton.Name = "ButtonCancel"
    Me.CancelButton.UseVisualStyleBackColor = True
    '
    'ModeSpeficyDialog
    '
    Me.AcceptButton = Me.OkButton
    resources.ApplyResources(Me, "$this")
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    MyBase.CancelButton = Me.CancelButton
    Me.Controls.Add(Me.CancelButton)
    Me.Controls.Add(Me.ModelingLabel)
    Me.Controls.Add(Me.ModelingRadio)
    Me.Controls.Add(Me.DrawingRadio)
    Me.Controls.Add(Me.DrawingLabel)
    Me.Controls.Add(Me.ModeHintLabel)
    Me.Controls.Add(Me.OkButton)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "ModeSpeficyDialog"
    Me.ShowInTaskbar = False
    Me.ResumeLayout(False)
    Me.PerformLayout

End Sub
  Friend WithEvents OkButton As System.Windows.Forms.Button
  Friend WithEvents ModeHintLabel As System.Windows.Forms.Label
  Friend WithEvents DrawingLabel As System.Windows.Forms.Label
  Friend WithEvents DrawingRadio As System.Windows.Forms.RadioButton
  Friend WithEvents ModelingRadio As System.Windows.Forms.RadioButton
  Friend WithEvents ModelingLabel As System.Windows.Forms.Label
  Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
End Class
End Namespace
