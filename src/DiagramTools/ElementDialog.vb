' Edits one diagram element through a form. The caller passes the element's editor object to
' SetElement before showing the form. On load, the element's name, alias, id and notes go into
' text boxes and the attribute grid is filled. OK writes those values back and saves the element.
' Element meta types get their full property set in the grid, while other types get only an ASIL
' tagged value. The window's position is restored on load and stored on closing.
Namespace DiagramTools
Friend Class ElementDialog
    Private selected_element As ElementEditor

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Must be called before the form loads, since Load reads selected_element without a null
    ''' check.
    ''' </summary>
    Public Sub SetElement(ByRef input As ElementEditor)
        selected_element = input
    End Sub

    Private Sub ElementDialog_Load(sender As Object, e As EventArgs) Handles Me.Load
        AppState.WindowLayouts.RestorePosition(Me)
        Me.NameBox.Text = selected_element.Name
        Me.AliasBox.Text = selected_element.Alias
        Me.IdBox.Text = selected_element.TaggedId
        Me.NotesBox.Text = selected_element.Notes
        ' Contains matches any meta type whose name includes "Element", not only the exact name
        ' tested in the OK handler.
        If selected_element.MetaType.Contains("Element") Then
            Me.AttributeGrid.LoadElementProperties(selected_element)

        Else
            Me.AttributeGrid.AddSystemProperty("ASIL", selected_element.GetTaggedValue("ASIL"), "undefined", AsilRating.DefaultLabel(), True, -1)
        End If
        Me.Text = $"{AppState.LocalizeTypeName(selected_element.MetaType, True)}: {selected_element.Name}"
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OkButton.Click
        ' The empty name-and-id check runs only for the exact "Element" meta type; showing the
        ' warning leaves the dialog open.
        If selected_element.MetaType = "Element" And Me.IdBox.Text.Trim.Length = 0 And Me.NameBox.Text.Trim.Length = 0 Then
            Dialogs.ShowWarning(My.Resources.Resources.ErrorEmptyNameAndId)
        Else
            selected_element.TaggedId = Me.IdBox.Text.Trim
            ' The trimmed id is already assigned when this check fails, so the dialog stays open
            ' with the element holding the new id.
            If selected_element.IsIdAvailable = False Then
                Return
            End If
            Dim diagram As MellanexDiagram = MellanexDiagram.FromCurrentDiagram
            If diagram.IsMellanexDiagram Then
                diagram.SaveDiagram()
            End If
            selected_element.Name = Me.NameBox.Text
            selected_element.Alias = Me.AliasBox.Text
            selected_element.Notes = Me.NotesBox.Text
            If selected_element.MetaType.Contains("Element") Then
                Me.AttributeGrid.SaveUserValuesToSource(selected_element)
            Else
                selected_element.SetTaggedValue("ASIL", Me.AttributeGrid.GetValue("ASIL"), False)
            End If
            selected_element.Save()
            ' Setting OK lets the caller tell a confirmed edit from a cancelled one.
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub ElementDialog_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        ' Focus moves to the name box only on the first tab, so reactivating on another tab keeps
        ' the user's place.
        If Me.MainTabs.SelectedIndex = 0 Then
            Me.NameBox.SelectAll()
            Me.NameBox.Focus()
        End If
    End Sub

    Private Sub ElementDialog_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        AppState.WindowLayouts.SavePosition(Me)
    End Sub
End Class
End Namespace
