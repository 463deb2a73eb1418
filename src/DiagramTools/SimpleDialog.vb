' A modal edit form for one diagram item: an EA element or a wrapped connector, whichever setter
' is called before the form loads. On load the text boxes are filled from that item. Elements with
' the MELLANEX::RequirementGroup stereotype also get a subtype combo filled from the project group
' types. Ok writes the boxes back, and for subtyped elements it also recolors within a save and
' reload of the diagram. Two side buttons reuse Ok: one adds a divided point to an interaction
' connector and closes as OK, the other opens a matching element on another diagram and closes as
' Cancel.
Namespace DiagramTools
Friend Class SimpleDialog

    ''' <summary>
    ''' Ok takes the element path whenever this is set and only falls back to mConnector otherwise,
    ''' so callers set one of the two.
    ''' </summary>
    Private mElement As EA.Element
    Private mConnector As ConnectorWrapper
    ''' <summary>
    ''' Assigned only in the Load handler, so Ok and the same-item button depend on the form having
    ''' loaded.
    ''' </summary>
    Private currentDiagram As MellanexDiagram

    Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Call before showing the form. Load runs afterwards and can still hide the button that is
    ''' made visible here for Decision elements.
    ''' </summary>
    Public Overloads Sub SetElement(ByRef element As EA.Element)
        mElement = element
        If mElement.Type = "Decision" Then ButtonShowSameItem.Visible = True
    End Sub

    Public Overloads Sub SetConnector(ByRef d As ConnectorWrapper)
        mConnector = d
    End Sub


    Private Sub OkButton_Click(sender As Object, e As EventArgs) Handles OkButton.Click
        If Not Ok(True) Then
            DialogResult = DialogResult.None
            Return
        End If

        ' Set here as well, since the divided-point button reaches this path without a click on OK.
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns False only when the uniqueness check rejects the ID. With showWarning False that
    ''' check is skipped. The connector path never checks the ID.
    ''' </summary>
    Private Function Ok(showWarning As Boolean) As Boolean
        If mElement IsNot Nothing Then
            'Edit mode
            Dim layout As New DiagramLayout
            If showWarning AndAlso Not layout.IsIdUnique(mElement.ElementID, TextBoxId.Text) Then
                Return False
            End If

            ' The tagged value is written separately from the fields committed by Update below.
            ElementTagHelper.SetTaggedValue(mElement, "ID", TextBoxId.Text, False)
            mElement.Name = TextBoxName.Text
            mElement.Alias = TextBoxAlias.Text
            mElement.Notes = TextBoxNote.Text
            mElement.Update()

            ' The subtype box is only shown for MELLANEX::RequirementGroup elements, so other elements
            ' stop after the basic fields.
            If ComboBoxSubType.Visible = False Then Return True

            ElementTagHelper.SetTaggedValue(mElement, "subtype", ComboBoxSubType.Text, False)

            ' On MELLANEX diagrams the diagram is saved before the colors are applied and reloaded
            ' after; keep this order.
            If currentDiagram.IsMellanexDiagram() Then currentDiagram.SaveDiagram()
            layout.ApplyParticipationColors(mElement, ComboBoxSubType.Text)
            If currentDiagram.IsMellanexDiagram() Then currentDiagram.ReloadDiagram()

            Return True
        End If

        mConnector.SetTaggedValue("ID", TextBoxId.Text, False)
        mConnector.Name = TextBoxName.Text
        mConnector.Alias = TextBoxAlias.Text
        mConnector.Notes = TextBoxNote.Text
        mConnector.CommitChanges()
        Return True
    End Function

    Private Sub SimpleDialog_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        TextBoxName.SelectAll()
        TextBoxName.Focus()
    End Sub

    Private Sub SimpleDialog_Load(sender As Object, e As EventArgs) Handles Me.Load
        AppState.WindowLayouts.RestorePosition(Me)
        currentDiagram = MellanexDiagram.FromCurrentDiagram()

        ' Disabled when the open diagram is not a MELLANEX one, and hidden outright below when the
        ' project is not an instance model; hiding wins over SetElement's Decision rule.
        If Not currentDiagram.IsMellanexDiagram() Then
            ButtonShowSameItem.Enabled = False
        End If

        If Not AppState.Project.IsInstanceModel Then
            ButtonShowSameItem.Visible = False
        End If

        If mElement IsNot Nothing Then
            TextBoxName.Text = mElement.Name
            TextBoxAlias.Text = mElement.Alias
            TextBoxId.Text = ElementTagHelper.GetTaggedValue(mElement, "ID", "")
            TextBoxNote.Text = mElement.Notes
            Me.Text = String.Format("{0}: {1}", AppState.LocalizeTypeName(mElement.MetaType, True), mElement.Name)

            If Not mElement.HasStereotype("MELLANEX::RequirementGroup") Then Return

            LabelSubtype.Visible = True
            ComboBoxSubType.Visible = True
            ' The stored value is set before the list is filled, so it shows even when no list
            ' entry matches it.
            ComboBoxSubType.Text = ElementTagHelper.GetTaggedValue(mElement, "subtype", "")

            ' A blank first entry lets the user clear the subtype.
            ComboBoxSubType.Items.Add("")

            Dim tempValue As String
            ' Keys arrive joined by semicolons; empty pieces are dropped, so "A;;B;" adds only A
            ' and B.
            For Each tempValue In AppState.Project.GroupTypes.GetKeysString().Split(";"c)
                If tempValue <> "" Then ComboBoxSubType.Items.Add(tempValue)
            Next
        Else
            If mConnector IsNot Nothing Then
                TextBoxName.Text = mConnector.Name
                TextBoxAlias.Text = mConnector.Alias
                TextBoxId.Text = mConnector.GetTaggedValue("ID")
                TextBoxNote.Text = mConnector.Notes
                Me.Text = String.Format("{0}: {1}", AppState.LocalizeTypeName(mConnector.MetaType, True), mConnector.Name)
                ButtonShowSameItem.Visible = False
                If mConnector.IsInteraction() Then ButtonAddDividedPoint.Visible = True
            Else

            End If
        End If
    End Sub

    Private Sub SimpleDialog_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        AppState.WindowLayouts.SavePosition(Me)
    End Sub

    Private Sub ComboBoxSubType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxSubType.SelectedIndexChanged
        ' An ID is generated only if auto-numbering is on, the stereotype is exactly
        ' "RequirementGroup", the group type exists with a non-empty prefix, the ID box is empty
        ' and the user agrees.
        If Not AppState.Project.AutoNumber Then Return
        If mElement.Stereotype <> "RequirementGroup" Then Return
        Dim stereotype As NamedEntry = AppState.Project.GroupTypes(ComboBoxSubType.Text)
        If stereotype Is Nothing Then Return
        If AppState.Project.GroupTypes(ComboBoxSubType.Text).IdPrefix = "" Then Return
        If TextBoxId.Text <> "" Then Return
        If Not Dialogs.ConfirmYesNo(My.Resources.MsgAutoId) Then Return
        Dim generator As New RequirementIdGenerator
        TextBoxId.Text = generator.GenerateId(mElement, ComboBoxSubType.Text)
        ' An empty generated ID means no usable setting, which is reported but leaves the box
        ' blank.
        If TextBoxId.Text = "" Then Dialogs.ShowWarning(My.Resources.ErrorNoIdSetting)
    End Sub

    Private Sub ButtonShowSameItem_Click(sender As Object, e As EventArgs) Handles ButtonShowSameItem.Click
        If TextBoxName.Text = "" Then
            Dialogs.ShowWarning(My.Resources.ErrorEmptyName)
            Return
        End If

        ' A blank or whitespace-only ID matches rows whose ID value is NULL. Otherwise it is
        ' compared as a quoted literal, e.g. O'Neil becomes = 'O''Neil'.
        Dim idCondition As String = String.Format("= '{0}'", SqlText(TextBoxId.Text))
        If TextBoxId.Text.Trim.Length = 0 Then idCondition = "IS NULL"
        ' Finds objects with the same name, type, stereotype and ID on other diagrams whose
        ' StyleEx contains the current diagram's MetaType.
        Dim strSql As String = String.Format("SELECT d.Diagram_ID, o.Object_ID " _
                                            & "FROM t_diagram d, t_diagramobjects do, t_object o, t_objectproperties op " _
                                            & "WHERE o.Name = '{0}' AND o.Object_Type = '{1}' AND o.Stereotype = '{2}' " _
                                            & "AND do.Diagram_ID = d.Diagram_ID AND o.Object_ID = do.Object_ID AND NOT do.Diagram_ID = {3} " _
                                            & "AND d.StyleEx LIKE '%{4}%' " _
                                            & "AND op.Object_ID = o.Object_ID AND op.Property = 'ID' AND op.Value {5}" _
                                            , SqlText(TextBoxName.Text), SqlText(mElement.Type), SqlText(mElement.Stereotype), currentDiagram.DiagramId, currentDiagram.MetaType, idCondition)
        Dim records As New QueryResult(strSql)
        If records.IsEmpty() Then
            Dialogs.ShowWarning(My.Resources.ErrorNotFoundRelatedItem)
            Return
        End If

        ' Edits are saved without the uniqueness check, because the item being found shares this
        ' ID.
        If Not Ok(False) Then Return

        Dim diagram As New MellanexDiagram(records.GetValue("Row,Diagram_ID"))
        If diagram.IsMellanexDiagram() Then
            diagram.OpenDiagram()
            diagram.RemoveSelectionAndFind(CInt(records.GetValue("Row,Object_ID")))
        End If

        ' Cancel is returned even though Ok has already saved the edits.
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Doubles single quotes so text can sit inside a quoted SQL literal.
    ''' </summary>
    Private Shared Function SqlText(value As String) As String
        Return Replace(value, "'", "''")
    End Function

    Private Sub ButtonAddDividedPoint_Click(sender As Object, e As EventArgs) Handles ButtonAddDividedPoint.Click
        Dim layout As New DiagramLayout
        ' When no point is added the dialog stays open. Otherwise the OK path saves and closes;
        ' for a connector Ok always returns True.
        If Not layout.AddDividedPoint(mConnector) Then Return

        OkButton_Click(sender, e)
    End Sub
End Class
End Namespace
