Namespace DiagramTools
Class AttributeEditDialog

    ' Aktuelle Daten
    Private index As Integer
    Private atrs As KeyedEntryList
    Private atr As AttributeItem

    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub AttributeEditDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        atrs = New KeyedEntryList(AppState.Attributes.ToString())
        loadListbox()
        setControlStatus(False)

    End Sub

    ''' <summary>
    ''' Füllt die ListBox mit Werten aus dem aktuellen AttributeSet
    ''' </summary>
    Private Sub loadListbox()
        index = -1
        ListBoxAttributes.Items.Clear()
        For Each item As AttributeItem In atrs
            ' Unnamed entries are hidden here but stay in atrs and are saved on OK.
            If item.Name = "" Then
                ' Sollte eigentlich nicht vorkommen, ignorieren
            Else
                ListBoxAttributes.Items.Add(item.Name)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Event Routine to add a new Item to the list
    ''' </summary>
    Private Sub ButtonNew_Click(sender As Object, e As EventArgs) Handles ButtonNew.Click
        ' Clearing the selection first runs checkInput on the item being edited before the new one
        ' takes over.
        clearInput()
        If index <> -1 Then Exit Sub
        ' createNewName looks at the list box, so the name must be chosen before it is added
        ' there; with New1 and New2 present this gives New3.
        atr = atrs.AddItem(createNewName())
        ListBoxAttributes.Items.Add(atr.Name)
        ' Selecting the new entry raises SelectedIndexChanged, which fills the fields and enables
        ' the controls.
        ListBoxAttributes.SelectedIndex = ListBoxAttributes.Items.Count - 1
    End Sub

    ''' <summary>
    ''' Event Routine to delete the actual Item from the list
    ''' </summary>
    Private Sub ButtonDelete_Click(sender As Object, e As EventArgs) Handles ButtonDelete.Click
        If index <> -1 Then
            'Delete
            Dim dIndex As Integer = index
            ' Reset before RemoveAt, because removing the selected entry raises
            ' SelectedIndexChanged, and with index at -1 checkInput accepts at once instead of
            ' writing the form back into the item being deleted.
            index = -1
            ' Read the name before RemoveAt, while dIndex still points at the entry.
            atrs.RemoveItem(ListBoxAttributes.Items(dIndex))
            ListBoxAttributes.Items.RemoveAt(dIndex)
            clearInput()
        End If
    End Sub

    ''' <summary>
    ''' Event Routine to commit the changes on the attributes and close the window
    ''' </summary>
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        If (checkInput() = False) Then
            Exit Sub
        End If
        ' AppState.Attributes is replaced only here, so Cancel leaves it untouched.
        AppState.Attributes = New KeyedEntryList(atrs.ToString())

        AppState.Project.PersistSettings()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK

        Me.Close()
    End Sub

    ''' <summary>
    ''' Routine called by ListBoxCahnge, selects the next attribute for
    ''' editing.
    ''' </summary>
    Private Sub ListBoxAttributes_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBoxAttributes.SelectedIndexChanged
        ' Change into a new selected Attribute
        If (index = ListBoxAttributes.SelectedIndex) Then
            Exit Sub
        End If
        If (checkInput() = False) Then
            ' Reselect old Item
            ListBoxAttributes.SelectedIndex = index
            Exit Sub
        End If
        index = ListBoxAttributes.SelectedIndex
        If (index = -1) Then
            clearInput()
            Exit Sub
        End If
        setControlStatus(True)
        TextBoxName.Text = ListBoxAttributes.Items(index)
        atr = atrs.FindItem(TextBoxName.Text)
        ComboBoxTarget.Text = AppState.MapDisplayText(atr.Target)
        Select Case atr.Type
            Case ""
                ComboBoxType.Text = My.Resources.Resources.StringValue
                TextBoxValue.Text = atr.Value
            Case "boolean"
                ComboBoxType.Text = "True/False"
                TextBoxValue.Text = atr.Value
            ' For a choice list, Type holds the comma-separated options, shown in the value box.
            Case Else
                ComboBoxType.Text = My.Resources.Resources.StringEnum
                TextBoxValue.Text = atr.Type
        End Select
        OK_Button.Enabled = True
    End Sub

    ''' <summary>
    ''' Check if current changes are valid
    ''' </summary>
    ''' <returns>True if input is o.k.</returns>
    Private Function checkInput() As Boolean
        ' Save Changes of current Item back to structure
        Dim n As String = TextBoxName.Text.Trim()

        If index = -1 Then
            Return True
        End If

        ' Check: Is Name changed to an existing name?
        If ListBoxAttributes.Items(index) <> n Then
            ' Only checked when the name changed. The item itself may already carry the new name
            ' from an earlier try that a later field refused, so it is not counted.
            If atrs.FindItem(n) Is Nothing = False AndAlso atrs.FindItem(n) IsNot atr Then
                MsgBox(My.Resources.ErrorDuplicateItem)
                Return False
            End If
        End If

        ' Store Values
        Try
            ' Each setter throws on an empty name or on ':', ';' or '#'. Fields assigned before
            ' the throwing one keep their new values.
            atr.Name = n
            atr.Target = AppState.MapDisplayText(ComboBoxTarget.Text)
            Select Case ComboBoxType.Text
                Case My.Resources.Resources.StringValue
                    atr.Type = ""
                    atr.Value = TextBoxValue.Text
                Case My.Resources.Resources.StringEnum
                    atr.Type = TextBoxValue.Text
                    If TextBoxValue.Text.Contains(",") Then
                        ' The first option becomes the default, e.g. "Red,Green,Blue" gives "Red".
                        atr.Value = TextBoxValue.Text.Split(","c)(0)
                    Else
                        atr.Value = TextBoxValue.Text
                    End If
                Case "True/False"
                    atr.Type = "boolean"
                    If TextBoxValue.Text.ToLower() = "true" Or
                                                TextBoxValue.Text.ToLower() = "false" Then
                        ' CBool normalises case, so "TRUE" is stored as "True". Any other text
                        ' falls back to "False".
                        atr.Value = CBool(TextBoxValue.Text).ToString()
                    Else
                        atr.Value = "False"
                    End If

            End Select
        Catch ex As Exception
            Dialogs.ShowWarning(ex.Message)
            Return False
        End Try

        ' The list entry is renamed only after every setter has accepted its value.
        ListBoxAttributes.Items(index) = n

        Return True
    End Function

    Private Sub clearInput()
        ListBoxAttributes.SelectedIndex = -1
        ' A refused check reselects the edited entry; its fields stay for correction.
        If ListBoxAttributes.SelectedIndex <> -1 Then Return
        TextBoxName.Text = ""
        TextBoxValue.Text = ""
        ComboBoxTarget.Text = My.Resources.TypeRequirement
        ComboBoxType.Text = My.Resources.Resources.StringValue
        index = -1
        setControlStatus(False)
    End Sub

    Private Sub setControlStatus(status As Boolean)
        TextBoxName.Enabled = status
        TextBoxValue.Enabled = status
        ComboBoxTarget.Enabled = status
        ComboBoxType.Enabled = status
    End Sub

    ''' <summary>
    ''' Funktion zum Generieren eines neuen Namens aus dem Pattern
    ''' New1,New2,...
    ''' </summary>
    Private Function createNewName() As String
        Dim i As Integer = 1

        While True
            Dim s As String = String.Format("New{0}", i)
            If ListBoxAttributes.Items.Contains(s) = False Then
                Return s
            End If
            i += 1
        End While
    End Function

End Class
End Namespace
