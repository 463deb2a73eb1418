' Edits the settings of AppState.Project through a modal dialog. On load, each project value is
' copied into a control, and the checkbox handlers enable or clear the dependent ID options. On
' OK, the ID text fields are validated and then every control value is written back to the
' project. If validation fails, a warning is shown and the dialog stays open with the project
' unchanged.
Namespace DiagramTools
''' <summary>
''' 参数设定
''' </summary>
Friend Class OptionDialog

    ''' <summary>
    ''' Ok按键事件
    ''' </summary>
    ''' <param name="sender">Sender对象</param>
    ''' <param name="e">e</param>
    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK_Button.Click
        ' Checks run in order: prefix, own separator, then the parent separator only while its box
        ' is enabled. The first failure shows its warning and returns before any setting is
        ' written.
        If Me.CheckSpecialChar(Me.TextBoxIDPrefix.Text) Then
            Dialogs.ShowWarning(My.Resources.ErrorIdInvalidChar)
            Return
        ElseIf Me.CheckSpecialChar(Me.TextBoxIDSeparatorOfMe.Text) Then
            Dialogs.ShowWarning(My.Resources.ErrorSeparatorInvalidChar)
            Return
        ElseIf Me.TextBoxIDSeparatorOfParent.Enabled Then
            If Me.TextBoxIDSeparatorOfParent.Text.Trim = "" Then
                Dialogs.ShowWarning(My.Resources.ErrorNoSeparator)
                Return
            ElseIf Me.CheckSpecialChar(Me.TextBoxIDSeparatorOfParent.Text) Then
                Dialogs.ShowWarning(My.Resources.ErrorSeparatorInvalidChar)
                Return
            End If
        End If

        ' TryParse sets ID_Length to 0 when the text is not an integer. For example, "4" stores 4
        ' digits, while "" or "abc" stores 0.
        Dim ID_Length As Integer = 0
        Integer.TryParse(Me.TextBoxIDLength.Text, ID_Length)

        With AppState.Project

            .IdPrefix = Me.TextBoxIDPrefix.Text
            .ColorizeInstances = Me.CheckBoxApplyColorToInstance.Checked
            .CalculateAsil = Me.CheckBoxAutoUpdateASIL.Checked
            .CheckRule = Me.CheckBoxDuplicateInteraction.Checked
            .ShowDisplayName = Me.CheckBoxShowDisplayName.Checked
            ' The combo text goes through AppState.MapDisplayText before it is stored. Option_Load
            ' maps the stored value back through the same function, so display and stored forms
            ' round-trip.
            .DividedPointType = AppState.MapDisplayText(Me.ComboBoxDividedPointType.Text)
            .AutoNumber = Me.CheckBoxAutoID.Checked
            .UseParentIds = Me.CheckBoxInheritID.Checked
            .KeepAllParents = Me.CheckBoxInheritFromRoot.Checked
            .ParentSeparator = Me.TextBoxIDSeparatorOfParent.Text
            .NumberDigits = ID_Length
            .InheritAsil = Me.CheckBoxInheritASIL.Checked
            .ShowReviewView = Me.CheckBoxShowReviewView.Checked
            .PrefixSeparator = Me.TextBoxIDSeparatorOfMe.Text
            .LayoutByType = Me.CheckBoxLayoutByType.Checked

            .ShowReqId = Me.CheckBoxReqID.Checked
            .ShowReqType = Me.CheckBoxReqType.Checked
            .ShowReqDescription = Me.CheckBoxReqDesc.Checked

            .ShowOutputWindow = Me.CheckBoxShowOutputWindow.Checked

        End With

        ' Setting DialogResult to OK lets the code that called ShowDialog tell a saved result
        ' apart from a cancelled one.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK

        Me.Close()

    End Sub

    ''' <summary>
    ''' 窗体初始化事件
    ''' </summary>
    ''' <param name="sender">Sender对象</param>
    ''' <param name="e">e</param>
    Private Sub Option_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

        With AppState.Project
            Me.TextBoxIDPrefix.Text = .IdPrefix
            Me.CheckBoxApplyColorToInstance.Checked = .ColorizeInstances
            Me.CheckBoxAutoUpdateASIL.Checked = .CalculateAsil
            Me.CheckBoxDuplicateInteraction.Checked = .CheckRule
            Me.CheckBoxShowDisplayName.Checked = .ShowDisplayName
            Me.ComboBoxDividedPointType.Text = AppState.MapDisplayText(.DividedPointType)

            Me.CheckBoxAutoID.Checked = .AutoNumber
            Me.CheckBoxInheritID.Checked = .UseParentIds
            Me.CheckBoxInheritFromRoot.Checked = .KeepAllParents
            Me.TextBoxIDSeparatorOfParent.Text = .ParentSeparator
            Me.TextBoxIDLength.Text = .NumberDigits
            Me.CheckBoxInheritASIL.Checked = .InheritAsil
            Me.CheckBoxShowReviewView.Checked = .ShowReviewView
            Me.TextBoxIDSeparatorOfMe.Text = .PrefixSeparator
            Me.CheckBoxLayoutByType.Checked = .LayoutByType
            Me.CheckBoxReqID.Checked = .ShowReqId
            Me.CheckBoxReqType.Checked = .ShowReqType
            Me.CheckBoxReqDesc.Checked = .ShowReqDescription

            Me.CheckBoxShowOutputWindow.Checked = .ShowOutputWindow
        End With

        ' Outside instance models, the colour option is forced unchecked and disabled. Saving from
        ' that mode therefore writes ColorizeInstances as False, while the disabled layout and
        ' output-window boxes keep their loaded values.
        If AppState.Project.IsInstanceModel Then
            Me.CheckBoxApplyColorToInstance.Enabled = True
            Me.CheckBoxLayoutByType.Enabled = True
            Me.CheckBoxShowOutputWindow.Enabled = True
            StatusStripMode.Items(0).Text = My.Resources.LabelModeModeling
        Else
            Me.CheckBoxApplyColorToInstance.Checked = False
            Me.CheckBoxApplyColorToInstance.Enabled = False
            Me.CheckBoxLayoutByType.Enabled = False
            Me.CheckBoxShowOutputWindow.Enabled = False
            StatusStripMode.Items(0).Text = My.Resources.LabelModeDrawing
        End If

        ' The version label joins the resource prefix directly to DataVersion, with no separator.
        LabelVersion.Text = $"{My.Resources.LabelProjectVersion}{AppState.Project.DataVersion}"

    End Sub

    ''' <summary>
    ''' 自动ID复选框的选中状态改变事件
    ''' </summary>
    ''' <param name="sender">Sender对象</param>
    ''' <param name="e">e</param>
    Private Sub CheckBoxAutoID_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBoxAutoID.CheckedChanged

        ' Turning auto ID off also unchecks CheckBoxInheritID, which raises its CheckedChanged
        ' handler. That handler disables the parent separator and clears inherit-from-root, so all
        ' three ID inheritance options drop together. During Load, these handlers run only when an
        ' assignment actually changes Checked.
        If Me.CheckBoxAutoID.Checked Then
            Me.CheckBoxInheritID.Enabled = True
            Me.TextBoxIDLength.Enabled = True
            Me.TextBoxIDSeparatorOfMe.Enabled = True
        Else
            Me.CheckBoxInheritID.Enabled = False
            Me.CheckBoxInheritID.Checked = False
            Me.TextBoxIDLength.Enabled = False
            Me.TextBoxIDSeparatorOfMe.Enabled = False
        End If

    End Sub

    Private Sub CheckBoxInheritID_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxInheritID.CheckedChanged

        ' Inherit-from-root depends on ID inheritance, so it is cleared as well as disabled when
        ' inheritance is turned off. This stops a hidden True from being saved.
        If Me.CheckBoxInheritID.Checked Then
            Me.TextBoxIDSeparatorOfParent.Enabled = True
            Me.CheckBoxInheritFromRoot.Enabled = True
        Else
            Me.TextBoxIDSeparatorOfParent.Enabled = False
            Me.CheckBoxInheritFromRoot.Enabled = False
            Me.CheckBoxInheritFromRoot.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' 文本框特殊字符检查
    ''' </summary>
    ''' <param name="text">待检查的文字</param>
    ''' <returns>检查结果</returns>
    Private Function CheckSpecialChar(ByVal text As String) As Boolean
        ' The function returns True at the first forbidden character found. For example, "A;B"
        ' returns True on ";". An empty string contains none of the characters and returns False.
        Dim specialChar As String() = {";", "*", "?", "'"}
        For Each itm As String In specialChar
            If text.Contains(itm) Then
                Return True
            End If
        Next
        Return False
    End Function
End Class

End Namespace
