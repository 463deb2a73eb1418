' Edits the type of one divided point and can remove it from the layout. Bind must be called
' before the form loads, since the Load handler reads the bound element. The combo shows White for
' a type of volatile and Black for anything else, and OK writes the matching value back.
Namespace DiagramTools
Friend Class DividedPointDialog
    Private _point As ElementEditor

    Public Sub New()
        ' Cet appel est requis par le concepteur.
        InitializeComponent()

    End Sub

    Public Sub Bind(ByRef dp As ElementEditor)
        _point = dp
    End Sub

    Private Sub OnFormLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        AppState.WindowLayouts.RestorePosition(Me)
        Dim Type As String = _point.GetTaggedValue("type")

        Select Case Type
            Case "volatile"
                TypeCombo.Text = My.Resources.StringWhite
            Case Else
                TypeCombo.Text = My.Resources.StringBlack
        End Select

        ' Deletion is offered only when the point has one interaction each way.
        If _point.HasOneInteractionEachWay() Then
            DeleteButton.Enabled = True
        End If
    End Sub

    Private Sub OnFormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        AppState.WindowLayouts.SavePosition(Me)
    End Sub

    Private Sub Changed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        ' Any combo text other than White saves as fixed, so a point with no type gains one.
        Dim type As String = "fixed"
        If TypeCombo.Text = My.Resources.StringWhite Then
            type = "volatile"
        End If

        _point.SetTaggedValue("type", type, False)
        _point.Save()

    End Sub

    Private Sub Deleted(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteButton.Click
        Dim layout As New DiagramLayout
        layout.RemoveDividedPoint(_point)
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
End Namespace
