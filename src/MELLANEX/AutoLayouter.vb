' Lays out a diagram's shapes automatically in one of two ways, picked by diagram type. ELSD
' diagrams are handled top-down: exactly one top-level Element box must exist, and each box's
' children are placed inside it before their own children are placed. RTD diagrams are handled as
' an indented tree: requirements linked by Nesting connectors are placed row by row down the page.
' The optional type levels from DetermineLevelInfo and AdjustLevelInfo push each stereotype to its
' own column, and cached connector paths are written back at the end. Vertical coordinates fall as
' you go down, so Bottom is Top minus height.
Imports System.Xml

Namespace MELLANEX
Friend Class AutoLayouter
    ''' <summary>
    ''' Next free row's Top for the RTD layout; LayoutRTD resets it and each leaf row moves it down.
    ''' </summary>
    Dim _yPos As Integer
    Dim _diagramObjects As DiagramObjects
    ' Nesting 関係を保持するコネクタの経路情報を保持.
    ' レイアウト時に生成した情報が、ParentID の更新によりクリアされるために
    ' 一旦確保しておき、レイアウト後に設定をする
    ' Key: Connector ID
    ' Value: Path
    Private ReadOnly _pathInfo As Hashtable = New Hashtable
    ''' <summary>
    ''' IDs of objects already placed in the current RTD run, so an object reached through several
    ''' Nesting parents is placed only once.
    ''' </summary>
    Private _layoutedObjectIDs As IDList
    Const MAX_LEVEL As Integer = 20
    ''' <summary>
    ''' Column (level) per stereotype, filled by DetermineLevelInfo; it stays empty when layout by
    ''' type is turned off.
    ''' </summary>
    Dim _levelInfoByType As Dictionary(Of String, Integer)
    ''' <summary>
    ''' Longest chain of same-stereotype parent/child nesting found per stereotype; AdjustLevelInfo
    ''' reserves that many extra levels for the type.
    ''' </summary>
    Dim _consecutiveNumberByType As Dictionary(Of String, Integer)

    ''' <summary>
    ''' 要求図のレイアウト
    ''' </summary>
    ''' <returns></returns>
    Public Function LayoutDiagram(dgm As Diagram) As Boolean
        ' An invalid diagram is rejected before anything is saved or changed.
        If Not dgm.IsValid() Then
            Return False
        End If

        Common.g_ignoreNextUpdate = True
        dgm.Save()

        ' Every layout routine below changes shapes through this shared collection.
        _diagramObjects = New DiagramObjects(dgm, False)

        Dim result As Boolean

        If dgm.Type = "ELSD" Then
            result = LayoutELSD(dgm.ID)
        ElseIf dgm.Type = "RTD" Then
            result = LayoutRTD(dgm)
        Else
            MyMsgBox.ShowError(My.Resources.ERROR_UNSUPPORTED_DIAGRAM)
            Return False
        End If

        If Not result Then
            Return False
        End If

        ' Reached only when the chosen layout succeeds, so a failed layout returns before these
        ' changes are written.
        _diagramObjects.UpdateAll()

        Return True

    End Function

    ''' <summary>
    ''' ELSDのレイアウト
    ''' </summary>
    ''' <param name="diagramID"></param>
    ''' <returns></returns>
    Private Function LayoutELSD(diagramID As Integer) As Boolean

        ' The root is an Element class that sits on this diagram and has no parent element
        ' (ParentID 0).
        Dim Query As String = $"SELECT o.Object_ID FROM t_object o, t_diagramobjects do WHERE o.Object_ID = do.Object_ID AND o.Object_Type = 'Class' AND (o.Stereotype = 'Element' OR o.Stereotype = 'MELLANEX::Element') AND o.ParentID = 0 AND do.Diagram_ID = {diagramID}"

        Dim sq As New SQLQuery(Query)

        If sq.IsEmpty Then
            MyMsgBox.ShowError(My.Resources.ERROR_CANTFIND_TOPLEVELELEMENT)
            Return False
        End If

        ' Exactly one root is required; none and several are reported as separate errors.
        If sq.Count > 1 Then
            MyMsgBox.ShowError(My.Resources.ERROR_MULTIPLE_TOPLEVELELEMENT)
            Return False
        End If

        Dim elm = _diagramObjects.GetByElementID(CInt(sq.ToString))
        LayoutInnerElements(diagramID, elm)

        Return True

    End Function

    ''' <summary>
    ''' ELSD内部要素をレイアウト
    ''' 再帰処理
    ''' </summary>
    ''' <param name="diagramID"></param>
    ''' <param name="parentElement"></param>
    Private Sub LayoutInnerElements(diagramID As Integer, ByRef parentElement As DiagramObject)

        ' Children are ordered by their left edge, then by their ID property, so the current
        ' left-to-right order is kept when they are placed side by side.
        Dim Query As String = $"SELECT o.Object_ID FROM t_object o, t_diagramobjects do, t_objectproperties p " &
                                 $"WHERE o.Object_ID = do.Object_ID AND o.Object_Type = 'Class' AND o.Stereotype LIKE '%Element' AND o.ParentID = {parentElement.ID} " &
                                 $"AND p.Object_ID = o.Object_ID AND p.Property = 'ID' AND do.Diagram_ID = {diagramID} " &
                                 $"ORDER BY do.RectLeft, p.Value ASC"

        Dim sq As New SQLQuery(Query)

        If sq.IsEmpty Then
            Exit Sub
        End If

        ' numElm counts every row, so a row without a diagram object leaves its slot unused at the
        ' end of the parent.
        Dim numElm = sq.Count
        Dim currElm As Integer = 0

        For Each elementXML As XmlNode In sq

            Dim elm As DiagramObject = _diagramObjects.GetByElementID(CInt(elementXML("Object_ID").InnerText))
            If elm Is Nothing Then
                Continue For
            End If
            ' The child is sized before recursing, so its own children are fitted into its new
            ' bounds (depth-first).
            SetPosition(elm, parentElement, numElm, currElm)
            LayoutInnerElements(diagramID, elm)
            currElm += 1
        Next

    End Sub

    ''' <summary>
    ''' ポジションを設定
    ''' </summary>
    ''' <param name="targetElement">  </param>
    ''' <param name="parentElement"></param>
    ''' <param name="numberOfElements"></param>
    ''' <param name="pos"></param>
    Private Sub SetPosition(ByRef targetElement As DiagramObject, ByRef parentElement As DiagramObject, numberOfElements As Integer, pos As Integer)
        ' Parents smaller than 25 in either direction are left untouched, and so are their
        ' children's positions.
        If parentElement.Width < 25 Then
            Exit Sub
        End If
        If parentElement.Height < 25 Then
            Exit Sub
        End If
        ' A wide parent lays children out in a row, and a tall or square parent stacks them in a
        ' column. Row example: parent 500x100 with 3 children gives width (500-20)\3 = 160, and
        ' child 1 spans Left+180 to Left+320 with a 10 inset top and bottom.
        If parentElement.Width > parentElement.Height Then
            If parentElement.Height > 120 Then
                targetElement.Top = parentElement.Top - 80
                targetElement.Bottom = parentElement.Bottom + 10
            Else
                targetElement.Top = parentElement.Top - 10
                targetElement.Bottom = parentElement.Bottom + 10
            End If
            ' A slot narrower than 60 stops horizontal placement; the top and bottom set just
            ' above stay.
            Dim width As Integer = (parentElement.Width - 20) \ numberOfElements
            If width < 60 Then
                Exit Sub
            End If
            targetElement.Left = parentElement.Left + 20 + pos * width
            targetElement.Right = targetElement.Left + width - 20
        Else
            If parentElement.Width > 100 Then
                targetElement.Left = parentElement.Left + 20
                targetElement.Right = parentElement.Right - 20
            Else
                targetElement.Left = parentElement.Left + 10
                targetElement.Right = parentElement.Right - 10
            End If
            ' Column example: parent 200x400 with 2 children gives height (400-70)\2 = 165, and
            ' child 1 spans parent.Top-235 down to parent.Top-380. The 70 leaves room at the top
            ' of the parent.
            Dim height As Integer = (parentElement.Height - 70) \ numberOfElements
            If height < 60 Then
                Exit Sub
            End If
            targetElement.Top = parentElement.Top - 70 - pos * height
            targetElement.Bottom = targetElement.Top - height + 20
        End If


    End Sub

    ''' <summary>
    ''' RTD を要求ルートからレイアウト
    ''' </summary>
    ''' <returns></returns>
    Private Function LayoutRTD(ByRef dgm As Diagram) As Boolean
        ' Tree state is reset on every RTD layout; _pathInfo is not reset here.
        _yPos = -35
        _layoutedObjectIDs = New IDList

        DetermineLevelInfo(dgm)

        ' A return of 0 means no root requirement could be placed.
        If LayoutRequirements(dgm, Nothing, 0) = 0 Then
            MyMsgBox.ShowError(My.Resources.ERROR_LAYOUT_FAILED)
            Return False
        End If

        ' Runs after the tree walk, so the Nesting paths cached during placement are available to
        ' it.
        UpdateConnectorStyle(dgm, "Nesting", "")

        Return True

    End Function

    ''' <summary>
    ''' 要求のレイアウト
    ''' 再帰処理
    ''' </summary>
    ''' <param name="diagram"></param>
    ''' <param name="parent"></param>
    ''' <param name="level"></param>
    ''' <returns></returns>
    Private Function LayoutRequirements(ByRef diagram As Diagram, ByRef parent As DiagramObject, level As Integer) As Integer

        Dim Query As String

        ' Roots are requirements or SRInstances on the diagram with no outgoing Nesting connector.
        ' A Nesting connector starts at the child and ends at the parent.
        If level = 0 Then
            Query = $"SELECT o.Object_ID, o.Stereotype, p.Value AS ID, o.Name FROM t_object o, t_diagramobjects do, t_objectproperties p " & _
                   $"WHERE o.Object_ID = do.Object_ID AND (o.Object_Type = 'Requirement' OR o.Stereotype LIKE '%SRInstance') " & _
                   $"AND do.Diagram_ID = {diagram.ID} " &
                   $"AND p.Object_ID = o.Object_ID AND p.Property = 'ID' " &
                   $"AND NOT EXISTS (SELECT 1 FROM t_connector c WHERE c.Start_Object_ID = o.Object_ID AND c.Connector_Type = 'Nesting')"
        Else
            Query = $"SELECT o.Object_ID, c.Connector_ID, o.Stereotype, o.Name, p1.Value AS ID FROM t_object o, t_diagramobjects do, t_connector c, t_objectproperties p1 " & _
                   $"WHERE o.Object_ID = do.Object_ID AND (o.Object_Type = 'Requirement'  OR o.Stereotype LIKE '%SRInstance') " & _
                   $"AND do.Diagram_ID = {diagram.ID} " & _
                   $"AND p1.Object_ID = o.Object_ID AND p1.Property = 'ID'"
            ' Children of parent are the starts of Nesting connectors that end at it; Connector_ID
            ' is selected only here, so only children get a cached path.
            Query += $" AND c.Start_Object_ID = o.Object_ID AND c.End_Object_ID = {parent.ID} AND c.Connector_Type = 'Nesting'"
        End If

        Dim sq As New SQLQuery(Query)

        If sq.IsEmpty Then
            Return 0
        End If

        ' Rows are visited in the order the helper returns for the ID and Name columns.
        Dim list As XmlElement() = sq.SortAndReturnXmlElement("ID", "Name")
        Dim numOfLayoutedChildren As Integer = 0

        For Each el As XmlNode In list

            ' The check and the Add come before the shape lookup, so an ID is marked done even
            ' when it has no diagram object.
            If _layoutedObjectIDs.Contains(CInt(el("Object_ID").InnerText)) Then
                Continue For
            End If

            _layoutedObjectIDs.Add(el("Object_ID").InnerText)

            Dim dgmObj As DiagramObject = _diagramObjects.GetByElementID(CInt(el("Object_ID").InnerText))
            If dgmObj Is Nothing Then
                Continue For
            End If

            Dim targetWidth As Integer = dgmObj.Width
            Dim targetHeight As Integer = dgmObj.Height
            ' level is a horizontal offset in diagram units, not a depth. Each child goes
            ' levelIndent further right: 250, or 120 below a small shape.
            Dim levelIndent As Integer = 250
            Dim lvl As Integer = level
            Dim marginLeft As Integer = 20

            With dgmObj
                ' 上位に SRINstance を置く場合
                .Left = marginLeft + lvl
                ' Type columns apply only to diagrams with ParentID 0. Example: a stereotype at
                ' level 2 gives typeIndent 500, so the shape moves to Left 520 if it was further
                ' left. Its children then start from 500 + 250.
                If diagram.ParentID = 0 And _levelInfoByType.ContainsKey(el("Stereotype").InnerText) Then
                    Dim typeIndent As Integer = _levelInfoByType(el("Stereotype").InnerText) * levelIndent
                    If typeIndent + marginLeft > .Left Then
                        .Left = typeIndent + marginLeft
                        lvl = typeIndent
                    End If
                End If
                ' The node goes on the current row; its first child shares this row because _yPos
                ' moves only for leaves.
                .Top = _yPos
                ' Small shapes such as diamonds are shifted up 15 and left 40, and their children
                ' get a 120 indent instead of 250.
                If targetHeight <= 40 And targetWidth <= 50 Then
                    ' ダイアモンドのような場合は位置調整
                    .Top -= 15
                    .Left -= 40
                    levelIndent = 120
                End If
                .Right = .Left + targetWidth
                .Bottom = .Top - targetHeight
            End With

            ' Nesting コネクタの情報を事前にキャッシュ
            ' レイアウト時に生成するNesting コネクタの形状を、
            ' ParentID 更新により捨てられてしまうため
            If Not el("Connector_ID") Is Nothing Then
                ' Hashtable.Add throws on a key that is already present; the key is the connector
                ' ID as text, matching the CStr lookup in UpdateConnectorStyle.
                _pathInfo.Add(el("Connector_ID").InnerText, dgmObj.CreatePathInfo(parent))
            End If

            ' The returned count covers the whole subtree, so a node with children never advances
            ' _yPos itself. The next row comes from its last leaf.
            Dim childNum As Integer = LayoutRequirements(diagram, dgmObj, lvl + levelIndent)
            If childNum = 0 Then
                _yPos = _yPos - targetHeight - 10
            End If

            ' Each placed node adds itself plus its subtree. Example: a parent with two leaf
            ' children returns 2 from the recursion and adds 3 here.
            numOfLayoutedChildren += childNum + 1

        Next

        Return numOfLayoutedChildren

    End Function

    ''' <summary>
    ''' 接続関係の表示方法を更新
    ''' </summary>
    ''' <param name="type"></param>
    ''' <param name="stereotype"></param>
    ''' <returns></returns>
    Public Function UpdateConnectorStyle(ByRef dgm As Diagram, type As String, stereotype As String) As Boolean

        Dim doUpdate As Boolean = False

        ' Quotes in type and stereotype are doubled so they stay inside the SQL string literals.
        Dim Query As String = $"SELECT dl.ConnectorID FROM t_diagramlinks dl, t_connector c WHERE dl.ConnectorID = c.Connector_ID AND c.Connector_Type = '{Replace(type, "'", "''")}' AND dl.DiagramID = {dgm.ID}"

        If stereotype <> "" Then
            Query += $" AND c.Stereotype = '{Replace(stereotype, "'", "''")}'"
        End If

        Dim sq As New SQLQuery(Query)
        Dim idList As IDList = sq.GetIDs()

        ' Only links whose connector matched the query are changed. doUpdate records whether any
        ' link was written.
        For Each dlink As DiagramLink In dgm.DiagramLinks

            If Not idList.Contains(dlink.ConnectorID) Then
                Continue For
            End If

            Select Case type

                Case "Nesting"
                    ' An existing TREE= setting is kept; otherwise a horizontal tree style is
                    ' appended.
                    If Not dlink.Style.Contains("TREE=") Then
                        dlink.Style += "TREE=H;"
                    End If
                    ' Restores the path cached during LayoutRequirements, if one exists for this
                    ' connector.
                    If _pathInfo.ContainsKey(CStr(dlink.ConnectorID)) Then
                        dlink.Path = _pathInfo(CStr(dlink.ConnectorID))
                    End If

                Case "Association"
                    ' Links that are already hidden are skipped, so they are neither updated nor
                    ' counted.
                    If dlink.IsHidden Then
                        Continue For
                    Else
                        dlink.IsHidden = True
                    End If

            End Select

            dlink.Update()

            doUpdate = True

        Next

        ' Nesting stops here. Any other type also gets the pass below.
        If type = "Nesting" Then
            Return doUpdate
        End If

        ' Selects Association connectors that have no link on this diagram at all, whatever the
        ' type or stereotype arguments. A hidden link is created for each.
        Query = $"SELECT c.Connector_ID FROM t_connector c WHERE c.Connector_Type = 'Association' " &
               $"AND NOT EXISTS (SELECT 1 FROM t_diagramlinks dl WHERE dl.ConnectorID = c.Connector_ID AND dl.DiagramID = {dgm.ID})"

        sq = New SQLQuery(Query)

        If sq.IsEmpty Then
            Return doUpdate
        End If

        For Each connector As XmlNode In sq
            Dim dlink = dgm.CreateNewDiagramLink
            dlink.ConnectorID = connector("Connector_ID").InnerText
            dlink.IsHidden = True
            dlink.Update()
        Next

        ' True here because at least one new link was created.
        Return True

    End Function

    ''' <summary>
    ''' 種類別に階位を決定する
    ''' </summary>
    ''' <param name="dgm"></param>
    ''' <returns>Require の種類をキー、階位を値に持つマップ</returns>
    Public Function DetermineLevelInfo(ByRef dgm As Diagram) As Dictionary(Of String, Integer)
        _levelInfoByType = New Dictionary(Of String, Integer)
        _consecutiveNumberByType = New Dictionary(Of String, Integer)

        ' With the option off, both maps stay empty, so LayoutRequirements applies no type
        ' columns.
        If Not g_option.LayoutByType Then
            Return _levelInfoByType
        End If

        Dim layoutedReqIds As IDList = New IDList
        Dim parentID As Integer = 0
        Dim parentType As String = ""
        ' The list of visited IDs is shared across the whole walk, so a requirement reachable from
        ' two parents is counted once, at the first depth met.
        DetermineLevelInfoRecursive(dgm, 0, parentID, parentType, 0, layoutedReqIds)
        AdjustLevelInfo()

        Return _levelInfoByType
    End Function

    ''' <summary>
    ''' Diagram 上の要求階層を探索し、要求の種類への深さを _levelInfoByType に設定する
    ''' </summary>
    ''' <param name="parentID"></param>
    ''' <param name="parentType"></param>
    ''' <param name="dgm"></param>
    ''' <param name="level"></param>
    ''' <param name="consecutiveCount"></param>
    Private Sub DetermineLevelInfoRecursive(ByRef dgm As Diagram, level As Integer, ByRef parentID As Integer, parentType As String,
                                            consecutiveCount As Integer, ByRef addedIDs As IDList)

        Dim Query As String

        ' _levelInfoByType に階位を設定するルール
        ' すでに階位が設定されている場合、それが深い方を採用する
        ' Requirement であれば Stereotype が異なっても階位を設定する
        ' SRInstance は, レイアウトルールが確定できていないので, Stereotype が異なるときのみ階位を設定する
        If level = 0 Then
            ' Roots are selected the same way as in LayoutRequirements, but SRInstance is matched
            ' by exact stereotype here.
            Query = $"SELECT o.Object_ID, o.Stereotype FROM t_object o, t_diagramobjects do " &
                     $"WHERE o.Object_ID = do.Object_ID AND (o.Object_Type = 'Requirement' OR o.Stereotype = 'SRInstance') " &
                     $"AND do.Diagram_ID = {dgm.ID} AND NOT EXISTS (SELECT Connector_ID FROM t_connector c " &
                     $"WHERE c.Start_Object_ID = o.Object_ID AND c.Connector_Type = 'Nesting')"
        Else
            Query = $"SELECT o.Object_ID, o.Stereotype FROM t_object o, t_diagramobjects do, t_connector c " &
                     $"WHERE o.Object_ID = do.Object_ID AND (o.Object_Type = 'Requirement' OR o.Stereotype = 'SRInstance') " &
                     $"AND do.Diagram_ID = {dgm.ID} AND c.Start_Object_ID = o.Object_ID AND c.End_Object_ID = {parentID} AND c.Connector_Type = 'Nesting'"
        End If

        Dim sq As New SQLQuery(Query)
        If sq.IsEmpty Then
            Return
        End If

        For Each el As XmlNode In sq
            Dim objectID As Integer = CInt(el("Object_ID").InnerText)
            If (addedIDs.Contains(objectID)) Then
                Continue For
            End If
            addedIDs.Add(objectID)
            Dim type As String = el("Stereotype").InnerText
            Dim consecutiveForType As Integer = 0
            ' A type differing from its parent's records the deepest level seen. A same-type child
            ' records only the run length. Example: A at level 0, then B, B, B nested below it,
            ' gives B level 1 and a consecutive count of 2.
            If type <> parentType Then
                If Not _levelInfoByType.ContainsKey(type) OrElse _levelInfoByType(type) < level Then
                    _levelInfoByType(type) = level
                End If
            Else
                consecutiveForType = consecutiveCount + 1
                If Not _consecutiveNumberByType.ContainsKey(type) OrElse _consecutiveNumberByType(type) < consecutiveForType Then
                    _consecutiveNumberByType(type) = consecutiveForType
                End If
            End If
            ' consecutiveForType is 0 after a type change, so a run count restarts whenever the
            ' stereotype changes.
            DetermineLevelInfoRecursive(dgm, level + 1, objectID, type, consecutiveForType, addedIDs)
        Next
    End Sub

    ''' <summary>
    ''' 階位の重複がある場合に解消する
    ''' </summary>
    Private Sub AdjustLevelInfo()

        ' 区画するレベル
        Dim levelInfoList(MAX_LEVEL) As String

        ' 使用するレベル
        Dim levelInfoEntry = New StringList

        Dim typeList = New StringList
        For Each type As String In _levelInfoByType.Keys
            typeList.Add(type)
        Next
        ' Each level is given to the first unplaced type, in key order, whose recorded level is
        ' not deeper than it. A type with a run of n fills n+1 levels, and lvl jumps past them.
        For lvl As Integer = 0 To MAX_LEVEL
            For Each type As String In _levelInfoByType.Keys
                If levelInfoEntry.Contains(type) Then
                    Continue For
                End If
                If _levelInfoByType(type) > lvl Then
                    Continue For
                End If
                If Not _consecutiveNumberByType.ContainsKey(type) Then
                    levelInfoList(lvl) = type
                Else
                    ' Example: B at level 1 with run 1 fills levels 1 and 2, so the next type
                    ' placed lands at 3.
                    For insert As Integer = lvl To lvl + _consecutiveNumberByType(type)
                        levelInfoList(insert) = type
                    Next
                    lvl += _consecutiveNumberByType(type)
                End If
                levelInfoEntry.Add(type)
                Exit For
            Next
            ' 全階位調整完了で終了
            If levelInfoEntry.Count = typeList.Count Then
                Exit For
            End If
        Next
        ' Each type moves to the first slot at or above its recorded level that holds it. Example:
        ' A=0 and B=C=1 with no runs give A 0, B 1, C 2, if B is enumerated first.
        For Each type As String In typeList
            Dim currLevel = _levelInfoByType(type)
            For lvl As Integer = currLevel To MAX_LEVEL
                If levelInfoList(lvl) <> type Then
                    Continue For
                End If
                _levelInfoByType(type) = lvl
                Exit For
            Next
        Next
        Return
    End Sub

End Class

End Namespace
