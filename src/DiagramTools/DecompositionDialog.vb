Imports EA

Namespace DiagramTools
Class DecompositionDialog

    '******************************************************************************************
    ' Fields & Constants
    '******************************************************************************************
    Private nfsrItem As RequirementGroup
    ''' <summary>
    ''' The three tables are read in parallel: rule i is tabAsil1(i) -&gt; tabAsil2(i) &amp;
    ''' tabAsil3(i), so all three must keep the same length and order.
    ''' </summary>
    Private ReadOnly tabAsil1() As String = {
        "ASIL D",
        "ASIL D",
        "ASIL D",
        "ASIL D",
        "ASIL D",
        "ASIL C",
        "ASIL C",
        "ASIL C",
        "ASIL C",
        "ASIL B",
        "ASIL B",
        "ASIL B",
        "ASIL A",
        "ASIL A"}
    ''' <summary>
    ''' Second column of each rule; it becomes the Source of every element in group 1.
    ''' </summary>
    Private ReadOnly tabAsil2() As String = {
        "ASIL C",
        "ASIL A",
        "ASIL B",
        "ASIL D",
        "QM",
        "ASIL B",
        "ASIL A",
        "ASIL C",
        "QM",
        "ASIL A",
        "ASIL B",
        "QM",
        "ASIL A",
        "QM"}
    ''' <summary>
    ''' Third column of each rule; it becomes the Source of every element in group 2.
    ''' </summary>
    Private ReadOnly tabAsil3() As String = {
        "ASIL A",
        "ASIL C",
        "ASIL B",
        "QM",
        "ASIL D",
        "ASIL A",
        "ASIL B",
        "QM",
        "ASIL C",
        "ASIL A",
        "QM",
        "ASIL B",
        "QM",
        "ASIL A"}

    '******************************************************************************************
    ' Public methods
    '******************************************************************************************
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub


    ''' <summary>
    ''' The client is tried first; the supplier is checked only if the client is not an NFSR. If
    ''' neither is, nfsrItem stays Nothing.
    ''' </summary>
    Public Sub LoadNfsr(ByRef dialogItem As ConnectorWrapper)

        ' Get the nfsr of the client element
        If Not getNFSR(dialogItem.ClientId) Then
            ' Get the nfsr of the supplier element
            getNFSR(dialogItem.SupplierId)
        End If

        ' If there is no NFSR group pair, disable all fields
        If nfsrItem Is Nothing OrElse Not nfsrItem.IsGroupPair() Then
            disableControls()
            TextBoxNFSRName.Text = My.Resources.ErrorInvalidLeading
            ' This appends to the title, so each call adds another suffix.
            Me.Text += String.Format(" : {0}", My.Resources.ErrorInvalidLeading)
            Exit Sub
        End If

    End Sub

    '******************************************************************************************
    ' Private methods
    '******************************************************************************************
    Private Function getNFSR(nfsr As Integer) As Boolean
        ' Get the nfsr of the selected element
        Dim eaBuff As Element = AppState.GetCachedElement(nfsr)
        ' nfsrItem is replaced only on a match, so a failed lookup keeps the previous value.
        If eaBuff.Stereotype = "NFSR" Or eaBuff.Stereotype = "NFSRInstance" Then
            ' Initialize the instance and return result
            nfsrItem = New RequirementGroup(eaBuff)
            Return True
        End If
        ' there is no NFSR in the selected element, return false
        Return False
    End Function

    ''' <summary>
    ''' LoadNfsr must run before the form loads. If it did not find an NFSR, the designer's rule
    ''' items stay as they are.
    ''' </summary>
    Private Sub DecompositionDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If nfsrItem Is Nothing Then
            Exit Sub
        End If

        ' Get NFSR Name
        If TextBoxNFSRName.Text = "" Then
            ' If there is a name, show it, else show the id
            If nfsrItem.Name <> "" Then
                TextBoxNFSRName.Text = nfsrItem.Name
            Else
                TextBoxNFSRName.Text = nfsrItem.Id
            End If
        End If

        ' Getting the labels of group1 and 2 and fill the list boxes
        addNfsrNames(nfsrItem.GetFirstGroupLabels(), Me.ListBoxGroup1)
        addNfsrNames(nfsrItem.GetSecondGroupLabels(), Me.ListBoxGroup2)

        ' If there is no instance, disable Decomposition
        If (Me.ListBoxGroup1.Items.Count = 0) Or (Me.ListBoxGroup2.Items.Count = 0) Then
            ' Blank labels are never added, so a group whose labels are all blank counts as empty.
            disableControls()
            Exit Sub
        End If

        '  Fill the combobox with the rules matching the ASIL of the nfsrItem
        If nfsrItem.Asil.ToNumber() = -1 Then Exit Sub
        ' Replaces the designer items with only the rules whose first column matches the NFSR
        ' level. For example, a link at ASIL C lists indices 5 to 8, such as "ASIL C -> ASIL B &
        ' ASIL A".
        ComboBoxRule.Items.Clear()
        For i As Integer = 0 To tabAsil1.Length - 1
            If nfsrItem.Asil.ToNumber() = New AsilRating(tabAsil1(i), "undefined").ToNumber() Then
                ' This text must match the format in GetComboboxLine, which maps the selection
                ' back to a table index.
                ComboBoxRule.Items.Add(String.Format("{0} -> {1} & {2}", tabAsil1(i), tabAsil2(i), tabAsil3(i)))
            End If
        Next

    End Sub

    Private Sub dialogOK(sender As Object, e As EventArgs) Handles OK_Button.Click

        ' Get the selected rule
        If ComboBoxRule.Text = "" Then Exit Sub
        Dim selectedAsilCombination As Integer = GetComboboxLine()
        ' Exiting here leaves DialogResult at OK, so the dialog closes with nothing changed.
        If selectedAsilCombination = -1 Then Exit Sub

        ' CHECK : all instances of both groups must match the rule
        If Not checkAsilCombination(tabAsil1(selectedAsilCombination)) Then
            Dialogs.ShowWarning(My.Resources.ErrorNotMatchRule)
            ' Resetting to None keeps the dialog open, because OK_Button's DialogResult would
            ' otherwise close it after this handler.
            Me.DialogResult = DialogResult.None
            Exit Sub
        End If

        ' UPDATE : The nfsr
        Dim nfsrRating As AsilRating = nfsrItem.Asil
        ' The listed rules share the link's numeric level, so this normally sets the same level in
        ' the rule's spelling.
        nfsrRating.Level = tabAsil1(selectedAsilCombination)

        ' UPDATE : refresh the elements if the tagged values changed
        Dim changed As Boolean = nfsrRating.SaveTaggedValues()
        ' Refreshing and saving happen only when SaveTaggedValues reports a change.
        If changed Then
            nfsrItem.RefreshElements()
            If (AppState.Project.IsInstanceModel) And (nfsrItem.IsLinkedToOtherElement()) Then
                nfsrItem.Save(False)
            End If
        End If

        ' CREATE : the decomposed ASIL of group 1 and update the group
        Dim decomposedASIL_Group1 As New AsilRating()
        decomposedASIL_Group1.Level = tabAsil1(selectedAsilCombination)
        decomposedASIL_Group1.Source = tabAsil2(selectedAsilCombination)
        updateAllNFSRofGroup(nfsrItem.GetFirstGroupIds(False), decomposedASIL_Group1)

        ' CREATE : the decomposed ASIL of group 2 and update the group
        Dim decomposedASIL_Group2 As New AsilRating()
        decomposedASIL_Group2.Level = tabAsil1(selectedAsilCombination)
        decomposedASIL_Group2.Source = tabAsil3(selectedAsilCombination)
        updateAllNFSRofGroup(nfsrItem.GetSecondGroupIds(False), decomposedASIL_Group2)

        ' close dialog
        Me.Close()
    End Sub

    Private Function GetComboboxLine() As Integer
        For i As Integer = 0 To tabAsil1.Length - 1
            Dim TempString As String = String.Format("{0} -> {1} & {2}", tabAsil1(i), tabAsil2(i), tabAsil3(i))
            If TempString = ComboBoxRule.Items(ComboBoxRule.SelectedIndex) Then
                Return i
            End If
        Next
        ' Returned when the selected text matches no rule built from the tables.
        Return -1
    End Function

    Private Sub disableControls()
        Me.OK_Button.Enabled = False
        Me.ComboBoxRule.Enabled = False
        Me.ListBoxGroup1.Enabled = False
        Me.ListBoxGroup2.Enabled = False
    End Sub

    Private Sub addNfsrNames(ByVal listNfsrNames As UniqueStringList, ByRef targetListBox As ListBox)
        For Each nfsrName As String In listNfsrNames
            If nfsrName.Trim().Length = 0 Then Continue For
            targetListBox.Items.Add(nfsrName)
        Next
    End Sub

    ''' <summary>
    ''' Every element of both groups must be undefined or at the rule's first level. An empty id set
    ''' returns True.
    ''' </summary>
    Private Function checkAsilCombination(ByVal decompositionASIL As String) As Boolean

        ' Collect the instances of both groups
        Dim instanceIds As New IdSet()
        instanceIds.Add(nfsrItem.GetFirstGroupIds(False))
        instanceIds.Add(nfsrItem.GetSecondGroupIds(False))

        For Each curInstance As Integer In instanceIds
            ' For all the instances
            Dim tmpNSprop As New AsilRating(decompositionASIL, "undefined")
            If Not testNfsrProperties(curInstance, tmpNSprop) Then
                Return False
            End If
        Next

        Return True

    End Function

    Private Function testNfsrProperties(ByVal asilItemId As Integer, ByVal tmpNSprop As AsilRating) As Boolean

        ' GET ASIL RATING
        ' If this instance has no ASIL, it is compatible
        Dim eaBuffInstance As Element = AppState.GetCachedElement(asilItemId)
        Dim asilItemBuffer As New AsilRating(eaBuffInstance, Nothing)
        ' An element with no ASIL is compatible with any rule.
        If asilItemBuffer.Level = "undefined" Then Return True

        ' Check if the ASIL level is the same
        Return asilItemBuffer.SameLevel(tmpNSprop)

    End Function

    Private Sub updateAllNFSRofGroup(ByVal instancesNfsr As IdSet, ByVal nfsrASIL As AsilRating)
        ' Update all ASIL of the group
        For Each instanceNfsrId As Integer In instancesNfsr
            Dim eaBuffInstance As Element = AppState.GetCachedElement(instanceNfsrId)
            ' SKIP : only requirements and decision points are updated
            If Not AppState.IsRequirementOrDecisionPoint(eaBuffInstance) Then
                Continue For
            End If
            ' UPDATE : the ASIL of the instance
            Dim asilInstance As New AsilRating(eaBuffInstance, Nothing)
            asilInstance.CopyFrom(nfsrASIL)
            Dim changed As Boolean = asilInstance.SaveTaggedValues()
            ' In drawing mode, changed instances are invalidated. With IsInstanceModel set,
            ' the ASIL is written to the classifier instead.
            If Not AppState.Project.IsInstanceModel Then
                If changed Then
                    AppState.InvalidateElement(eaBuffInstance.ElementID)
                End If
            Else
                ' CLASSIFIER : update the ASIL of the classifier of the instance
                If eaBuffInstance.ClassifierID = 0 Then
                    Continue For
                End If
                Dim classifier As Element = AppState.GetCachedElement(eaBuffInstance.ClassifierID)
                ElementTagHelper.UpdateInstanceTags(classifier, "", nfsrASIL, "")
            End If
        Next

        ' UPDATE : propagate the ASIL through the current diagram
        Dim traverser As New ElementTraverser()
        ' This runs once per group, so the current diagram is traversed after each group is saved.
        traverser.ProcessDiagram(MellanexDiagram.FromCurrentDiagram())
    End Sub

End Class

Class ElementTraverser

    Private treatedElements As IdSet

    '******************************************************************************************
    ' Public methods
    '******************************************************************************************
    Public Sub Run(ByRef eaElement As Element)
        ' Initialize vars
        treatedElements = New IdSet()

        ' Recurse tree of EA element
        selectRecurseTree(eaElement, New AsilRating(), 0, False)
    End Sub

    Public Sub ProcessDiagram(ByRef eaDiagram As MellanexDiagram)
        ' Check if it is a diagram of the profile
        If Not eaDiagram.IsMellanexDiagram() Then
            ' Only diagrams of the profile are propagated.
            Exit Sub
        End If

        ' Get all elements in the diagram
        Dim xmlElementList As New QueryResult(String.Format("SELECT o.Object_ID FROM t_object o, t_diagramobjects d WHERE " +
                                             "o.Object_ID = d.Object_ID AND ((o.Object_Type = 'Class' AND o.Stereotype LIKE '%Element') OR " +
                                             "(o.Object_Type = 'Object' AND o.Stereotype LIKE '%ElementInstance')) AND d.Diagram_ID = {0} ORDER BY d.Sequence DESC",
                                             eaDiagram.DiagramId))
        If xmlElementList.IsEmpty() Then Exit Sub

        ' Recurse tree of EA element
        treatedElements = New IdSet()
        For Each xmlElement As Xml.XmlNode In xmlElementList
            Dim eaElement As Element = AppState.GetCachedElement(CInt(xmlElement("Object_ID").InnerText))
            ' IF the element is locked, skip it
            If eaElement.Locked Then Continue For
            ' IF the element is not locked, recurse tree to update
            selectRecurseTree(eaElement, New AsilRating(), 0, True)
        Next

    End Sub

    '******************************************************************************************
    ' Private methods
    '******************************************************************************************
    Private Sub selectRecurseTree(ByRef eachElement As Element, ByVal parentNSprop As AsilRating, ByVal childId As Integer, ByVal loop_Diagram As Boolean)
        ' Check if element already treated
        If treatedElements.Contains(eachElement.ElementID) Then Exit Sub
        ' Get ASIL or isolated ASIL
        Dim eachElementNSprop As AsilRating = getIsolatedNfsr(eachElement)

        ' Get the highest ASIL of the children
        Dim tempNSprop As AsilRating = getNfsrRecurseTree(eachElement, childId, loop_Diagram)
        ' IF the ASIL of the parent call is higher than the one of the children
        ' or the element is a class without children
        ' THEN the ASIL of the parent call is used
        If parentNSprop > tempNSprop Or (AppState.IsElementClass(eachElement) And eachElement.Elements.Count = 0) Then
            ' The parent value wins if it is higher, or for a class with no nested elements. For
            ' example, a parent at ASIL C with children at most ASIL B gives ASIL C.
            tempNSprop = parentNSprop
        End If
        If AppState.IsRequirementOrDecisionPoint(eachElement) Then
            ' keep the higher ASIL
            If tempNSprop > eachElementNSprop Then
                ' Requirements and decision points are only raised, never lowered. Other elements
                ' take the computed value outright.
                eachElementNSprop = tempNSprop
            End If
        Else
            ' copy the ASIL into the current element
            eachElementNSprop.CopyFrom(tempNSprop)
        End If

        ' APPLY : save the ASIL of a class element
        If AppState.IsElementClass(eachElement) AndAlso eachElementNSprop.SaveTaggedValues() Then
            AppState.InvalidateElement(eachElement.ElementID)
        End If

        ' BYPASS : in a diagram loop, don't go up to the parent element
        If eachElement.ParentID <> 0 And Not loop_Diagram Then
            ' Passes this element's result upward as the parent value and its id as childId, so
            ' the parent does not count this child again. Diagram passes never walk up.
            selectRecurseTree(AppState.GetCachedElement(eachElement.ParentID), eachElementNSprop, eachElement.ElementID, False)
        End If
        ' The element is marked only after the upward walk, so the check at the top skips only
        ' later visits.
        treatedElements.Add(eachElement.ElementID)
    End Sub

    Private Function getNfsrRecurseTree(ByRef currentElement As Element, ByVal childId As Integer, ByVal loop_Diagram As Boolean) As AsilRating
        ' case of a requirement or decision point
        If AppState.IsRequirementOrDecisionPoint(currentElement) Then
            Return getIsolatedNfsr(currentElement)
        End If

        ' GET the higher ASIL of its subelements
        Dim tempNSprop As New AsilRating(currentElement, Nothing)
        ' Starting from undefined in both slots lets any child with a level replace it.
        tempNSprop.CopyFrom(New AsilRating())

        For Each _child As Element In currentElement.Elements
            ' skip the child the call comes from
            If _child.ElementID = childId Then Continue For
            ' If the element is isolated, don't check its children
            If ElementTagHelper.GetTaggedValue(currentElement, "isolated", "") = "true" Then Continue For
            ' A non-class element counts only its requirement and decision-point children; a class
            ' counts all of them.
            If Not AppState.IsRequirementOrDecisionPoint(_child) AndAlso Not AppState.IsElementClass(currentElement) Then Continue For
            Dim buffNs As AsilRating = getNfsrRecurseTree(_child, 0, loop_Diagram)
            If buffNs > tempNSprop Then
                tempNSprop.CopyFrom(buffNs)
            End If
        Next
        ' outside a diagram loop, return the result
        ' else save the result in the element
        If Not loop_Diagram Then
            Return tempNSprop
        ElseIf AppState.IsRequirementOrDecisionPoint(currentElement) Then
            Return tempNSprop
        Else
            If tempNSprop.SaveTaggedValues() Then
                AppState.InvalidateElement(currentElement.ElementID)
            End If
            ' Marking here makes ProcessDiagram skip a diagram element already reached as a
            ' descendant, so the Sequence DESC order decides which pass writes it.
            treatedElements.Add(currentElement.ElementID)
            Return tempNSprop
        End If
    End Function

    Private Function getIsolatedNfsr(ByRef currentElement As Element) As AsilRating
        ' An element tagged isolated returns a fresh AsilRating instead of its own value.
        If ElementTagHelper.GetTaggedValue(currentElement, "isolated", "") = "true" Then
            Return New AsilRating()
        Else
            Return New AsilRating(currentElement, Nothing)
        End If
    End Function

End Class
End Namespace
