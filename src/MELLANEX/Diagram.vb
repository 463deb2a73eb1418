Imports EA

Namespace MELLANEX
Friend Class Diagram
    Private ReadOnly _eaDiagram As EA.Diagram
    Sub New(ByVal dgm As EA.Diagram)
        _eaDiagram = dgm
    End Sub
    Sub New(ByVal diagramID As Integer)
        _eaDiagram = g_repository.GetDiagramByID(diagramID)
    End Sub
    Sub New(ByVal diagramGUID As String)
        ' Strings shorter than 30 characters are taken as a numeric diagram ID, for example "42".
        ' A braced GUID is 38 characters. A short non-numeric string makes CInt throw.
        If (diagramGUID.Length < 30) Then
            _eaDiagram = g_repository.GetDiagramByID(CInt(diagramGUID))
        Else
            _eaDiagram = g_repository.GetDiagramByGuid(diagramGUID)
        End If
    End Sub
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
    ''' <summary>
    ''' Unlike ID, this reads the diagram without an IsValid check, so it needs a non-null diagram.
    ''' </summary>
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
    Public Sub Save()
        If (Not IsValid()) Then Return
        g_repository.SaveDiagram(ID)
    End Sub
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
    Public Sub Update()
        If (Not IsValid()) Then Return
        _eaDiagram.Update()
    End Sub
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

    Public Sub SwitchSelectableElements(Optional ByVal isShowMessage As Boolean = False)
        g_ignoreNextUpdate = True
        Save()
        Dim dgmObjs As New DiagramObjects(Me, False)
        dgmObjs.SwitchSelectable(False)
        ' A False result is reported as having no target and skips the reload.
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

    Public Sub SwitchShowInfomation(tag As String, onoff As Boolean)
        Dim onoffStr As String
        If (onoff = True) Then
            onoffStr = "1"
        Else
            onoffStr = "0"
        End If
        g_ignoreNextUpdate = True
        Save()

        ' Only objects with a non-empty stereotype are considered. With none, the method returns
        ' after Save without changing the style, showing a message or reloading.
        Dim q As New SQLQuery($"SELECT t_diagramobjects.ObjectStyle, t_diagramobjects.Object_ID FROM t_object, t_diagramobjects WHERE t_object.Object_ID = t_diagramobjects.Object_ID AND NOT t_object.Stereotype = '' AND t_diagramobjects.Diagram_ID = {_eaDiagram.DiagramID}")
        If (q.IsEmpty()) Then Return

        '既存情報更新
        Dim result As String = ""
        Dim isFindOnOff As Boolean = False
        ' StyleEx is a ";"-separated list. Entries without "OPTIONS_" are copied unchanged and
        ' empty entries are dropped. An OPTIONS_ entry is written back only when its DUID matches
        ' a queried object, so entries for other DUIDs are removed from the diagram style.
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
                    For Each objStyle In styleItems
                        If objStyle = "" Then
                            'do nothing
                        ElseIf objStyle.Contains("DUID=") Then
                            ' The DUID is the text between the first and second "=" of the first
                            ' style item containing "DUID=". Objects without one are skipped in
                            ' both loops.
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
                        Dim ignoredTagAppeared As Boolean = False
                        result = $"{result}OPTIONS_{DUID}="
                        For Each currentOption In currentOptions.Split(":"c)
                            If currentOption = "" Then
                                'do nothing
                            ElseIf currentOption.StartsWith($"{tag}=") Then
                                ignoredTagAppeared = True
                                result = $"{result}#NEWVALUE#"
                                Dim value As String = currentOption.Split("="c)(1)
                                If Not value = onoffStr Then
                                    '現在の値と異なっているならフラグ
                                    isFindOnOff = True
                                End If
                            Else
                                result = $"{result}{currentOption}:"
                            End If
                        Next
                        '元々のValueに設定されていない場合も追記をいれる
                        If Not ignoredTagAppeared Then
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
        ' and onoff True keeps isFindOnOff False and becomes "OPTIONS_x=T=0:A=0:;".
        If isFindOnOff Then
            result = result.Replace("#NEWVALUE#", "")
        Else
            If onoff Then
                result = result.Replace("#NEWVALUE#", $"{tag}=0:")
            Else
                result = result.Replace("#NEWVALUE#", $"{tag}=1:")
            End If
        End If

        _eaDiagram.StyleEx = result
        Update()

        MyMsgBox.Show(My.Resources.MSG_COMPLETE_UPDATE)
        Reload()
    End Sub
    Public Sub AutoLayout(isReload As Boolean)
        Dim dglr As New AutoLayouter
        If Not dglr.LayoutDiagram(Me) Then
            Return
        End If
        If Not isReload Then
            Return
        End If

        ' The diagram stays closed while the message is shown and is reopened afterwards. Nothing
        ' happens if the layout fails.
        Close()
        MyMsgBox.Show(My.Resources.MSG_RELOAD_DIAGRAM)
        Open()
    End Sub
    Public Sub ManageDividedPoint()
        Dim adjstr As New ModelAdjuster

        ' Exactly one selected DividedPoint is deleted. With any other count of selected elements,
        ' a selected Interaction connector gets a new divided point instead.
        If SelectedElements.Count() = 1 Then
            Dim divp As EA.Element = SelectedElements.First()
            If Not divp.Stereotype = "DividedPoint" Then Return
            adjstr.DeleteDividedPoint(New Element(divp))
        ElseIf Not _eaDiagram.SelectedConnector Is Nothing Then
            Dim lnk As New Connector(_eaDiagram.SelectedConnector)
            If Not lnk.Stereotype = "Interaction" Then Return
            adjstr.AddDividedPoint(lnk)
        End If


    End Sub
    Public Sub MergeDiagram()
        InitializeElementCache()

        OutputWindow.EnsureVisible()
        ' Merging is allowed only in instance mode.
        If Not g_option.UseInstance Then
            MyMsgBox.ShowError(My.Resources.ERROR_INVALID_MODEL_MODE)
            Return
        End If
        Select Case Type
            Case "SCD"
                CreateSafetyConceptDiagram(2)
            Case "SRAD"
                AddElementsToSRAD(2)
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
    Public Sub DoActionWhenOpeningDiagram()
        OutputWindow.EnsureVisible()
        Select Case Type
            Case "SRSD", "SRAD", "SCD"
                Dim adjstr As New ModelAdjuster
                ' Outside instance mode only requirement parents are updated. A diagram that
                ' already has objects only gets its group colours refreshed, so creation runs only
                ' for an empty diagram in instance mode.
                If Not g_option.UseInstance Then
                    adjstr.UpdateRequirementParent(Me)
                    Return
                End If
                If _eaDiagram.DiagramObjects.Count > 0 Then
                    adjstr.UpdateGroupColor(Me, True)
                    Return
                End If
                If g_option.UseInstance Then
                    MoveDiagramUnderPackage()
                End If
                InitializeElementCache()
                'Action Before Reloading
                Select Case Type
                    Case "SRAD"
                        AddElementsToSRAD(0)
                        If Not AddRequirementsToSRAD() Then Return
                        Reload()
                        MyMsgBox.Show(My.Resources.MSG_COMPLETE_LAYOUT)
                    Case "SCD"
                        CreateSafetyConceptDiagram(1)
                End Select
            Case "RTD"
                ' Connector styles are updated only when the diagram has both objects and links,
                ' and the reload happens only if something changed.
                If _eaDiagram.DiagramObjects.Count() = 0 Then
                    Return
                End If
                If _eaDiagram.DiagramLinks.Count() = 0 Then
                    Return
                End If
                Dim lay As New AutoLayouter
                If lay.UpdateConnectorStyle(Me, "Association", "Interaction") Then
                    Reload()
                End If
            Case "MELLANEX"
                Dim adjstr As New ModelAdjuster
                If _eaDiagram.DiagramObjects.Count() > 0 Then
                    adjstr.UpdateGroupColor(Me, True)
                End If
            Case Else
                'do nothing
        End Select
    End Sub
#Region "Merge Diagram"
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

        ' Picked IDs are ";"-separated, and blank items are skipped. In instance mode each source
        ' is copied twice: element objects first, then everything else.
        For Each idstr As String In diagramPicker.PickedDiagramIDs.Split(";"c)
            If idstr.Trim().Length = 0 Then
                'do nothing
            Else
                Dim dst As New DiagramObjects(Me, True)
                Dim src As New Diagram(idstr)
                OutputWindow.PrintToOutputWindow($"{My.Resources.STRING_MERGE_INFO_DIAGRAM}{src.Name}", 0)
                nextPasteY = CopyDiagramObjectsAndLinks(src, idConverter, dst, True, True, previousOffsetList, commentLevel)
                ' The second call adds the non-element objects below what the first call placed.
                If g_option.UseInstance Then
                    '上の処理でInstanceモードの場合Dst+1個目のElement図がないのでこのまま下に追加
                    CopyDiagramObjectsAndLinks(src, idConverter, dst, False, True, previousOffsetList, commentLevel)
                End If
                dst.UpdateAll()
                ' A 20-unit gap separates merged sources. Example: a return of 500 adds an offset
                ' of 520 for the next source.
                nextPasteY = nextPasteY + 20
                previousOffsetList.Add(nextPasteY)
            End If
        Next

        Reload()

        ' Model adjustment runs only after the reload, and selection is switched on only after the
        ' adjustment.
        If g_option.UseInstance Then
            AdjustModel()
        End If
        Dim dgmObjs As New DiagramObjects(Me, False)
        dgmObjs.SwitchSelectable(True)
        dgmObjs.UpdateAll()
        MyMsgBox.Show(My.Resources.MSG_COMPLETE_CREATE)
        Reload()
    End Sub
    Private Sub AdjustModel()
        Dim adjStr As New ModelAdjuster
        adjStr.RemoveUnnecessaryConnector(Me)
        adjStr.UpdateRequirementParent(Me)
        adjStr.UpdateGroupColor(Me, False)
        Dim asildtr As New DetermineASIL
        asildtr.UpdateDiagramASIL(Me)
    End Sub

    Private Sub MoveDiagramUnderPackage()
        Dim pkg As New Package(PackageID)
        ' A child package named after the diagram is created. When it returns 0 the diagram stays
        ' in its current package.
        Dim newPkgID As Integer = pkg.CreateChildPackage(Name)
        If newPkgID = 0 Then
            Return
        End If
        _eaDiagram.PackageID = newPkgID
        _eaDiagram.Update()
        pkg.Reload()
        g_repository.ShowInProjectView(_eaDiagram)
    End Sub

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
    Private Function AddRequirementsToSRAD() As Boolean
        Dim dgmObjs As New DiagramObjects(Me, False)
        Dim isFoundReqDiagram As Boolean = False
        Dim projElems As New Package(PackageID)
        ' Only the first SRSD diagram in this package is copied. The user is asked to pick one
        ' only when the package has none.
        For Each dgm As Diagram In projElems.Diagrams()
            If Not dgm.Type = "SRSD" Then 'OK
                'do nothing
            Else
                isFoundReqDiagram = True
                Dim idConverter = New IDConverter()
                CopyDiagramObjectsAndLinks(dgm, idConverter, dgmObjs, False, False, Nothing, 2)

                Exit For
            End If
        Next
        If isFoundReqDiagram = False Then
            If MyMsgBox.Question(My.Resources.MSG_ADD_REQ) Then
                CopySpecifiedDiagram(dgmObjs, "SRSD,SRAD", False, True, 2)
            End If
        End If

        ' Returning False stops the caller before its reload and completion message.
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
    Private Function CopySpecifiedDiagram(ByRef list As DiagramObjects, diagramType As String, targetIsElements As Boolean, isCopyInstances As Boolean, commentLevel As Integer) As Boolean
        ' This diagram's own ID is passed as the one to ignore, so it cannot be picked as its own
        ' source. A result of 0 means the picker was cancelled.
        Dim reqDiagramId = SelectDiagram(diagramType, ID)
        If reqDiagramId = 0 Then
            Return False
        End If
        Cursor.Current = Cursors.WaitCursor

        Dim dst As New Diagram(reqDiagramId)
        Dim idConverter As New IDConverter
        CopyDiagramObjectsAndLinks(dst, idConverter, list, targetIsElements, isCopyInstances, Nothing, commentLevel)
        Return True
    End Function

    Private Function SelectDiagram(diagramType As String, ignoreDiagramID As Integer) As Integer
        Dim diagramPicker As New DiagramPicker
        diagramPicker.ConstructTree(diagramType, ignoreDiagramID, False)
        If diagramPicker.ShowDialog(New ParentWindow) = DialogResult.Cancel Then
            Return 0
        End If
        Return diagramPicker.PickedDiagramIDs
    End Function
#End Region

    Public Sub FindElementInDiagram(ByVal id As Integer)
        For index As Short = 0 To _eaDiagram.SelectedObjects.Count() - 1
            _eaDiagram.SelectedObjects.DeleteAt(index, False)
        Next
        _eaDiagram.FindElementInDiagram(id)
    End Sub
    ''' <summary>
    ''' Returns Nothing when the object is not on this diagram.
    ''' </summary>
    Public Function GetDiagramObject(id As Integer) As DiagramObject
        Dim result = _eaDiagram.GetDiagramObjectByID(id, "")
        If result Is Nothing Then
            Return Nothing
        End If
        Return New DiagramObject(result)
    End Function

    Private Function CopyDiagramObjectsAndLinks(ByRef dgmSource As Diagram, ByRef idConverter As IDConverter, ByRef list As DiagramObjects, targetIsElements As Boolean, isCopyInstances As Boolean, Optional offsetList As OffsetList = Nothing, Optional commentLevel As Integer = 0, Optional classifierConverter As IDConverter = Nothing) As Integer
        ' In instance mode, targetIsElements True selects only objects whose stereotype ends in
        ' "Element" or "ElementInstance"; False selects all others, including those without a
        ' stereotype. Outside instance mode, objects already on the target diagram are excluded.
        Dim sqlCopy As String = $"SELECT t1.Object_ID, o.Classifier, t1.RectTop, t1.RectBottom, t1.RectLeft, t1.RectRight, t1.ObjectStyle, o.Stereotype, o.ParentID FROM t_diagramobjects t1, t_object o WHERE t1.Object_ID = o.Object_ID AND t1.Diagram_ID = {dgmSource.ID} AND ("
        If g_option.UseInstance Then
            If Not targetIsElements Then
                sqlCopy += "o.Stereotype IS NULL OR NOT "
            End If
            sqlCopy += "(o.Stereotype LIKE '%ElementInstance' OR o.Stereotype LIKE '%Element'))"
        Else
            sqlCopy += $" NOT EXISTS (SELECT 1 FROM t_diagramobjects t2 WHERE t1.Object_ID = t2.Object_ID AND t2.Diagram_ID = {list.DiagramID})"
        End If
        sqlCopy += " ORDER BY t1.Sequence DESC"
        Dim queryResult As New SQLQuery(sqlCopy)
        If queryResult.IsEmpty Then
            Return 0
        End If

        ' Existing objects are slid by the number of rows about to be added, before any are added.
        list.SlidePos(queryResult.Count)
        If offsetList Is Nothing Then
            offsetList = New OffsetList
        End If

        If g_option.UseInstance Then
            Return CopyInUseInstanceMode(queryResult, dgmSource, idConverter, list, targetIsElements, isCopyInstances, offsetList, commentLevel, classifierConverter)
        End If

        '非Instanceモードの場合
        Dim nextPasteX As Integer = 0
        If classifierConverter Is Nothing Then
            classifierConverter = New IDConverter
        End If

        For Each row As Xml.XmlNode In queryResult
            Dim dgmObj As New DiagramObject
            With dgmObj
                .ID = classifierConverter(CInt(row("Object_ID").InnerText))
                .DiagramID = ID
                .Left = CInt(row("RectLeft").InnerText)
                .Top = CInt(row("RectTop").InnerText)
                .Right = CInt(row("RectRight").InnerText)
                .Bottom = CInt(row("RectBottom").InnerText)
                .Style = RemoveDOIDfromStyle(row("ObjectStyle").InnerText)
                .Sequence = CInt(row("Sequence").InnerText)
                'X位置調整
                nextPasteX = Math.Max(nextPasteX, .Right)
            End With
            list.Add(dgmObj)
        Next

        'Avoid Self Connection Aggregation
        For Each dgmlnkOrg In dgmSource.DiagramLinks
            Dim connOrg As New Connector(dgmlnkOrg.ConnectorID)
            ' Only links whose client and supplier both map to themselves in the converter are
            ' copied. Links touching a remapped element are skipped.
            If Not classifierConverter(connOrg.ClientID) = connOrg.ClientID Or Not classifierConverter(connOrg.SupplierID) = connOrg.SupplierID Then
                Continue For
            End If
            Dim dgmlnkTmp = GetDiagramLinkByID(dgmlnkOrg.ConnectorID)
            dgmlnkTmp.CopyFrom(dgmlnkOrg)
            dgmlnkTmp.Update()
        Next

        ' The largest Right edge among the copied objects, used by callers as the next paste
        ' position.
        Return nextPasteX
    End Function
    Private Function CopyInUseInstanceMode(ByRef queryResult As SQLQuery, ByRef dgmSource As Diagram, ByRef idConverter As IDConverter, ByRef list As DiagramObjects, targetIsElements As Boolean, isCopyInstances As Boolean, ByRef offsetList As OffsetList, commentLevel As Integer, classifierConverter As IDConverter) As Integer
        'Instanceモード用
        Dim connectorIdAsso As New IDConverter
        Dim nextPasteX As Integer = 0
        Dim sequenceCounter As Integer = queryResult.Count()
        If classifierConverter Is Nothing Then
            classifierConverter = New IDConverter
        End If
        'Element->ElementInstance変換処理用
        Dim proot As New Package(PackageID)
        Dim elmcol As EA.Collection = proot.Elements
        'インスタンス変換
        For Each row As Xml.XmlNode In queryResult
            Dim elmOrg As EA.Element = MyGetElementByID(CInt(row("Object_ID").InnerText))
            OutputWindow.PrintToOutputWindow(String.Format(My.Resources.STRING_MERGE_INFO_ELEMENT, elmOrg.Name, elmOrg.ElementID), elmOrg.ElementID)
            'Step1 すでにインスタンスが用意されているかを調べる
            Dim elementInstanceID As Integer = 0
            Dim sqlElementInstance As String = $"SELECT o1.Object_ID, o1.Name FROM t_object o1, t_object o2, t_diagramobjects td WHERE o1.Object_ID = td.Object_ID AND NOT o1.Classifier = 0 AND o1.Classifier = o2.Classifier AND o1.Stereotype = o2.Stereotype AND o1.Object_Type = o2.Object_Type AND td.Diagram_ID = {_eaDiagram.DiagramID} AND o2.Object_ID = {elmOrg.ElementID}"
            Dim resultElementInstance As New SQLQuery(sqlElementInstance)
            If resultElementInstance.ContainsAnyValue Then
                elementInstanceID = CInt(resultElementInstance.GetValue("Row,Object_ID"))
            End If
            If elementInstanceID = 0 Then
                elementInstanceID = FindInstance(list, elmOrg, _eaDiagram.DiagramID)
            End If

            If Not elementInstanceID = 0 Then
                Dim elmExist As EA.Element = MyGetElementByID(elementInstanceID)
                Dim elmName As String = elmExist.Name
                If elmName = "" Then
                    If Not elmExist.ClassifierID = 0 Then
                        elmName = MyGetElementByID(elmExist.ClassifierID).Name
                    End If

                    If elmName = "" Then
                        elmName = $"{ConvertTypeName(elmExist.Stereotype, True)}{My.Resources.STRING_NONAME}"
                    End If
                End If
                '既に存在する
                If commentLevel = 2 Then
                    OutputWindow.PrintToOutputWindow(String.Format(My.Resources.MSG_IGNORE_ELEMNET, dgmSource.Name, elmName), elementInstanceID)
                End If
            Else
                '作成必要な場合
                If Not isCopyInstances Then
                    elementInstanceID = elmOrg.ElementID
                Else
                    elementInstanceID = CreateInstance(elmcol, elmOrg, classifierConverter)
                End If
            End If

            'Step2 ProxyConnector
            If elmOrg.Type = "ProxyConnector" Then
                Dim linkID As Integer = GetConnectorIDOfProxyConnectorByFromGUID(elmOrg.ElementID)
                If Not linkID = 0 Then
                    connectorIdAsso.Add(elmOrg.ElementID, linkID)
                End If
            End If

            'Step3 ID関連表更新
            If Not elementInstanceID = 0 Then
                idConverter.Add(elmOrg.ElementID, elementInstanceID)
            End If
        Next


        If offsetList Is Nothing Then
            offsetList = New OffsetList
        End If
        ' Read once before the loop. A -1 entry replaced inside the loop does not change this
        ' value for later rows.
        Dim globalOffset = offsetList.GetByID(-1)
        ' Second pass: positions and adds objects using the original-to-instance map built by the
        ' first pass. The map must be complete before any parent offset or parent relation is
        ' resolved.
        For Each row As Xml.XmlNode In queryResult
            Dim registerElementID As Integer
            If Not idConverter.ContainsKey(CInt(row("Object_ID").InnerText)) Then
                registerElementID = CInt(row("Object_ID").InnerText)
            Else
                registerElementID = idConverter.Item(CInt(row("Object_ID").InnerText))
            End If
            Dim dgmObj = list.FindByElementID(registerElementID)
            If Not dgmObj Is Nothing Then
                ' An object already on the target is never added again. When copying elements, an
                ' existing ElementInstance only records its position as an offset for its
                ' children. A top-level one becomes the new global offset -1.
                If Not targetIsElements Then
                    Continue For
                End If
                If row("Stereotype").InnerText = "ElementInstance" Then
                    'ポジションは更新させておく
                    Dim newOffset = offsetList.Add(CInt(row("Object_ID").InnerText), CInt(row("RectLeft").InnerText), CInt(row("RectTop").InnerText), CInt(row("RectRight").InnerText), CInt(row("RectBottom").InnerText), dgmObj)
                    If CInt(row("ParentID").InnerText) = 0 Then
                        offsetList.DeleteIfExists(-1)
                        offsetList.Add(-1, newOffset)
                    Else
                        offsetList.Add(registerElementID, newOffset)
                    End If
                End If
            Else
                dgmObj = New DiagramObject()
                With dgmObj
                    .ID = registerElementID
                    Integer.TryParse(row("Classifier").InnerText, .ClassifierID)
                    SetParentRelation(CInt(row("Object_ID").InnerText), idConverter)
                    .DiagramID = ID
                    .Left = CInt(row("RectLeft").InnerText)
                    .Top = CInt(row("RectTop").InnerText)
                    .Right = CInt(row("RectRight").InnerText)
                    .Bottom = CInt(row("RectBottom").InnerText)
                    .Style = RemoveDOIDfromStyle(row("ObjectStyle").InnerText)
                    ' Rows arrive ordered by Sequence descending, and new objects get a countdown
                    ' from the row count. With 3 new rows they get 3, 2, 1, keeping the source
                    ' stacking order.
                    .Sequence = sequenceCounter
                    Dim offsetUnit As OffsetItem = offsetList.GetByID(CInt(row("ParentID").InnerText))
                    Dim newOffset As OffsetItem = dgmObj.ApplyOffset(offsetUnit)
                    ' Top-level objects are additionally shifted right by the global offset. A
                    ' zero X factor is set to 1 so later scaling from this offset does not
                    ' collapse sizes to zero.
                    If CInt(row("ParentID").InnerText) = 0 Then
                        dgmObj.Left = dgmObj.Left + globalOffset.OffsetX
                        dgmObj.Right = dgmObj.Right + globalOffset.OffsetX
                        newOffset.OffsetX = globalOffset.OffsetX
                        If newOffset.FactorX = 0 Then
                            newOffset.FactorX = 1
                            newOffset.FactorY = 1
                        End If
                    End If
                    offsetList.Add(CInt(row("Object_ID").InnerText), newOffset)
                    sequenceCounter = sequenceCounter - 1
                    'X位置調整
                    nextPasteX = Math.Max(nextPasteX, .Right)
                End With
                list.Add(dgmObj)
            End If
        Next

        'ConnectorはOffsetListに関係なく追加する
        Dim classifierConnIdConverter As New IDConverter
        ' Every source link gets a new diagram link. A connector ID of 0 from
        ' CreateInstanceConnector falls back to the original connector.
        For Each dgmlnkOrg In dgmSource.DiagramLinks
            OutputWindow.PrintToOutputWindow($"{My.Resources.STRING_MERGE_CONNECTOR}{dgmlnkOrg.ConnectorID}", 0)

            Dim dgmlnkCpyNew = CreateNewDiagramLink()
            With dgmlnkCpyNew
                .CopyFrom(dgmlnkOrg)
                .ConnectorID = CreateInstanceConnector(idConverter, dgmlnkOrg.ConnectorID)
                If .ConnectorID = 0 Then
                    .ConnectorID = dgmlnkOrg.ConnectorID
                End If

                Dim conn As New Connector(dgmlnkOrg.ConnectorID)
                ' The path is shifted by the client's offset, else the supplier's, else the global
                ' offset -1.
                Dim p = offsetList.GetByID(conn.ClientID)
                If p.IsEmpty Then
                    p = offsetList.GetByID(conn.SupplierID)
                    If p.IsEmpty Then
                        p = offsetList.GetByID(-1)
                    End If
                End If
                .Path = p.AddOffsetToPath(dgmlnkOrg.Path)
                .Update()
                classifierConnIdConverter.Add(dgmlnkOrg.ConnectorID, .ConnectorID)
            End With
        Next

        ' Only proxy connectors whose target connector was copied above get leading-line info. The
        ' key is mapped to its instance and the value to the new connector ID.
        For Each dictConnOrgID In connectorIdAsso.Keys
            If Not classifierConnIdConverter.ContainsKey(connectorIdAsso(dictConnOrgID)) Then
                Continue For
            End If
            Connector.SetLeadingLineInfo(idConverter(dictConnOrgID), classifierConnIdConverter(connectorIdAsso.Item(dictConnOrgID)), "")
        Next

        Return nextPasteX
    End Function
    Private Function FindInstance(ByRef list As DiagramObjects, ByRef originalElement As EA.Element, targetDiagramID As Integer) As Integer
        Dim retElementID As Integer
        If list.ExistsByClassifier(originalElement.ClassifierID) Then
            retElementID = list.GetElementIDByClassifier(originalElement.ClassifierID)
            If Not retElementID = 0 Then
                'すでに見つかった
                Return retElementID
            End If
        End If

        ' Search order: a list object with the same classifier, then a list object with the same
        ' name, stereotype and "ID" tagged value, then an object on the target diagram classified
        ' by the original. Only ExternalRequirement elements in instance mode continue to the
        ' connector searches below.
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
    Private Function CreateInstanceConnector(ByRef idConverter As IDConverter, fromID As Integer) As Integer
        Dim co As New Connector(fromID)
        ' Returns 0 for connectors without a stereotype, so the caller keeps the original
        ' connector. Returns -1 when either end has no mapped instance.
        If co.Stereotype = "" Then
            Return 0
        End If

        If Not idConverter.ContainsKey(co.ClientID) OrElse Not idConverter.ContainsKey(co.SupplierID) Then
            Return -1
        End If
        ' Single quotes are doubled so stereotype and type text stays inside the SQL literal. An
        ' existing connector with the same ends, type and stereotype is reused instead of creating
        ' a duplicate.
        Dim sql As String = $"SELECT Connector_ID FROM t_connector WHERE Start_Object_ID = {idConverter.Item(co.ClientID)} AND End_Object_ID = {idConverter.Item(co.SupplierID)} AND Connector_Type = '{Replace(co.Type, "'", "''")}' AND Stereotype = '{Replace(co.Stereotype, "'", "''")}'"
        Dim query As New SQLQuery(sql)
        If query.ContainsAnyValue Then
            Return CInt(query.ToString)
        End If

        Dim newCo As New Connector(Nothing, $"MELLANEX::{co.Stereotype}")
        With newCo
            If Not idConverter.ContainsKey(co.SupplierID) OrElse Not idConverter.ContainsKey(co.ClientID) Then
                Return 0
            End If
            .SupplierID = idConverter(co.SupplierID)
            .ClientID = idConverter(co.ClientID)
            .Direction = co.Direction
            .Name = co.Name
            .Alias = co.Alias
            .Notes = co.Notes
            .Update()
            ' Only a non-empty "ID" tagged value is carried over to the new connector.
            Dim tgValue As String = co.GetTaggedValue("ID")
            If Not tgValue = "" Then
                newCo.SetTaggedValue("ID", tgValue, False)
            End If
            Return newCo.ID
        End With

    End Function
    ''' <summary>
    ''' Re-parents the instance under the instance of the original's parent. Nothing changes when
    ''' either the element or its parent has no mapping.
    ''' </summary>
    Private Sub SetParentRelation(ByVal fromID As Integer, ByRef idConverter As IDConverter)
        If Not idConverter.ContainsKey(fromID) Then
            Return
        End If
        Dim registerElementID = idConverter(fromID)

        Dim elementOfPersonaMode As EA.Element
        elementOfPersonaMode = MyGetElementByID(fromID)
        If elementOfPersonaMode.ParentID = 0 Then
            Return
        End If
        If Not idConverter.ContainsKey(elementOfPersonaMode.ParentID) Then
            Return
        End If

        Dim element As EA.Element = MyGetElementByID(registerElementID)
        element.ParentID = idConverter.Item(elementOfPersonaMode.ParentID)
        element.Update()
    End Sub
    Public Sub UpdateASIL()
        ' Locked diagrams are left unchanged.
        If _eaDiagram.IsLocked Then
            Return
        End If
        Dim asilUpdater As New DetermineASIL
        asilUpdater.UpdateDiagramASIL(Me)
    End Sub
    Public Function CreateNewDiagramObject() As DiagramObject
        Dim retObj As EA.DiagramObject = _eaDiagram.DiagramObjects.AddNew("", "")
        Return New DiagramObject(retObj)
    End Function
    Public Function CreateNewDiagramLink() As DiagramLink
        Return New DiagramLink(_eaDiagram.DiagramLinks.AddNew("", ""), Me)
    End Function
    ''' <summary>
    ''' Never returns Nothing. When no link has this connector ID, a new link is added to the
    ''' diagram.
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
    ''' Lazy iterators: the collection is refreshed each time enumeration starts.
    ''' SelectedElements.Count() followed by First() therefore refreshes twice.
    ''' </summary>
    Public ReadOnly Iterator Property DiagramObjects As IEnumerable(Of DiagramObject)
        Get
            _eaDiagram.DiagramObjects.Refresh()
            For Each dgmObj As EA.DiagramObject In _eaDiagram.DiagramObjects
                Yield New DiagramObject(dgmObj)
            Next
        End Get
    End Property
    Public ReadOnly Iterator Property SelectedElements As IEnumerable(Of EA.Element)
        Get
            _eaDiagram.SelectedObjects.Refresh()
            For Each dgmObj As EA.DiagramObject In _eaDiagram.SelectedObjects
                Yield MyGetElementByID(dgmObj.ElementID)
            Next
        End Get
    End Property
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
