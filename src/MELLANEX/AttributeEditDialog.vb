' Edits a working copy of the global attributes list and writes it back only when OK is pressed.
' On load the copy is built from g_myAttributesList's string form, the list box is filled with its
' names, and the editors are disabled. Selecting an entry first saves the editor contents into the
' previously selected attribute through SaveCurrentItem, and the selection is rolled back if that
' save fails. _currentIndex records which list box entry the editors currently hold, with -1
' meaning none.
Namespace MELLANEX
Friend Class AttributeEditDialog
#Region "Declarations"
    ''' <summary>
    ''' Compared with SelectedIndex so that selection events raised by the dialog's own code end
    ''' early.
    ''' </summary>
    Private _currentIndex As Integer
    ''' <summary>
    ''' Changes reach g_myAttributesList only in OK_Button_Click.
    ''' </summary>
    Private _attributesList As AttributesList
    Private _currentAttribute As Attribute

#End Region

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub AttributeEditDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Rebuilding from ToString gives a separate list, so edits are lost if the dialog is
        ' closed without OK.
        _attributesList = New AttributesList(g_myAttributesList.ToString)
        SetListValue()
        SetEnableStatus(False)
    End Sub

    Private Sub SetListValue()
        _currentIndex = -1
        ListBoxAttributes.Items.Clear()
        For Each attr As Attribute In _attributesList
            ' Attributes with an empty name stay in the working list but cannot be selected or
            ' edited here.
            If attr.Name = "" Then
                Continue For
            End If
            ListBoxAttributes.Items.Add(attr.Name)
        Next
    End Sub

    Private Sub ButtonNew_Click(sender As Object, e As EventArgs) Handles ButtonNew.Click
        ' Neue Attribut anlegen
        ClearTexts()
        ' ClearTexts has already reset _currentIndex to -1, so selecting the new entry below only
        ' loads it into the editors.
        _currentAttribute = _attributesList.Add(GetNewName())
        ListBoxAttributes.Items.Add(_currentAttribute.Name)
        ListBoxAttributes.SelectedIndex = ListBoxAttributes.Items.Count - 1
    End Sub

    Private Sub ButtonDelete_Click(sender As Object, e As EventArgs) Handles ButtonDelete.Click
        If _currentIndex = -1 Then Exit Sub
        Dim index = _currentIndex
        ' Resetting this before ClearTexts means the selection change it raises saves nothing into
        ' the removed entry.
        _currentIndex = -1
        _attributesList.DeleteByName(CStr(ListBoxAttributes.Items(index)))
        ListBoxAttributes.Items.RemoveAt(index)
        ClearTexts()
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        ' Lokale Lists in Ram aktuallisieren
        If SaveCurrentItem() = False Then Exit Sub
        ' A second copy keeps the global list from sharing objects with this dialog.
        g_myAttributesList = New AttributesList(_attributesList.ToString)
        g_option.Save()
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub ListBoxAttributes_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBoxAttributes.SelectedIndexChanged
        ' Setting SelectedIndex inside this handler, for example in the rollback below, raises the
        ' event again, and this check stops that re-entry.
        If _currentIndex = ListBoxAttributes.SelectedIndex Then
            Exit Sub
        End If
        If SaveCurrentItem() = False Then ' wenn nicht erfolgreich
            ListBoxAttributes.SelectedIndex = _currentIndex
            Exit Sub
        End If
        _currentIndex = ListBoxAttributes.SelectedIndex
        If _currentIndex = -1 Then
            ClearTexts()
            Exit Sub
        End If
        SetEnableStatus(True)
        TextBoxName.Text = CStr(ListBoxAttributes.Items(_currentIndex))
        _currentAttribute = _attributesList.GetByName(TextBoxName.Text)
        ComboBoxTarget.Text = ConvertInternalStringAndDisplayString(_currentAttribute.AttributeTarget)
        ' Options encodes the type. An empty value means string, "boolean" means True/False, and
        ' any other value is the enum value list, which is shown in place of the default.
        Select Case _currentAttribute.Options
            Case ""
                ComboBoxType.Text = My.Resources.STRING_STRING
                TextBoxValue.Text = _currentAttribute.DefaultValue
            Case "boolean"
                ComboBoxType.Text = "True/False"
                TextBoxValue.Text = _currentAttribute.DefaultValue
            Case Else
                ComboBoxType.Text = My.Resources.STRING_ENUM
                TextBoxValue.Text = _currentAttribute.Options
        End Select
        OK_Button.Enabled = True
    End Sub

    Private Function SaveCurrentItem() As Boolean
        Dim text As String
        text = TextBoxName.Text.Trim()
        If _currentIndex = -1 Then
            Return True
        End If
        ' Duplicates are looked for only when the name changed, so an unchanged name does not
        ' match itself.
        If ListBoxAttributes.Items(_currentIndex) <> text Then
            If _attributesList.GetByName(text) IsNot Nothing Then
                MsgBox(My.Resources.ERROR_DUPLICATE_ITEM)
                Return False
            End If
        End If

        Try
            _currentAttribute.Name = text
            _currentAttribute.AttributeTarget = ConvertInternalStringAndDisplayString(ComboBoxTarget.Text)
            Select Case ComboBoxType.Text
                Case My.Resources.STRING_STRING
                    _currentAttribute.Options = ""
                    _currentAttribute.DefaultValue = TextBoxValue.Text
                Case My.Resources.STRING_ENUM
                    _currentAttribute.Options = TextBoxValue.Text
                    If TextBoxValue.Text.Contains(",") Then
                        ' With "Low,Mid,High" the whole text becomes Options and "Low" becomes the
                        ' default.
                        _currentAttribute.DefaultValue = TextBoxValue.Text.Split(CChar(","))(0)
                    Else
                        _currentAttribute.DefaultValue = TextBoxValue.Text
                    End If
                Case "True/False"
                    _currentAttribute.Options = "boolean"
                    ' The check ignores case, so "TRUE" is stored as "True". Any other text is
                    ' stored as "False".
                    If (TextBoxValue.Text.ToLower = "true") Or (TextBoxValue.Text.ToLower = "false") Then
                        _currentAttribute.DefaultValue = CBool(TextBoxValue.Text).ToString()
                    Else
                        _currentAttribute.DefaultValue = "False"
                    End If
            End Select
        Catch ex As Exception
            MyMsgBox.ShowError(ex.Message)
            Return False
        End Try

        ' The trimmed name is written back so that later GetByName lookups by list box text still
        ' find this attribute.
        ListBoxAttributes.Items(_currentIndex) = text
        Return True
    End Function

    Private Sub ClearTexts()
        ' While _currentIndex still points at an entry, this raises SelectedIndexChanged, which
        ' saves that entry first.
        ListBoxAttributes.SelectedIndex = -1
        TextBoxName.Text = ""
        TextBoxValue.Text = ""
        ComboBoxTarget.Text = My.Resources.TYPE_REQUIREMENT
        ComboBoxType.Text = My.Resources.STRING_STRING
        _currentIndex = -1
        SetEnableStatus(False)
    End Sub

    Private Sub SetEnableStatus(ByVal status As Boolean)
        TextBoxName.Enabled = status
        TextBoxValue.Enabled = status
        ComboBoxTarget.Enabled = status
        ComboBoxType.Enabled = status
    End Sub

    Private Function GetNewName() As String
        Dim newString As String
        Dim i As Integer = 1
        While True
            newString = String.Format("New{0}", i)
            ' This picks the first free number, e.g. New3 when New1 and New2 are shown. Hidden
            ' empty-named attributes are not checked.
            If Not ListBoxAttributes.Items.Contains(newString) Then
                Return newString
            End If
            i += 1
        End While
    End Function
End Class

End Namespace
