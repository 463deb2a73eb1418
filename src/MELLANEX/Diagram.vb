' Wraps an EA automation diagram for MELLANEX diagram types, passing property reads and writes to
' the wrapped object and save, reload, open and close to the shared g_repository. Validity, judged
' by a "MELLANEX::" MetaType, gates most repository actions. The larger routines run on open or on
' request. They pick source diagrams through DiagramPicker, copy their objects and links into this
' diagram, then reload and run ModelAdjuster and DetermineASIL passes. Several of them save first,
' raise g_ignoreNextUpdate, and end with Reload so the open view matches the stored model.
Imports EA

Namespace MELLANEX
Friend Class Diagram
    ''' <summary>
    ''' The wrapped EA diagram. IsValid and IsSelectedAnyElement treat Nothing here as no diagram.
    ''' </summary>
    Private ReadOnly _eaDiagram As EA.Diagram
    Sub New(ByVal dgm As EA.Diagram)
        _eaDiagram = dgm
    End Sub
    Sub New(ByVal diagramID As Integer)
        _eaDiagram = g_repository.GetDiagramByID(diagramID)
    End Sub
    ''' <summary>
    ''' Accepts either form of key: text shorter than 30 characters is parsed as a numeric diagram
    ''' ID, and longer text is looked up as a GUID. Example: "42" goes to GetDiagramByID(42), while
    ''' a braced 38-character GUID goes to GetDiagramByGuid. CreateSafetyConceptDiagram relies on
    ''' this when it passes the picked ID strings.
    ''' </summary>
    Sub New(ByVal diagramGUID As String)
        If (diagramGUID.Length < 30) Then
            _eaDiagram = g_repository.GetDiagramByID(CInt(diagramGUID))
        Else
            _eaDiagram = g_repository.GetDiagramByGuid(diagramGUID)
        End If
    End Sub
    ''' <summary>
    ''' The wrapper is built whatever diagram is current, even a non-MELLANEX one, so IsValid
    ''' decides whether the guarded actions run.
    ''' </summary>
    Public Shared Function CurrentDiagram() As Diagram
        Return New Diagram(g_repository.GetCurrentDiagram())
    End Function
    Public ReadOnly Property ID As Integer
        Get
            If (Not IsValid()) Then
                Return 0
            End If
            Return _eaDiagram.DiagramID
        End Get
    End Property
    Public ReadOnly Property GUID As String
        Get
            Return _eaDiagram.DiagramGUID
        End Get
    End Property
    Public Property Name As String
        Get
            Return _eaDiagram.Name
        End Get
        Set(ByVal value As String)
            _eaDiagram.Name = value
        End Set
    End Property
    Public Property Notes As String
        Get
            Return _eaDiagram.Notes
        End Get
        Set(ByVal value As String)
            _eaDiagram.Notes = value
        End Set
    End Property
    Public Property Stereotype As String
        Get
            Return _eaDiagram.Stereotype
        End Get
        Set(ByVal value As String)
            _eaDiagram.Stereotype = value
        End Set
    End Property
    Public ReadOnly Property PackageID As Integer
        Get
            If (Not IsValid()) Then
                Return 0
            End If
            Return _eaDiagram.PackageID
        End Get
    End Property
    Public ReadOnly Property ParentID As Integer
        Get
            If (Not IsValid()) Then
                Return 0
            End If
            Return _eaDiagram.ParentID
        End Get
    End Property
    Public ReadOnly Property Type As String
        Get
            ' Example: MetaType "MELLANEX::SRAD" gives "SRAD". The Select Case blocks below compare
            ' against these stripped names.
            Return MetaType.Replace("MELLANEX::", "")
        End Get
    End Property
    Public ReadOnly Property MetaType As String
        Get
            Return _eaDiagram.MetaType
        End Get
    End Property
    Public Property FilterElements As String
        Get
            Return _eaDiagram.FilterElements
        End Get
        Set(ByVal value As String)
            _eaDiagram.FilterElements = value
        End Set
    End Property
    ''' <summary>
    ''' Only diagrams whose MetaType contains "MELLANEX::" count as valid. ID, PackageID and ParentID
    ''' return 0 for others, and Save, Reload, Open, Close and Update do nothing.
    ''' </summary>
    Public Function IsValid() As Boolean
        If (_eaDiagram Is Nothing) Then
            Return False
        ElseIf _eaDiagram.MetaType.Contains("MELLANEX::") Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Saves through the repository by ID. SwitchSelectableElements and SwitchShowInformation call
    ''' this before they read stored data or rewrite it.
    ''' </summary>
    Public Sub Save()
        If (Not IsValid()) Then Return
        g_repository.SaveDiagram(ID)
    End Sub
    ''' <summary>
    ''' Unlike the instance actions, this is not gated by IsValid.
    ''' </summary>
    Public Shared Sub SaveAllDiagrams()
        g_repository.SaveAllDiagrams()
    End Sub
    Public Sub Reload()
        If (Not IsValid()) Then Return
        g_repository.ReloadDiagram(ID)
    End Sub
    Public Sub Open()
        If (Not IsValid()) Then Return
        g_repository.OpenDiagram(ID)
    End Sub
    Public Sub Close()
        If (Not IsValid()) Then Return
        g_repository.CloseDiagram(ID)
    End Sub
    ''' <summary>
    ''' Writes properties changed on the wrapped object, such as StyleEx, back to the repository. It
    ''' is skipped for non-MELLANEX diagrams.
    ''' </summary>
    Public Sub Update()
        If (Not IsValid()) Then Return
        _eaDiagram.Update()
    End Sub
    ''' <summary>
    ''' Refreshes the selection first so the count reflects the latest selection.
    ''' </summary>
    Public Function IsSelectedAnyElement() As Boolean
        If (_eaDiagram Is Nothing) Then
            Return False
        End If
        _eaDiagram.SelectedObjects.Refresh()
        If (_eaDiagram.SelectedObjects.Count = 0) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Saves, builds a DiagramObjects set over this diagram, marks its objects not selectable, then
    ''' commits with UpdateAll. If UpdateAll reports failure it returns without reloading and shows
    ''' the error only when isShowMessage is True. On success it reloads so the view shows the
    ''' change.
    ''' </summary>
    Public Sub SwitchSelectableElements(Optional ByVal isShowMessage As Boolean = False)
        g_ignoreNextUpdate = True
        Save()
        Dim dgmObjs As New DiagramObjects(Me, False)
        dgmObjs.SwitchSelectable(False)
        If (dgmObjs.UpdateAll() = False) Then
            If isShowMessage Then
                MyMsgBox.ShowError(My.Resources.ERROR_NOTARGET_DIAGRAM)
            End If
            Return
        End If

        If isShowMessage Then
            MyMsgBox.Show(My.Resources.MSG_COMPLETE_UPDATE)
        End If
        Reload()
    End Sub

    ''' <summary>
    ''' Toggles one display option, named by tag, in the per-object OPTIONS_&lt;DUID&gt; entries of
    ''' the diagram's StyleEx. An entry looks like "OPTIONS_&lt;DUID&gt;=tag1=v:tag2=v:;", where
    ''' DUID comes from the object's ObjectStyle. The new value is decided once for all objects, by
    ''' the rule at the Replace step.
    ''' </summary>
    Public Sub SwitchShowInformation(tag As String, onoff As Boolean)
        Dim onoffStr As String
        If (onoff = True) Then
            onoffStr = "1"
        Else
            onoffStr = "0"
        End If
        g_ignoreNextUpdate = True
        Save()

        ' Only objects with a non-empty stereotype count. If this diagram has none, StyleEx is
        ' left untouched and no message is shown.
        Dim q As New SQLQuery($"SELECT t_diagramobjects.ObjectStyle, t_diagramobjects.Object_ID FROM t_object, t_diagramobjects WHERE t_object.Object_ID = t_diagramobjects.Object_ID AND NOT t_object.Stereotype = '' AND t_diagramobjects.Diagram_ID = {_eaDiagram.DiagramID}")
        If (q.IsEmpty()) Then Return

        '既存情報更新
        Dim result As String = ""
        Dim hasDifferentValue As Boolean = False
        ' Rebuilds StyleEx entry by entry into result. Entries without OPTIONS_ are copied
        ' unchanged. An OPTIONS_ entry is kept only when it matches the DUID of a queried object,
        ' so OPTIONS_ entries for other objects are dropped.
        Dim diagramStyles = _eaDiagram.StyleEx.Split(";"c)
        For Each diagramStyle In diagramStyles
            If diagramStyle = "" Then
                'do nothing
            ElseIf Not diagramStyle.Contains("OPTIONS_") Then
                result = $"{result}{diagramStyle};"
            Else
                For Each queryResult As Xml.XmlNode In q
                    Dim DUID As String = ""
                    Dim ObjStyles = queryResult("ObjectStyle").InnerText
                    Dim styleItems = ObjStyles.Split(";"c)
                    ' Takes the DUID from the first ObjectStyle item containing "DUID=", so
                    ' "DUID=X1" gives "X1". Objects without one are skipped.
                    For Each objStyle In styleItems
                        If objStyle = "" Then
                            'do nothing
                        ElseIf objStyle.Contains("DUID=") Then
                            DUID = objStyle.Split("="c)(1)
                            Exit For
                        End If
                    Next
                    If DUID = "" Then
                        'do nothing
                    ElseIf diagramStyle.StartsWith($"OPTIONS_{DUID}=") Then
                        'DUIDマッチなのでタグが相違があるか見る
                        Dim currentOptions = diagramStyle.Substring(diagramStyle.IndexOf("=") + 1)
                        Dim newOptions = ""
                        Dim tagAppeared As Boolean = False
                        result = $"{result}OPTIONS_{DUID}="
                        ' Copies every other option through with its trailing colon and puts one
                        ' #NEWVALUE# placeholder where the tag stood. When the tag occurs,
                        ' hasDifferentValue records whether its stored value differs from
                        ' onoffStr.
                        For Each currentOption In currentOptions.Split(":"c)
                            If currentOption = "" Then
                                'do nothing
                            ElseIf currentOption.StartsWith($"{tag}=") Then
                                tagAppeared = True
                                result = $"{result}#NEWVALUE#"
                                Dim value As String = currentOption.Split("="c)(1)
                                If Not value = onoffStr Then
                                    '現在の値と異なっているならフラグ
                                    hasDifferentValue = True
                                End If
                            Else
                                result = $"{result}{currentOption}:"
                            End If
                        Next
                        '元々のValueに設定されていない場合も追記をいれる
                        If Not tagAppeared Then
                            result = $"{result}#NEWVALUE#"
                        End If
                        result = $"{result};"
                    End If
                Next
            End If
        Next
        '新しいラベルの追記
        For Each queryResult As Xml.XmlNode In q
            Dim DUID As String = ""
            Dim ObjStyles = queryResult("ObjectStyle").InnerText
            Dim styleItems = ObjStyles.Split(";"c)
            For Each objStyle In styleItems
                If objStyle = "" Then
                    'do nothing
                ElseIf objStyle.Contains("DUID=") Then
                    DUID = objStyle.Split("="c)(1)
                    Exit For
                End If
            Next
            If DUID = "" Then
                'do nothing
            ElseIf _eaDiagram.StyleEx.Contains($"OPTIONS_{DUID}=") Then
                'do nothing
            Else
                result = $"{result}OPTIONS_{DUID}=#NEWVALUE#;"
            End If
        Next
        ' If any matched object already held a value for the tag different from the requested one,
        ' every placeholder is removed, so the tag disappears from all entries. Otherwise each
        ' placeholder becomes the opposite of onoffStr. Example: "OPTIONS_x=T=1:A=0:;" with tag T
        ' and onoff True keeps hasDifferentValue False and becomes "OPTIONS_x=T=0:A=0:;".
        If hasDifferentValue Then
            result = result.Replace("#NEWVALUE#", "")
        Else
            If onoff Then
                result = result.Replace("#NEWVALUE#", $"{tag}=0:")
            Else
                result = result.Replace("#NEWVALUE#", $"{tag}=1:")
            End If
        End If

        ' The rebuilt string replaces StyleEx as a whole. It is written back with Update before
        ' the reload refreshes the view.
        _eaDiagram.StyleEx = result
        Update()

        MyMsgBox.Show(My.Resources.MSG_COMPLETE_UPDATE)
        Reload()
    End Sub
    ''' <summary>
    ''' Runs AutoLayouter over this diagram. Only when layout succeeds and isReload is True is the
    ''' diagram closed and reopened around a message box, so the new layout is shown.
    ''' </summary>
    Public Sub AutoLayout(isReload As Boolean)
        Dim layouter As New AutoLayouter
        If Not layouter.LayoutDiagram(Me) Then
            Return
        End If
        If Not isReload Then
            Return
        End If

        Close()
        MyMsgBox.Show(My.Resources.MSG_RELOAD_DIAGRAM)
        Open()
    End Sub
    ''' <summary>
    ''' Acts on the selection. With exactly one element selected, only that case is tried: a
    ''' DividedPoint element is removed through ModelAdjuster. Otherwise a selected connector with
    ''' stereotype Interaction gets a divided point added. Each use of SelectedElements re-reads the
    ''' selection.
    ''' </summary>
    Public Sub ManageDividedPoint()
        Dim adjuster As New ModelAdjuster

        If SelectedElements.Count() = 1 Then
            Dim dividedPoint As EA.Element = SelectedElements.First()
            If Not dividedPoint.Stereotype = "DividedPoint" Then Return
            adjuster.DeleteDividedPoint(New Element(dividedPoint))
        ElseIf Not _eaDiagram.SelectedConnector Is Nothing Then
            Dim lnk As New Connector(_eaDiagram.SelectedConnector)
            If Not lnk.Stereotype = "Interaction" Then Return
            adjuster.AddDividedPoint(lnk)
        End If


    End Sub
    ''' <summary>
    ''' Clears the shared element cache, then requires instance mode before merging by diagram type.
    ''' SCD builds a safety concept diagram from picked SRADs, SRAD adds elements and then
    ''' requirements, and MELLANEX adds elements only. Each merge here passes commentLevel 2.
    ''' </summary>
    Public Sub MergeDiagram()
        InitializeElementCache()

        OutputWindow.EnsureVisible()
        If Not g_option.UseInstance Then
            MyMsgBox.ShowError(My.Resources.ERROR_INVALID_MODEL_MODE)
            Return
        End If
        Select Case Type
            Case "SCD"
                CreateSafetyConceptDiagram(2)
            Case "SRAD"
                AddElementsToSRAD(2)
                ' If no objects ended up on the diagram, the error has already been shown, so it
                ' stops without reloading.
                If Not AddRequirementsToSRAD() Then Return
                Reload()
                MyMsgBox.Show(My.Resources.MSG_COMPLETE_LAYOUT)
            Case "MELLANEX"
                AddElementsToSRAD(2)
                Reload()
                MyMsgBox.Show(My.Resources.MSG_COMPLETE_LAYOUT)
            Case Else
                MyMsgBox.ShowError(My.Resources.ERROR_INVALIDTYPE_DIAGRAM)
        End Select

    End Sub
    ''' <summary>
    ''' Runs on diagram open. For SRSD, SRAD and SCD the checks narrow in order. Without instance
    ''' mode, only requirement parents are updated. A diagram that already has objects only has its
    ''' group colors refreshed. Only an empty diagram in instance mode is moved into its own new
    ''' package and populated.
    ''' </summary>
    Public Sub DoActionWhenOpeningDiagram()
        OutputWindow.EnsureVisible()
        Select Case Type
            Case "SRSD", "SRAD", "SCD"
                Dim adjuster As New ModelAdjuster
                If Not g_option.UseInstance Then
                    adjuster.UpdateRequirementParent(Me)
                    Return
                End If
                If _eaDiagram.DiagramObjects.Count > 0 Then
                    adjuster.UpdateGroupColor(Me, True)
                    Return
                End If
                If g_option.UseInstance Then
                    MoveDiagramUnderPackage()
                End If
                InitializeElementCache()
                'Action Before Reloading
                Select Case Type
                    Case "SRAD"
                        ' commentLevel is 0 here and 1 for SCD, against 2 in MergeDiagram. The
                        ' value is passed on to CopyDiagramObjectsAndLinks.
                        AddElementsToSRAD(0)
                        If Not AddRequirementsToSRAD() Then Return
                        Reload()
                        MyMsgBox.Show(My.Resources.MSG_COMPLETE_LAYOUT)
                    Case "SCD"
                        CreateSafetyConceptDiagram(1)
                End Select
            ' RTD diagrams need both objects and links before UpdateConnectorStyle is called with
            ' "Association" and "Interaction". The view reloads only when that call returns True.
            Case "RTD"
                If _eaDiagram.DiagramObjects.Count() = 0 Then
                    Return
                End If
                If _eaDiagram.DiagramLinks.Count() = 0 Then
                    Return
                End If
                Dim layouter As New AutoLayouter
                If layouter.UpdateConnectorStyle(Me, "Association", "Interaction") Then
                    Reload()
                End If
            Case "MELLANEX"
                Dim adjuster As New ModelAdjuster
                If _eaDiagram.DiagramObjects.Count() > 0 Then
                    adjuster.UpdateGroupColor(Me, True)
                End If
            Case Else
                'do nothing
        End Select
    End Sub
#Region "Merge Diagram"
    ''' <summary>
    ''' Asks for one or more SRAD diagrams and stacks each one's objects and links into this
    ''' diagram. Cancel or an empty pick returns before anything is saved. PickedDiagramIDs is a
    ''' semicolon-separated list, and blank items are skipped. After each source, the returned
    ''' nextPasteY plus 20 is added to previousOffsetList, which later copies receive. Example: a
    ''' copy returning 480 records 500.
    ''' </summary>
    Public Sub CreateSafetyConceptDiagram(commentLevel As Integer)
        MyMsgBox.Show(My.Resources.MSG_SPECIFY_SRAD)
        Dim diagramPicker As New DiagramPicker
        diagramPicker.ConstructTree("SRAD", -1, ID <> 0)
        If diagramPicker.ShowDialog(New ParentWindow) = DialogResult.Cancel Then
            Return
        End If
        If diagramPicker.PickedDiagramIDs = "" Then
            MyMsgBox.ShowError(My.Resources.ERROR_NOTSPECIFIED_DIAGRAM)
            Return
        End If

        Cursor.Current = Cursors.WaitCursor

        g_ignoreNextUpdate = True
        g_repository.SaveAllDiagrams()
        Dim previousOffsetList As New OffsetList

        Dim nextPasteY As Integer = 0

        Dim idConverter As New IDConverter

        For Each idstr As String In diagramPicker.PickedDiagramIDs.Split(";"c)
            If idstr.Trim().Length = 0 Then
                'do nothing
            Else
                Dim dst As New DiagramObjects(Me, True)
                Dim src As New Diagram(idstr)
                OutputWindow.PrintToOutputWindow($"{My.Resources.STRING_MERGE_INFO_DIAGRAM}{src.Name}", 0)
                ' The first pass copies with targetIsElements True. In instance mode a second pass
                ' with False follows.
                nextPasteY = CopyDiagramObjectsAndLinks(src, idConverter, dst, True, True, previousOffsetList, commentLevel)
                If g_option.UseInstance Then
                    '上の処理でInstanceモードの場合Dst+1個目のElement図がないのでこのまま下に追加
                    CopyDiagramObjectsAndLinks(src, idConverter, dst, False, True, previousOffsetList, commentLevel)
                End If
                dst.UpdateAll()
                nextPasteY = nextPasteY + 20
                previousOffsetList.Add(nextPasteY)
            End If
        Next

        Reload()

        ' Adjustment runs only after the merged content has been reloaded. Objects are then made
        ' selectable and the diagram is reloaded again.
        If g_option.UseInstance Then
            AdjustModel()
        End If
        Dim dgmObjs As New DiagramObjects(Me, False)
        dgmObjs.SwitchSelectable(True)
        dgmObjs.UpdateAll()
        MyMsgBox.Show(My.Resources.MSG_COMPLETE_CREATE)
        Reload()
    End Sub
    ''' <summary>
    ''' Post-merge passes, run in this order: remove connectors ModelAdjuster deems unnecessary,
    ''' update requirement parents, recolor groups, then recompute ASIL for the diagram. Group
    ''' recoloring passes False here, where the other callers pass True.
    ''' </summary>
    Private Sub AdjustModel()
        Dim adjuster As New ModelAdjuster
        adjuster.RemoveUnnecessaryConnector(Me)
        adjuster.UpdateRequirementParent(Me)
        adjuster.UpdateGroupColor(Me, False)
        Dim asilUpdater As New DetermineASIL
        asilUpdater.UpdateDiagramASIL(Me)
    End Sub

    ''' <summary>
    ''' Creates a child package named after the diagram inside its current package and moves the
    ''' diagram there. A returned ID of 0 leaves the diagram where it is. Afterwards the old package
    ''' is reloaded and the diagram is shown in the project view.
    ''' </summary>
    Private Sub MoveDiagramUnderPackage()
        Dim pkg As New Package(PackageID)
        Dim newPkgID As Integer = pkg.CreateChildPackage(Name)
        If newPkgID = 0 Then
            Return
        End If
        _eaDiagram.PackageID = newPkgID
        _eaDiagram.Update()
        pkg.Reload()
        g_repository.ShowInProjectView(_eaDiagram)
    End Sub

    ''' <summary>
    ''' Offers to copy elements from a user-picked ELSD diagram. Whatever the answer, the diagram's
    ''' objects are then made selectable and committed.
    ''' </summary>
    Private Sub AddElementsToSRAD(commentLevel As Integer)
        g_repository.SaveAllDiagrams()
        Dim dgmObjs As New DiagramObjects(Me, False)
        If MyMsgBox.Question(My.Resources.MSG_ADD_ELEMENTS) Then
            CopySpecifiedDiagram(dgmObjs, "ELSD", True, True, commentLevel)
            g_ignoreNextUpdate = True
        End If
        dgmObjs.SwitchSelectable(True)
        dgmObjs.UpdateAll()
    End Sub
    ''' <summary>
    ''' Uses the first SRSD diagram found in the same package as the requirement source. Only when
    ''' none exists does it offer a picker limited to SRSD and SRAD. It returns False after an error
    ''' message when the object set is empty, so callers skip the reload. Otherwise it commits and
    ''' updates requirement parents and group colors.
    ''' </summary>
    Private Function AddRequirementsToSRAD() As Boolean
        Dim dgmObjs As New DiagramObjects(Me, False)
        Dim isFoundReqDiagram As Boolean = False
        Dim projElems As New Package(PackageID)
        For Each dgm As Diagram In projElems.Diagrams()
            If Not dgm.Type = "SRSD" Then 'OK
                'do nothing
            Else
                isFoundReqDiagram = True
                Dim idConverter = New IDConverter()
                ' No offset list is passed, unlike the safety concept merge.
                CopyDiagramObjectsAndLinks(dgm, idConverter, dgmObjs, False, False, Nothing, 2)

                Exit For
            End If
        Next
        If isFoundReqDiagram = False Then
            If MyMsgBox.Question(My.Resources.MSG_ADD_REQ) Then
                CopySpecifiedDiagram(dgmObjs, "SRSD,SRAD", False, True, 2)
            End If
        End If

        If dgmObjs.Count() = 0 Then
            MyMsgBox.ShowError(My.Resources.ERROR_NO_ELEMENT)
            Return False
        End If
        dgmObjs.UpdateAll()
        Dim adjustr = New ModelAdjuster
        adjustr.UpdateRequirementParent(Me)
        adjustr.UpdateGroupColor(Me, True)
        Return True
    End Function
    ''' <summary>
    ''' Returns False when the picker is cancelled, and list is left untouched. This diagram's ID is
    ''' passed so the picker can exclude it from the choices.
    ''' </summary>
    Private Function CopySpecifiedDiagram(ByRef list As DiagramObjects, diagramType As String, targetIsElements As Boolean, isCopyInstances As Boolean, commentLevel As Integer) As Boolean
        Dim reqDiagramId = SelectDiagram(diagramType, ID)
        If reqDiagramId = 0 Then
            Return False
        End If
        Cursor.Current = Cursors.WaitCursor

        Dim src As New Diagram(reqDiagramId)
        Dim idConverter As New IDConverter
        CopyDiagramObjectsAndLinks(src, idConverter, list, targetIsElements, isCopyInstances, Nothing, commentLevel)
        Return True
    End Function

    ''' <summary>
    ''' Returns 0 on cancel. Otherwise the picker's PickedDiagramIDs text is converted implicitly to
    ''' the Integer result.
    ''' </summary>
    Private Function SelectDiagram(diagramType As String, ignoreDiagramID As Integer) As Integer
        Dim diagramPicker As New DiagramPicker
        diagramPicker.ConstructTree(diagramType, ignoreDiagramID, False)
        If diagramPicker.ShowDialog(New ParentWindow) = DialogResult.Cancel Then
            Return 0
        End If
        Return diagramPicker.PickedDiagramIDs
    End Function
#End Region

    ''' <summary>
    ''' Works through the current selection by index with DeleteAt, then asks EA to locate the
    ''' element with the given ID.
    ''' </summary>
    Public Sub FindElementInDiagram(ByVal id As Integer)
        For index As Short = 0 To _eaDiagram.SelectedObjects.Count() - 1
            _eaDiagram.SelectedObjects.DeleteAt(index, False)
        Next
        _eaDiagram.FindElementInDiagram(id)
    End Sub
    ''' <summary>
    ''' Returns Nothing when EA finds no diagram object for the ID. Otherwise it returns a new
    ''' wrapper on each call.
    ''' </summary>
    Public Function GetDiagramObject(id As Integer) As DiagramObject
        Dim result = _eaDiagram.GetDiagramObjectByID(id, "")
        If result Is Nothing Then
            Return Nothing
        End If
        Return New DiagramObject(result)
    End Function

    ''' <summary>
    ''' Returns the first nonzero ID it finds, trying in order: the list by classifier, the list by
    ''' name, stereotype and "ID" tagged value, then an object on the target diagram classified by
    ''' the original. In instance mode an ExternalRequirement is also matched through paired
    ''' Interaction connectors. 0 means no match.
    ''' </summary>
    Private Function FindInstance(ByRef list As DiagramObjects, ByRef originalElement As EA.Element, targetDiagramID As Integer) As Integer
        Dim retElementID As Integer
        If list.ExistsByClassifier(originalElement.ClassifierID) Then
            retElementID = list.GetElementIDByClassifier(originalElement.ClassifierID)
            If Not retElementID = 0 Then
                'すでに見つかった
                Return retElementID
            End If
        End If

        retElementID = list.GetElementIDByNameAndTypeAndID(originalElement.Name, originalElement.Stereotype, TaggedValues.GetTaggedValue(originalElement, "ID", ""))
        If Not retElementID = 0 Then
            'すでに見つかった
            Return retElementID
        End If

        Dim sql1 As String = $"SELECT o1.Object_ID FROM t_object o1, t_diagramobjects td WHERE o1.Object_ID = td.Object_ID AND td.Diagram_ID = {targetDiagramID} AND o1.Classifier = {originalElement.ElementID}"
        Dim result1 As New SQLQuery(sql1)
        If result1.ContainsAnyValue Then
            retElementID = CInt(result1.GetValue("Row,Object_ID"))
            If Not retElementID = 0 Then
                Return retElementID
            End If
        End If

        If Not g_option.UseInstance Then
            Return 0
        End If
        If Not originalElement.Stereotype = "ExternalRequirement" Then
            Return 0
        End If

        'Client = ExternalRequirement, Supplier = An inner element
        sql1 = $"SELECT o1.Object_ID FROM t_object o1, t_object o2, t_object o3, t_diagramobjects td, t_connector c1, t_connector c2 WHERE o1.Stereotype = 'ExternalRequirement' AND o1.Object_ID = td.Object_ID AND td.Diagram_ID = {targetDiagramID}"
        sql1 = $"{sql1} AND c1.Stereotype = 'Interaction' AND c2.Stereotype = 'Interaction' AND o2.Classifier = o3.Classifier AND NOT o3.Classifier = 0 AND NOT c1.Connector_ID = c2.Connector_ID AND NOT o2.Object_ID = o3.Object_ID"
        sql1 = $"{sql1} AND c1.Start_Object_ID = o1.Object_ID AND c1.End_Object_ID = o2.Object_ID AND c2.Start_Object_ID = {originalElement.ElementID} AND c2.End_Object_ID = o3.Object_ID"
        result1 = New SQLQuery(sql1)
        If result1.ContainsAnyValue Then
            retElementID = CInt(result1.GetValue("Row,Object_ID"))
            If Not retElementID = 0 Then
                Return retElementID
            End If
        End If

        'Client = An inner element, Supplier = ExternalRequirement 
        sql1 = $"SELECT o1.Object_ID FROM t_object o1, t_object o2, t_object o3, t_diagramobjects td, t_connector c1, t_connector c2 WHERE o1.Stereotype = 'ExternalRequirement' AND o1.Object_ID = td.Object_ID AND td.Diagram_ID = {targetDiagramID}"
        sql1 = $"{sql1} AND c1.Stereotype = 'Interaction' AND c2.Stereotype = 'Interaction' AND o2.Classifier = o3.Classifier AND NOT o3.Classifier = 0 AND NOT c1.Connector_ID = c2.Connector_ID AND NOT o2.Object_ID = o3.Object_ID"
        ' Same match, with both connector directions reversed.
        sql1 = $"{sql1} AND c1.Start_Object_ID = o2.Object_ID AND c1.End_Object_ID = o1.Object_ID AND c2.Start_Object_ID = o3.Object_ID AND c2.End_Object_ID = {originalElement.ElementID}"
        result1 = New SQLQuery(sql1)
        If result1.ContainsAnyValue Then
            retElementID = CInt(result1.GetValue("Row,Object_ID"))
            If Not retElementID = 0 Then
                Return retElementID
            End If
        End If

        'Instanceが存在しない
        Return 0
    End Function
    ''' <summary>
    ''' Does nothing on a locked diagram. Otherwise ASIL is recomputed through DetermineASIL.
    ''' </summary>
    Public Sub UpdateASIL()
        If _eaDiagram.IsLocked Then
            Return
        End If
        Dim asilUpdater As New DetermineASIL
        asilUpdater.UpdateDiagramASIL(Me)
    End Sub
    ''' <summary>
    ''' AddNew is called with an empty name and type, and the new EA object is wrapped.
    ''' </summary>
    Public Function CreateNewDiagramObject() As DiagramObject
        Dim retObj As EA.DiagramObject = _eaDiagram.DiagramObjects.AddNew("", "")
        Return New DiagramObject(retObj)
    End Function
    Public Function CreateNewDiagramLink() As DiagramLink
        Return New DiagramLink(_eaDiagram.DiagramLinks.AddNew("", ""), Me)
    End Function
    ''' <summary>
    ''' Scans the current links for the connector. When none matches, a new link is added and given
    ''' that connector ID, so the result is never Nothing.
    ''' </summary>
    Public Function GetDiagramLinkByID(ByVal connectorID As Integer) As DiagramLink
        For Each lnk In DiagramLinks
            If lnk.ConnectorID = connectorID Then
                Return lnk
            End If
        Next
        Dim newlink As DiagramLink = CreateNewDiagramLink()
        newlink.ConnectorID = connectorID
        Return newlink
    End Function
#Region "Cache Minimize"
    Private Sub InitializeElementCache()
        g_elementCache.Clear()
    End Sub
#End Region
    ''' <summary>
    ''' Each enumeration refreshes the EA collection first and yields new wrappers.
    ''' </summary>
    Public ReadOnly Iterator Property DiagramObjects As IEnumerable(Of DiagramObject)
        Get
            _eaDiagram.DiagramObjects.Refresh()
            For Each dgmObj As EA.DiagramObject In _eaDiagram.DiagramObjects
                Yield New DiagramObject(dgmObj)
            Next
        End Get
    End Property
    ''' <summary>
    ''' Resolves each selected diagram object to its element through MyGetElementByID. Count
    ''' followed by First enumerates this twice, refreshing each time.
    ''' </summary>
    Public ReadOnly Iterator Property SelectedElements As IEnumerable(Of EA.Element)
        Get
            _eaDiagram.SelectedObjects.Refresh()
            For Each dgmObj As EA.DiagramObject In _eaDiagram.SelectedObjects
                Yield MyGetElementByID(dgmObj.ElementID)
            Next
        End Get
    End Property
    ''' <summary>
    ''' Each yielded DiagramLink receives this Diagram along with the EA link.
    ''' </summary>
    Public ReadOnly Iterator Property DiagramLinks As IEnumerable(Of DiagramLink)
        Get
            _eaDiagram.DiagramLinks.Refresh()
            For Each dgmObj As EA.DiagramLink In _eaDiagram.DiagramLinks
                Yield New DiagramLink(dgmObj, Me)
            Next
        End Get
    End Property

End Class
End Namespace
