' Narrows what the current diagram shows through its FilterElements setting, in two ways.
' ShowRelatedRequirement collects the selected requirement and whatever its connectors lead to.
' ApplyFilterByTypeAndTerm collects diagram objects by kind and by an optional search term. Both
' gather object IDs into an IDList and pass it to ApplyFilter. _diagram remembers which diagram
' was filtered last, so moving to a different diagram first clears the old one's filter.
Imports EA

Namespace MELLANEX
Friend Class ColorChanger

    ''' <summary>
    ''' Diagram whose filter this instance last set; GetElementsInDiagram and the search queries
    ''' read it.
    ''' </summary>
    Dim _diagram As Diagram

    Public Sub SetDiagram(ByRef dgm As Diagram)
        ' The same diagram keeps its filter; a different one has its old filter cleared before the
        ' switch.
        If _diagram IsNot Nothing Then
            '  同じ図が設定されていればリターン
            If dgm.ID = _diagram.ID Then
                Exit Sub
            End If
            ResetCurrentColor()
        End If
        _diagram = dgm
    End Sub

    Public Sub ResetCurrentColor()

        ' Does nothing until a diagram has been set.
        If _diagram Is Nothing Then
            Exit Sub
        End If

        ' クリア
        _diagram.FilterElements = ""

    End Sub

    ''' <summary>
    ''' 選択対象を基準にフィルター
    ''' </summary>
    ''' <param name="selectedElementGUID">フォーカスを当てる要素のGUID</param>
    Public Sub ShowRelatedRequirement(selectedElementGUID As String)

        Dim dgm As Diagram = Diagram.CurrentDiagram()
        If Not dgm.IsValid Then
            Exit Sub
        End If

        ' An empty selection clears the filter, reloads the diagram and asks the user to pick a
        ' requirement.
        If selectedElementGUID = "" Then
            ResetCurrentColor()
            dgm.Reload()
            MyMsgBox.ShowError(My.Resources.MSG_SELECT_REQUIREMENT)
            Exit Sub
        End If

        ' Must run before GetElementsInDiagram, which reads _diagram.
        SetDiagram(dgm)

        Dim Elem As Element = g_repository.GetElementByGuid(selectedElementGUID)
        Dim bNeedApplyNFSR As Boolean = False

        '   選択された要素が SR インスタンスであり、参照している SR が NFRS だった場合
        If Elem.Stereotype.Contains("SRInstance") Then
            ' A ClassifierID of 0 means the instance has no classifier to check.
            If Elem.ClassifierID <> 0 Then
                Dim refElm As Element = MyGetElementByID(Elem.ClassifierID)
                If refElm.Stereotype.Contains("NFSR") Then
                    bNeedApplyNFSR = True
                End If
            End If
        End If

        ' The selected element is always part of the result.
        Dim idList As IDList = New IDList() From {
            Elem.ElementID
        }

        ' 　NFSR がを選択した場合
        If Elem.HasStereotype("MELLANEX::NFSR") Or bNeedApplyNFSR Then

            ' The NFSR route adds the proxy connector element plus the client and supplier
            ' elements, and does not walk connectors.
            Dim n As MyNFSR = New MyNFSR(Elem)
            idList.Add(n.GetProxyConnectorElementID())
            idList.Add(n.GetClientElementIDs(False))
            idList.Add(n.GetSupplierElementIDs(False))

        Else

            ' 　SR の場合

            ' 　影響する要素の選択
            GetRelatedRequirement(Elem, idList, "Source")
            ' The three passes share idList, so an element reached in one pass is not walked again
            ' in a later one. The last pass adds both ends of each connector of the selected
            ' element only, without recursion.
            GetRelatedRequirement(Elem, idList, "Target")

            ' 　関係する要件の選択
            GetRelatedRequirement(Elem, idList, "")

        End If

        '  図内の要素に限定
        idList.Add(GetElementsInDiagram())

        '  色変更
        ApplyFilter(idList)

    End Sub

    ''' <summary>
    ''' 表示されているすべての要件、要素を抽出
    ''' </summary>
    ''' <returns></returns>
    Private Function GetElementsInDiagram() As IDList
        ' Returns an empty list when no diagram is set.
        If _diagram Is Nothing Then
            Return New IDList
        End If
        Dim Query As String = $"SELECT d.Object_ID FROM t_diagramobjects d, t_object o WHERE o.Object_ID = d.Object_ID AND ((o.Object_Type = 'Class' AND o.Stereotype LIKE '%Element') OR (o.Object_Type = 'Object' AND o.Stereotype LIKE '%ElementInstance')) AND d.Diagram_ID = {_diagram.ID}"
        Dim sq As SQLQuery = New SQLQuery(Query)
        Return sq.GetIDs
    End Function

    ''' <summary>
    ''' 　選択された SR に関係のある SR、及び要素を抽出
    ''' </summary>
    ''' <param name="elem"></param>
    ''' <param name="elementIDs"></param>
    ''' <param name="direction"></param>
    Private Sub GetRelatedRequirement(ByRef elem As Element, ByRef elementIDs As IDList, direction As String)

        ' Marking elem first means a connector leading back to it is skipped, which ends cycles.
        elementIDs.Add(elem.ElementID)

        For Each conn As EA.Connector In elem.Connectors

            ' 制約図上の要求と, 要求と要素の link のみを返す
            Dim bFollow As Boolean = False
            ' For a requirement, the directional passes follow only Interaction connectors; other
            ' connectors are skipped there but still collected in the "" pass. For other elements
            ' bFollow stays False, so directional passes add nothing beyond elem.
            If IsMELLANEXRequirement(elem, False) OrElse elem.HasStereotype("MELLANEX::ExternalRequirement") OrElse elem.Stereotype = "DividedPoint" Then
                If conn.Stereotype = "Interaction" Then
                    bFollow = True
                Else
                    If direction <> "" Then
                        Continue For
                    End If
                End If
            End If

            Dim newelm As Element

            ' Source walks from client to supplier. Example: A -Interaction-> B -Interaction-> C
            ' walked from A collects A, B and C.
            If direction = "Source" And conn.ClientID = elem.ElementID Then
                If elementIDs.Contains(conn.SupplierID) Then
                    Continue For
                End If
                If bFollow Then
                    newelm = MyGetElementByID(conn.SupplierID)
                    GetRelatedRequirement(newelm, elementIDs, direction)
                End If

            ElseIf direction = "Target" And conn.SupplierID = elem.ElementID Then
                If elementIDs.Contains(conn.ClientID) Then
                    Continue For
                End If
                If bFollow Then
                    newelm = MyGetElementByID(conn.ClientID)
                    GetRelatedRequirement(newelm, elementIDs, direction)
                End If
            ElseIf direction = "" Then
                If Not elementIDs.Contains(conn.ClientID) Then
                    elementIDs.Add(conn.ClientID)
                End If
                If Not elementIDs.Contains(conn.SupplierID) Then
                    elementIDs.Add(conn.SupplierID)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' 選択された種類の要求/要素に表示を絞る
    ''' </summary>
    ''' <param name="bSR"></param>
    ''' <param name="bElement"></param>
    ''' <param name="bReqGroup"></param>
    ''' <param name="bNote"></param>
    ''' <param name="bOther"></param>
    Public Sub ApplyFilterByTypeAndTerm(bSR As Boolean, bElement As Boolean, bReqGroup As Boolean, bNote As Boolean, bOther As Boolean, searchTerm As String)

        Dim dgm As Diagram = Diagram.CurrentDiagram()

        If Not dgm.IsValid Then
            MyMsgBox.ShowError(My.Resources.MSG_OPEN_TARGETDIAGRAM)
            Exit Sub
        End If
        SetDiagram(dgm)

        Dim Query As String

        ' An empty term takes every object on the diagram and filters by kind alone.
        If searchTerm = "" Then
            '   検索キーワードが空の場合、全 Object 検索をスキップ
            Query = $"SELECT o.Object_ID , o.Object_Type, o.Stereotype FROM t_object o, t_diagramobjects do WHERE o.Object_ID = do.Object_ID AND do.Diagram_ID = {_diagram.ID}"
        Else
            ' Quotes are doubled so the term stays inside the LIKE literals.
            Dim escapedTerm As String = Replace(searchTerm, "'", "''")
            Query = $"SELECT o.Object_ID, o.Object_Type, o.Stereotype FROM t_object o, t_object classifier, t_diagramobjects do WHERE o.Object_ID = do.Object_ID AND do.Diagram_ID = {_diagram.ID}"
            ' An object matches on its own name or note when it has no classifier, or on its
            ' classifier's name or note when it has one.
            Query += $" AND ((o.Classifier = 0 AND o.Name LIKE '%{escapedTerm}%') OR (o.Classifier = classifier.Object_ID AND classifier.Name LIKE '%{escapedTerm}%') OR (o.Classifier = 0 AND o.Note LIKE '%{escapedTerm}%') OR (o.Classifier = classifier.Object_ID AND classifier.Note LIKE '%{escapedTerm}%'))"
            '  ID をキーとした起動もサポート
            Query += $" UNION SELECT o.Object_ID, o.Object_Type, o.Stereotype FROM t_object o, t_diagramobjects do, t_objectproperties op WHERE op.Object_ID = o.Object_ID AND op.Property = 'ID' AND op.Value LIKE '%{escapedTerm}%' AND o.Object_ID = do.Object_ID AND do.Diagram_ID = {_diagram.ID}"
        End If

        ' The UNION also matches objects whose ID property contains the term, and removes
        ' duplicate rows.
        Dim sq As SQLQuery = New SQLQuery(Query)

        If sq.IsEmpty Then
            ' No matching rows means ApplyFilter gets Nothing rather than an empty list.
            ApplyFilter(Nothing)
            Exit Sub
        End If

        Dim elementIDs As IDList = New IDList

        For Each elm As Xml.XmlNode In sq

            ' Rows that no case claims, or whose stereotype does not match, fall through to
            ' bOther. Example: a Class without an Element suffix counts as Other, and a Decision
            ' with any stereotype counts under bSR.
            Select Case elm("Object_Type").InnerText

                Case "Class"
                    If elm("Stereotype").InnerText.EndsWith("Element") Then
                        If bElement Then
                            elementIDs.Add(elm("Object_ID").InnerText)
                        End If
                        Continue For
                    End If

                Case "Requirement"
                    If bSR Then
                        elementIDs.Add(elm("Object_ID").InnerText)
                    End If
                    Continue For

                Case "Object"
                    If elm("Stereotype").InnerText.EndsWith("ElementInstance") Then
                        If bElement Then
                            elementIDs.Add(elm("Object_ID").InnerText)
                        End If
                        Continue For
                    End If
                    If elm("Stereotype").InnerText.EndsWith("SRInstance") Then
                        If bSR Then
                            elementIDs.Add(elm("Object_ID").InnerText)
                        End If
                        Continue For
                    End If

                Case "Note"
                    If bNote Then
                        elementIDs.Add(elm("Object_ID").InnerText)
                    End If
                    Continue For

                Case "UseCase"
                    If elm("Stereotype").InnerText.EndsWith("RequirementGroup") Then
                        If bReqGroup Then
                            elementIDs.Add(elm("Object_ID").InnerText)
                        End If
                        Continue For
                    End If
                Case "Decision"
                    If elm("Stereotype").InnerText <> "" Then
                        If bSR Then
                            elementIDs.Add(elm("Object_ID").InnerText)
                        End If
                        Continue For
                    End If
            End Select

            ' Reached for unmatched rows only; every matched case has already continued the loop.
            If bOther Then
                elementIDs.Add(elm("Object_ID").InnerText)
                Continue For
            End If

        Next

        ' The IDs collected here are not combined with the diagram's element shapes, unlike in
        ' ShowRelatedRequirement.
        ApplyFilter(elementIDs)

    End Sub


End Class
End Namespace
