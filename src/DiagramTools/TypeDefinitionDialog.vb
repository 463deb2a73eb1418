Namespace DiagramTools
Friend Class TypeDefinitionDialog
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Colour chosen for the item being edited; it reaches the scheme only when updateDisplayName
    ''' runs, on a selection change or on OK.
    ''' </summary>
    Private selectedColor As Color
    ''' <summary>
    ''' Index of the list item whose edit boxes may hold unsaved changes; -1 means there is nothing
    ''' to write back.
    ''' </summary>
    Private selIndex As Integer
    ''' <summary>
    ''' Working copy of the type scheme; the project is only changed when OK passes validation.
    ''' </summary>
    Private selType As ColorScheme

    Private Sub TypeDefinition_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The scheme is rebuilt from the project's string form, so edits here stay off the project
        ' until OK.
        selType = New ColorScheme(AppState.Project.SrTypes.ToString)
        loadTypeDefinitions()
        If AppState.Project.SrTypesInProject = "" Then LoadSettingButton.Enabled = False
    End Sub

    Private Sub loadTypeDefinitions()
        ' Reset before clearing, so a selection change raised by the clear has no stale item to
        ' write back into the new scheme.
        selIndex = -1
        TypeListBox.Items.Clear()

        Dim typeDefs() As String = selType.GetKeys.Split(";")
        For Each typeDef As String In typeDefs
            ' Blank pieces from the split are skipped, and NFSR is kept in the scheme but never
            ' listed for editing.
            If typeDef.Trim.Length > 0 And typeDef <> "NFSR" Then TypeListBox.Items.Add(typeDef)
        Next
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        'Update last touched item
        updateDisplayName()

        ' Names are added lower-cased, so the count comparison after the loop catches duplicates
        ' that differ only in case.
        Dim check As New UniqueStringList
        For iterator As Integer = 0 To TypeListBox.Items.Count - 1
            Dim type As String = TypeListBox.Items(iterator).Trim
            check.Add(type.ToLower)

            ' A name must localize to itself. Selecting the failing row raises
            ' SelectedIndexChanged, which loads it into the boxes for correction.
            If AppState.LocalizeTypeName(type, False) <> type Then
                Dialogs.ShowWarning(String.Format(My.Resources.ErrorInvalidName, type))
                TypeListBox.SelectedIndex = iterator
                Exit Sub
            End If

            'Grab corresponding type
            Dim typeEntry As ColorEntry = selType(type)

            'Found Type and is not empty?
            If (typeEntry IsNot Nothing AndAlso type <> "") AndAlso typeEntry.DisplayName <> "" Then
                'Valid characters
                If Not System.Text.RegularExpressions.Regex.IsMatch(type, "^[A-Za-z]+$") Then
                    ' A fresh item such as NEW1 with a display name fails here because of its
                    ' digit, so it must be renamed to letters only.
                    Dialogs.ShowWarning(String.Format(My.Resources.ErrorAlphabetOnly, type))
                    TypeListBox.SelectedIndex = iterator
                    Exit Sub
                End If

                'Valid display name
                If System.Text.RegularExpressions.Regex.IsMatch(typeEntry.DisplayName, "[:;#,=]") Then
                    Dialogs.ShowWarning(String.Format(My.Resources.ErrorInvalidCharDisplayName, typeEntry.DisplayName))
                    TypeListBox.SelectedIndex = iterator
                    Exit Sub
                End If

                'Overwriting SR or NFSR
                If type = "SR" Or type = "NFSR" Then
                    Dialogs.ShowWarning(String.Format(My.Resources.ErrorReservedName, typeEntry.DisplayName))
                    TypeListBox.SelectedIndex = iterator
                    Exit Sub
                End If
            ElseIf typeEntry Is Nothing OrElse type = "" OrElse typeEntry.DisplayName = "" Then
                ' A new item has a key but no display name, so OK stops here until one is entered.
                Dialogs.ShowWarning(My.Resources.ErrorNotSpecifiedName)
                TypeListBox.SelectedIndex = iterator
                Exit Sub
            End If
        Next

        'Two types are not allowed to have the same name
        If TypeListBox.Items.Count <> check.Count() Then
            Dialogs.ShowWarning(My.Resources.ErrorDuplicateGroupName)
        Else
            'Done
            Dialogs.ShowInfo(My.Resources.MsgRestartEa)
            ' The validated working scheme is written back into the project through its string
            ' form.
            AppState.Project.SrTypes.ParseDefinition(selType.ToString)
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub ButtonSetColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetColorButton.Click
        Dim colorDialog As New ColorDialog
        colorDialog.Color = selectedColor
        If colorDialog.ShowDialog(Me) = DialogResult.OK Then
            ' Only the field changes here; the entry keeps its old colour until updateDisplayName
            ' saves it.
            selectedColor = colorDialog.Color
        End If
    End Sub

    Private Sub ListBoxType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TypeListBox.SelectedIndexChanged
        'Update last touched item
        If selIndex = TypeListBox.SelectedIndex Then Exit Sub
        ' The previous item is saved before selIndex moves; reversing these steps would write its
        ' values into the newly selected item.
        updateDisplayName()

        'Update current index
        selIndex = TypeListBox.SelectedIndex

        If selIndex = -1 Then
            clearInfoBox()
        Else
            activeInfoBox(True)

            'Update Info box 
            NameTextBox.Text = TypeListBox.Items(selIndex)

            'Get from Type Definitions
            Dim typeEntry As ColorEntry = selType(NameTextBox.Text)
            ' With no entry, the display name, colour and id boxes keep the previous item's values
            ' and OK is not enabled.
            If typeEntry Is Nothing Then Exit Sub
            DisplayNameTextBox.Text = typeEntry.DisplayName
            selectedColor = CType(typeEntry.Color, Color)
            IdTextBox.Text = typeEntry.IdPrefix

            OkButton.Enabled = True
        End If
    End Sub

    Private Sub updateDisplayName()
        Dim current As String = NameTextBox.Text.Trim

        'Update type name list
        If selIndex = -1 Then
            Exit Sub
        ElseIf TypeListBox.Items(selIndex) <> current Then
            ' A rename onto an existing key is refused, and none of the other edited fields are
            ' saved either.
            If selType.ContainsKey(current) Then
                MsgBox(My.Resources.ErrorDuplicateItem)
                Exit Sub
            Else
                ' The old key is dropped and the new one added; UpdateEntry below then fills it
                ' from the boxes.
                selType.RemoveKey(TypeListBox.Items(selIndex))
                selType.AddKey(current)
            End If
        End If

        'Do modifications
        TypeListBox.Items(selIndex) = current
        selType.UpdateEntry(current, DisplayNameTextBox.Text.Trim, selectedColor, IdTextBox.Text.Trim)
    End Sub

    Private Sub ButtonDelete_Click(sender As Object, e As EventArgs) Handles DeleteButton.Click
        If selIndex = -1 Then Exit Sub

        Dim selInd As Integer = selIndex
        ' Cleared before RemoveAt, so the selection change raised by the removal cannot write the
        ' boxes into the removed or shifted item.
        selIndex = -1
        selType.RemoveKey(TypeListBox.Items(selInd))
        TypeListBox.Items.RemoveAt(selInd)

        clearInfoBox()
    End Sub

    Private Sub ButtonNew_Click(sender As Object, e As EventArgs) Handles NewButton.Click
        ' Clears and deselects the current item first; the new item is added unselected with an
        ' empty entry.
        clearInfoBox()
        Dim newName As String = getNextFreeName()
        TypeListBox.Items.Add(newName)
        selType.AddKey(newName)
    End Sub

    Private Function getNextFreeName() As String
        Dim count As Integer = 1
        While True
            Dim candidate As String = String.Format("NEW{0}", count)
            ' The search is against the list only and is case-sensitive; with NEW1 and NEW3
            ' listed, it returns NEW2.
            If Not TypeListBox.Items.Contains(candidate) Then Return candidate
            count += 1
        End While
    End Function

    Private Sub clearInfoBox()
        ' Setting the selection to -1 raises SelectedIndexChanged while the text boxes and the
        ' colour still hold the old values, so that handler saves them before they are cleared below.
        TypeListBox.SelectedIndex = -1
        selectedColor = Color.Empty
        DisplayNameTextBox.Text = ""
        NameTextBox.Text = ""
        IdTextBox.Text = ""
        selIndex = -1
        activeInfoBox(False)
    End Sub

    Private Sub activeInfoBox(bool As Boolean)
        ' Only the edit controls are toggled; the OK button is left as it is.
        NameTextBox.Enabled = bool
        DisplayNameTextBox.Enabled = bool
        SetColorButton.Enabled = bool
        IdTextBox.Enabled = bool
    End Sub

    Private Sub LoadSettingButton_Click(sender As Object, e As EventArgs) Handles LoadSettingButton.Click
        ' Replaces the working scheme with the project's own definitions, discarding every unsaved
        ' edit made in this dialog.
        selType = New ColorScheme(AppState.Project.SrTypesInProject)
        loadTypeDefinitions()
        OkButton.Enabled = True
    End Sub
End Class
End Namespace
