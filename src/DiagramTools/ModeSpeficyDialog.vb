Namespace DiagramTools
Friend Class ModeSpeficyDialog

  Private Sub OkButton_Click(sender As Object, e As EventArgs) Handles OkButton.Click
    ' Only drawing mode clears IsInstanceModel; choosing modelling leaves its current value unchanged.
    If DrawingRadio.Checked Then
      AppState.Project.IsInstanceModel = False
    End If
    Me.Close()
  End Sub

  Private Sub ModelingLabel_Click(sender As Object, e As EventArgs) Handles ModelingLabel.Click
    ModelingRadio.Checked = True
  End Sub

  Private Sub DrawingLabel_Click(sender As Object, e As EventArgs) Handles DrawingLabel.Click
    DrawingRadio.Checked = True
  End Sub
End Class
End Namespace
