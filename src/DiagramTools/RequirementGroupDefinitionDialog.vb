' Edits requirement group types in a local TagRegistry: the list box shows its keys, and selecting
' a row loads that entry's name, colour and id prefix into the fields. lastSelectedValue records
' which row the fields belong to. commitCurrentDataIfNecessary writes the fields back to that row
' whenever the selection moves, is cleared, or OK is pressed. OK checks every name and only then
' loads the registry text into the project's group types, so the project is not touched before
' that point.
Namespace DiagramTools
Friend Class RequirementGroupDefinitionDialog
    Private reqColor As Drawing.Color
    ''' <summary>
    ''' Index of the row whose data the fields hold. At -1 no row is bound, and a commit does
    ''' nothing.
    ''' </summary>
    Private lastSelectedValue As Integer
    Private typesDictionary As TagRegistry
    Public Sub New()
        Me.InitializeComponent()
    End Sub

    Private Sub RequirementGroupDefinitionDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The registry is rebuilt from the project's group types as text, so edits stay local to
        ' the dialog until OK.
        typesDictionary = New TagRegistry(AppState.Project.GroupTypes.ToString)
        LoadListBoxTypesList()
        ' With no stored project groups there is nothing to load, so that button starts disabled.
        If AppState.Project.GroupTypesInProject = "" Then
            LoadSettingButton.Enabled = False
        End If
    End Sub

    Private Sub LoadListBoxTypesList()
        lastSelectedValue = -1
        GroupListBox.Items.Clear()
        Dim keys As String = typesDictionary.GetKeysString()
        ' The keys arrive as one ';'-separated string, and blank pieces, such as the one after a
        ' trailing ';', are skipped.
        Dim values() As String = keys.Split(New Char() {Convert.ToChar(";")})
        For Each value As String In values
            If value.Trim.Length > 0 Then
                GroupListBox.Items.Add(value)
            End If
        Next
    End Sub

    Private Sub OkButton_Click(sender As Object, e As EventArgs) Handles OkButton.Click
        ' Commit first so the typed but uncommitted name of the selected row is included in the
        ' checks below.
        commitCurrentDataIfNecessary()
        Dim lowerCaseNames As New UniqueStringList
        For i As Integer = 0 To GroupListBox.Items.Count - 1
            Dim groupName As String = GroupListBox.Items(i).Trim
            lowerCaseNames.Add(groupName.ToLower)
            If groupName = "" Then
                Dialogs.ShowWarning(My.Resources.Resources.ErrorNotSpecifiedGroupName)
                GroupListBox.SelectedIndex = i
                Exit Sub
            Else
                ' A name containing any of : ; # , = is rejected, and its row is selected so the
                ' user can see it.
                If System.Text.RegularExpressions.Regex.IsMatch(groupName, "[:;#,=]") Then
                    Dialogs.ShowWarning(String.Format(My.Resources.Resources.ErrorInvalidCharGroupName, groupName))
                    GroupListBox.SelectedIndex = i
                    Exit Sub
                End If
            End If
        Next
        ' Names are compared in lower case, so "Alpha" and "alpha" are meant to be caught here as
        ' duplicates.
        If GroupListBox.Items.Count <> lowerCaseNames.Count() Then
            Dialogs.ShowWarning(My.Resources.Resources.ErrorDuplicateGroupName)
            Exit Sub
        End If

        'tot en ordre
        AppState.Project.GroupTypes.Load(typesDictionary.ToString)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub SetColorButton_Click(sender As Object, e As EventArgs) Handles SetColorButton.Click
        Dim colorPickerDialog As New ColorDialog
        colorPickerDialog.Color = reqColor
        If colorPickerDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            reqColor = colorPickerDialog.Color
        End If

    End Sub

    Private Sub GroupListBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles GroupListBox.SelectedIndexChanged
        ' Assigning SelectedIndex in code raises this event again, and this guard stops the same
        ' row from being handled twice.
        If lastSelectedValue = GroupListBox.SelectedIndex Then
            Exit Sub
        End If
        ' The previous row's edits must be saved before the fields are overwritten by the new row.
        commitCurrentDataIfNecessary()
        lastSelectedValue = GroupListBox.SelectedIndex
        If lastSelectedValue = -1 Then
            cleanFields()
        Else
            enableFields(True)
            Dim type As NamedEntry = typesDictionary(CStr(GroupListBox.Items(lastSelectedValue)))
            NameTextBox.Text = type.Name
            reqColor = CType(type.Color, Color)
            IdTextBox.Text = type.IdPrefix
            OkButton.Enabled = True
        End If
    End Sub

    Private Sub commitCurrentDataIfNecessary()
        Dim newName As String = NameTextBox.Text.Trim
        If lastSelectedValue = -1 Then
            Exit Sub
        End If
        If GroupListBox.Items(lastSelectedValue) <> newName Then
            ' A rename to an existing name stops the commit and changes nothing. For example,
            ' renaming NEW2 to NEW1 keeps NEW2 in both the list and the registry.
            If typesDictionary.Contains(newName) Then
                MsgBox(My.Resources.Resources.ErrorDuplicateItem)
                Exit Sub
            Else
                ' To rename, the old key is removed and the new one added, then UpdateTag stores
                ' the colour and prefix under the new key.
                typesDictionary.Remove(CStr(GroupListBox.Items(lastSelectedValue)))
                typesDictionary.AddIfMissing(newName)
            End If
        End If
        GroupListBox.Items(lastSelectedValue) = newName
        typesDictionary.UpdateTag(newName, reqColor, IdTextBox.Text.Trim)
    End Sub

    Private Sub DeleteButton_Click(sender As Object, e As EventArgs) Handles DeleteButton.Click
        If lastSelectedValue = -1 Then
            Exit Sub
        End If
        Dim index As Integer = lastSelectedValue
        ' Cleared first, so the selection changes raised by RemoveAt and cleanFields reach the -1
        ' guard instead of committing into the removed row.
        lastSelectedValue = -1
        typesDictionary.Remove(CStr(GroupListBox.Items(index)))
        GroupListBox.Items.RemoveAt(index)
        cleanFields()
    End Sub

    Private Sub NewButton_Click(sender As Object, e As EventArgs) Handles NewButton.Click
        cleanFields()
        ' The new name is the first unused NEWn. With NEW1 and NEW3 in the list, it returns NEW2.
        Dim createName As String = getNewDefaultTypeName()
        GroupListBox.Items.Add(createName)
        typesDictionary.AddIfMissing(createName)
    End Sub

    Private Function getNewDefaultTypeName() As String
        Dim i As Integer = 1
        Do
            Dim s As String = String.Format("NEW{0}", i)
            ' This is an exact, case-sensitive match against the list rows only.
            If Not GroupListBox.Items.Contains(s) Then
                Return s
            End If
            i += 1
        Loop
    End Function

    Private Sub cleanFields()
        ' This raises SelectedIndexChanged, which commits the selected entry's edits before the
        ' colour and the fields below are blanked.
        GroupListBox.SelectedIndex = -1
        reqColor = Drawing.Color.Empty
        NameTextBox.Text = ""
        IdTextBox.Text = ""
        lastSelectedValue = -1
        enableFields(False)
    End Sub

    Private Sub enableFields(state As Boolean)
        NameTextBox.Enabled = state
        SetColorButton.Enabled = state
        IdTextBox.Enabled = state
    End Sub

    Private Sub LoadSettingButton_Click(sender As Object, e As EventArgs) Handles LoadSettingButton.Click
        ' Replaces every group with the project's stored groups. Nothing is saved until OK.
        typesDictionary = New TagRegistry(AppState.Project.GroupTypesInProject)
        LoadListBoxTypesList()
        ' The reloaded list may hold entries, so OK is available again even if it was disabled
        ' earlier.
        OkButton.Enabled = True
    End Sub
End Class
End Namespace
