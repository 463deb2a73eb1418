' Lets the user pick an export target and passes a target name and optional value to
' ExcelDiagramWriter. On load, both requirement-type combo boxes are filled from the project's
' semicolon-separated type list, using display names or keys depending on ShowDisplayName. Each
' change of target enables the type boxes it needs and disables OK when the current diagram does
' not fit that target. OK saves all diagrams and maps the chosen target to a name and value. If no
' name results, it shows a warning and keeps the dialog open; otherwise it exports and closes with
' DialogResult.OK.
Namespace DiagramTools
Friend Class ExportListDialog
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        ' Runs before validation, so the diagrams are saved even when the warning below cancels
        ' the export.
        MellanexDiagram.SaveAllDiagrams()
        Dim targetName As String = ""
        Dim targetValue As String = ""
        Select Case Me.TargetComboBox.Text
            Case My.Resources.Resources.QueryNameElement
                targetName = "Element"
            Case My.Resources.Resources.QueryNameAllReq
                targetName = "ALL"
            Case My.Resources.Resources.QueryNameSpecifyTypeReq
                ' Leaving the type box empty keeps targetName empty, which leads to the warning
                ' further down.
                If Me.RequirementTypeBox.Text = "" Then Exit Select
                targetName = "MELLANEX-Requirement"
                If AppState.Project.ShowDisplayName Then
                    ' While conversion is active, the shown type name is passed through
                    ' ToKey before it goes to the export.
                    targetValue = AppState.Project.SrTypes.ToKey(Me.RequirementTypeBox.Text)
                Else
                    targetValue = Me.RequirementTypeBox.Text
                End If
            Case My.Resources.Resources.QueryNameReqTable
                ' Or evaluates both tests; the export needs both boxes filled.
                If Me.RequirementTypeBox.Text = "" Or Me.SecondRequirementBox.Text = "" Then Exit Select
                targetName = "MELLANEX-2Requirements"
                If AppState.Project.ShowDisplayName Then
                    ' Keys are joined with a comma, so types "A" and "B" give "A,B".
                    targetValue = String.Format("{0},{1}", AppState.Project.SrTypes.ToKey(Me.RequirementTypeBox.Text), AppState.Project.SrTypes.ToKey(Me.SecondRequirementBox.Text))
                Else
                    targetValue = String.Format("{0},{1}", Me.RequirementTypeBox.Text, Me.SecondRequirementBox.Text)
                End If
            Case My.Resources.Resources.QueryNameReqList 'Diagramm
                targetName = "Diagram"
                ' The value is the current diagram's id converted to text.
                targetValue = CStr(MellanexDiagram.FromCurrentDiagram().DiagramId)
            Case My.Resources.Resources.QueryNameReqListElement
                targetName = "Diagram-ByElement"
                targetValue = CStr(MellanexDiagram.FromCurrentDiagram().DiagramId)
        End Select

        ' This also catches combo text that matches none of the resource names.
        If targetName = "" Then 'Sonst leer gelassen!
            Dialogs.ShowWarning(My.Resources.Resources.ErrorSpecifyTarget)
            Exit Sub
        End If

        Dim exporter As New ExcelDiagramWriter
        exporter.Export(targetName, targetValue)
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub ExportListDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim reqTypText As String
        If AppState.Project.ShowDisplayName Then
            reqTypText = AppState.Project.SrTypes.GetDisplayNames()
        Else
            reqTypText = AppState.Project.SrTypes.GetKeys()
        End If

        ' Empty segments are skipped, so "A;B;" adds only A and B.
        Dim reqTypeList() As String = reqTypText.Split(";"c)
        For Each elem As String In reqTypeList
            If elem <> "" Then
                Me.RequirementTypeBox.Items.Add(elem)
                Me.SecondRequirementBox.Items.Add(elem)
            End If
        Next

    End Sub
    Private Sub ComboBoxTarget_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TargetComboBox.SelectedIndexChanged
        ' Everything is reset on each change so enabled states from the previous target do not
        ' carry over.
        Me.RequirementTypeBox.Enabled = False
        Me.SecondRequirementBox.Enabled = False
        Me.OkButton.Enabled = True

        ' The current diagram is fetched for every target, including those that never use it.
        Dim diagram As MellanexDiagram = MellanexDiagram.FromCurrentDiagram()
        Select Case Me.TargetComboBox.Text
            Case My.Resources.Resources.QueryNameAllReq
                ' Exporting all requirements is allowed only from an MELLANEX diagram of kind RTD.
                If Not diagram.IsMellanexDiagram() OrElse diagram.DiagramKind <> "RTD" Then Me.OkButton.Enabled = False

            Case My.Resources.Resources.QueryNameSpecifyTypeReq
                Me.RequirementTypeBox.Enabled = True

            Case My.Resources.Resources.QueryNameReqTable
                Me.RequirementTypeBox.Enabled = True
                Me.SecondRequirementBox.Enabled = True

            Case My.Resources.Resources.QueryNameReqList, My.Resources.Resources.QueryNameReqListElement
                ' Exit Sub skips the kind check, since a non-MELLANEX diagram is already rejected.
                If Not diagram.IsMellanexDiagram() Then
                    Me.OkButton.Enabled = False
                    Exit Sub
                End If

                ' Diagram exports are allowed only for the kinds SCD, SRAD and MELLANEX.
                If diagram.DiagramKind <> "SCD" And diagram.DiagramKind <> "SRAD" And diagram.DiagramKind <> "MELLANEX" Then
                    Me.OkButton.Enabled = False
                End If

        End Select

    End Sub
End Class
End Namespace
