' Merges the objects and links of a source diagram into this diagram. ImportDiagramElements reads
' the source's diagram objects with SQL and tells the target collection how many rows are coming.
' It then either copies the rows and their links directly, or, in an instance model, hands them to
' CopyInUseInstanceMode. That path first maps every source element to an object on this diagram in
' idConverter, found or made through CreateInstance. It then places objects using offsets kept in
' the LayoutCache and copies each link onto a connector from CreateInstanceConnector. Both paths
' return the largest right edge they placed.
Namespace DiagramTools
Partial Friend Class MellanexDiagram

    ''' <summary>
    ''' Returns 0 when the query finds no rows; otherwise it returns the largest Right of the
    ''' objects added, or whatever CopyInUseInstanceMode returns. idConverter is only filled on the
    ''' instance path.
    ''' </summary>
    Private Function ImportDiagramElements(ByRef dgmSource As MellanexDiagram, ByRef idConverter As IdRemap, ByRef list As ElementCollection, targetIsElements As Boolean, isCopyInstances As Boolean, Optional offsetList As LayoutCache = Nothing, Optional commentLevel As Integer = 0, Optional classifierConverter As IdRemap = Nothing) As Integer
        ' In an instance model, targetIsElements true keeps only objects whose stereotype ends in
        ' Element or ElementInstance, and false keeps the rest, including those with no
        ' stereotype; otherwise only objects not already on the target diagram are taken, and rows
        ' always come in descending Sequence.
        Dim sqlCopy As String = $"SELECT t1.Object_ID, o.Classifier, t1.RectTop, t1.RectBottom, t1.RectLeft, t1.RectRight, t1.ObjectStyle, t1.Sequence, o.Stereotype, o.ParentID FROM t_diagramobjects t1, t_object o WHERE t1.Object_ID = o.Object_ID AND t1.Diagram_ID = {dgmSource.DiagramId} AND ("
        If AppState.Project.IsInstanceModel Then
            If Not targetIsElements Then
                sqlCopy += "o.Stereotype IS NULL OR NOT "
            End If
            sqlCopy += "(o.Stereotype LIKE '%ElementInstance' OR o.Stereotype LIKE '%Element'))"
        Else
            sqlCopy += $" NOT EXISTS (SELECT 1 FROM t_diagramobjects t2 WHERE t1.Object_ID = t2.Object_ID AND t2.Diagram_ID = {list.DiagramId})"
        End If
        sqlCopy += " ORDER BY t1.Sequence DESC"
        Dim queryResult As New QueryResult(sqlCopy)
        If queryResult.IsEmpty Then
            Return 0
        End If

        ' Called with the row count before any row is added; the instance path numbers its new
        ' objects from that count down to 1.
        list.ShiftSequences(queryResult.RowCount)
        If offsetList Is Nothing Then
            offsetList = New LayoutCache
        End If

        If AppState.Project.IsInstanceModel Then
            Return CopyInUseInstanceMode(queryResult, dgmSource, idConverter, list, targetIsElements, isCopyInstances, offsetList, commentLevel, classifierConverter)
        End If

        '非Instanceモードの場合
        Dim nextPasteX As Integer = 0
        If classifierConverter Is Nothing Then
            classifierConverter = New IdRemap
        End If

        ' Each row is added at its source position and Sequence, and only its object ID goes
        ' through classifierConverter, which starts empty when the caller passes none.
        For Each row As Xml.XmlNode In queryResult
            Dim dgmObj As New DiagramObjectData
            With dgmObj
                .ElementId = classifierConverter(CInt(row("Object_ID").InnerText))
                .DiagramId = DiagramId
                .Left = CInt(row("RectLeft").InnerText)
                .Top = CInt(row("RectTop").InnerText)
                .Right = CInt(row("RectRight").InnerText)
                .Bottom = CInt(row("RectBottom").InnerText)
                .Style = AppState.StripIdentifiers(row("ObjectStyle").InnerText)
                .Sequence = CInt(row("Sequence").InnerText)
                'X位置調整
                nextPasteX = Math.Max(nextPasteX, .Right)
            End With
            list.AddElement(dgmObj)
        Next

        'Avoid Self Connection Aggregation
        For Each dgmlnkOrg In dgmSource.DiagramLinks
            Dim connOrg As New ConnectorWrapper(dgmlnkOrg.ConnectorId)
            ' A link is kept only when both its client and its supplier map to themselves in
            ' classifierConverter; a link with a remapped end is skipped.
            If Not classifierConverter(connOrg.ClientId) = connOrg.ClientId Or Not classifierConverter(connOrg.SupplierId) = connOrg.SupplierId Then
                Continue For
            End If
            Dim dgmlnkTmp = FindOrAddLink(dgmlnkOrg.ConnectorId)
            dgmlnkTmp.CopyFrom(dgmlnkOrg)
            dgmlnkTmp.Save()
        Next

        Return nextPasteX
    End Function
    Private Function CopyInUseInstanceMode(ByRef queryResult As QueryResult, ByRef dgmSource As MellanexDiagram, ByRef idConverter As IdRemap, ByRef list As ElementCollection, targetIsElements As Boolean, isCopyInstances As Boolean, ByRef offsetList As LayoutCache, commentLevel As Integer, classifierConverter As IdRemap) As Integer
        'Instanceモード用
        Dim connectorIdAsso As New IdRemap
        ' The three loops below must run in order: element mapping, then placement using that
        ' mapping, then links using both the mapping and the offsets.
        Dim nextPasteX As Integer = 0
        ' With rows in descending Sequence, three new rows with sequences 9, 5 and 2 get 3, 2 and
        ' 1, so they keep their source order; the counter drops only for rows that are added.
        Dim sequenceCounter As Integer = queryResult.RowCount
        If classifierConverter Is Nothing Then
            classifierConverter = New IdRemap
        End If
        'Element->ElementInstance変換処理用
        Dim ownerPackage As New PackageHandle(PackageId)
        Dim packageElements As EA.Collection = ownerPackage.PackageElements
        'インスタンス変換
        For Each row As Xml.XmlNode In queryResult
            Dim elmOrg As EA.Element = AppState.GetCachedElement(CInt(row("Object_ID").InnerText))
            'Step1 すでにインスタンスが用意されているかを調べる
            Dim elementInstanceID As Integer = 0
            ' Step 1 looks for an object on diagram dgr.DiagramID sharing the source element's
            ' nonzero classifier, its stereotype and its object type; when none matches,
            ' GetElementIdInDiagram gets a second try.
            Dim sqlElementInstance As String = $"SELECT o1.Object_ID, o1.Name FROM t_object o1, t_object o2, t_diagramobjects td WHERE o1.Object_ID = td.Object_ID AND NOT o1.Classifier = 0 AND o1.Classifier = o2.Classifier AND o1.Stereotype = o2.Stereotype AND o1.Object_Type = o2.Object_Type AND td.Diagram_ID = {dgr.DiagramID} AND o2.Object_ID = {elmOrg.ElementID}"
            Dim resultElementInstance As New QueryResult(sqlElementInstance)
            If resultElementInstance.HasRows() Then
                elementInstanceID = CInt(resultElementInstance.GetValue("Row,Object_ID"))
            End If
            If elementInstanceID = 0 Then
                elementInstanceID = GetElementIdInDiagram(list, elmOrg, dgr.DiagramID)
            End If

            ' Each "Merging element" line carries the ID of the object on this diagram, so a
            ' double-click on it finds that object.
            If Not elementInstanceID = 0 Then
                Log.WriteLog(String.Format(My.Resources.StringMergeInfoElement, elmOrg.Name, elementInstanceID), elementInstanceID)
                Dim elmExist As EA.Element = AppState.GetCachedElement(elementInstanceID)
                Dim elmName As String = elmExist.Name
                ' The name used in the skip message falls back from the element's own name to its
                ' classifier's name, then to the localized stereotype followed by the no-name
                ' text.
                If elmName = "" Then
                    If Not elmExist.ClassifierID = 0 Then
                        elmName = AppState.GetCachedElement(elmExist.ClassifierID).Name
                    End If

                    If elmName = "" Then
                        elmName = $"{AppState.LocalizeTypeName(elmExist.Stereotype, True)}{My.Resources.StringNoName}"
                    End If
                End If
                '既に存在する
                If commentLevel = 2 Then
                    ' Only commentLevel 2 reports the existing object as skipped; the merge line
                    ' above is written at every level.
                    Log.WriteLog(String.Format(My.Resources.MsgIgnoreElement, dgmSource.Name, elmName), elementInstanceID)
                End If
            Else
                '作成必要な場合
                If Not isCopyInstances Then
                    ' Without isCopyInstances the source element itself is placed, so it maps to
                    ' its own ID.
                    elementInstanceID = elmOrg.ElementID
                Else
                    elementInstanceID = CreateInstance(packageElements, elmOrg, classifierConverter)
                End If
                Log.WriteLog(String.Format(My.Resources.StringMergeInfoElement, elmOrg.Name, elementInstanceID), elementInstanceID)
            End If

            'Step2 ProxyConnector
            If elmOrg.Type = "ProxyConnector" Then
                ' A proxy connector's element and its connector are recorded, so that after the
                ' links are copied the placed proxy element can take the copied connector as
                ' classifier.
                Dim linkID As Integer = AppState.GetConnectorIdForObject(elmOrg.ElementID)
                If Not linkID = 0 Then
                    connectorIdAsso.SetMapping(elmOrg.ElementID, linkID)
                End If
            End If

            'Step3 ID関連表更新
            If Not elementInstanceID = 0 Then
                ' An element for which no object was found or made stays out of idConverter, and
                ' the placement loop then uses its source ID.
                idConverter.SetMapping(elmOrg.ElementID, elementInstanceID)
            End If
        Next


        If offsetList Is Nothing Then
            offsetList = New LayoutCache
        End If
        ' Key -1 holds the offset for top-level objects (ParentID 0); it is read once here, before
        ' an existing top-level instance below can replace the -1 entry that link paths fall back
        ' to.
        Dim globalOffset = offsetList.Get(-1)
        For Each row As Xml.XmlNode In queryResult
            Dim registerElementID As Integer
            If Not idConverter.HasMapping(CInt(row("Object_ID").InnerText)) Then
                registerElementID = CInt(row("Object_ID").InnerText)
            Else
                registerElementID = idConverter.Item(CInt(row("Object_ID").InnerText))
            End If
            Dim dgmObj = list.FindElement(registerElementID)
            If Not dgmObj Is Nothing Then
                ' An object already on this diagram is not moved, and when targetIsElements is
                ' false it is skipped; an existing ElementInstance still records how its source
                ' rectangle maps onto its current one, so related objects and links follow the
                ' same shift.
                If Not targetIsElements Then
                    Continue For
                End If
                If row("Stereotype").InnerText = "ElementInstance" Then
                    'ポジションは更新させておく
                    Dim newOffset = offsetList.Create(CInt(row("Object_ID").InnerText), CInt(row("RectLeft").InnerText), CInt(row("RectTop").InnerText), CInt(row("RectRight").InnerText), CInt(row("RectBottom").InnerText), dgmObj)
                    ' A top-level instance replaces the shared -1 entry, while a nested one is
                    ' stored under its target element ID.
                    If CInt(row("ParentID").InnerText) = 0 Then
                        offsetList.Remove(-1)
                        offsetList.Clone(-1, newOffset)
                    Else
                        offsetList.Clone(registerElementID, newOffset)
                    End If
                End If
            Else
                dgmObj = New DiagramObjectData()
                With dgmObj
                    .ElementId = registerElementID
                    ' TryParse leaves ClassifierId at 0 when the Classifier text is not a number.
                    Integer.TryParse(row("Classifier").InnerText, .ClassifierId)
                    SetParentRelation(CInt(row("Object_ID").InnerText), idConverter)
                    .DiagramId = DiagramId
                    .Left = CInt(row("RectLeft").InnerText)
                    .Top = CInt(row("RectTop").InnerText)
                    .Right = CInt(row("RectRight").InnerText)
                    .Bottom = CInt(row("RectBottom").InnerText)
                    .Style = AppState.StripIdentifiers(row("ObjectStyle").InnerText)
                    .Sequence = sequenceCounter
                    ' A new object takes the offset stored under its source parent's ID, and
                    ' stores its own offset under its source ID for its children and link ends.
                    Dim offsetUnit As LayoutNode = offsetList.Get(CInt(row("ParentID").InnerText))
                    Dim newOffset As LayoutNode = dgmObj.ApplyTransform(offsetUnit)
                    ' Top-level objects also move right by the global X offset: a source Left of
                    ' 100 with OffsetX 40 lands at 140. A stored scale of 0 is set to 1 on both
                    ' axes.
                    If CInt(row("ParentID").InnerText) = 0 Then
                        dgmObj.Left = dgmObj.Left + globalOffset.OffsetX
                        dgmObj.Right = dgmObj.Right + globalOffset.OffsetX
                        newOffset.OffsetX = globalOffset.OffsetX
                        If newOffset.ScaleX = 0 Then
                            newOffset.ScaleX = 1
                            newOffset.ScaleY = 1
                        End If
                    End If
                    offsetList.Clone(CInt(row("Object_ID").InnerText), newOffset)
                    sequenceCounter = sequenceCounter - 1
                    'X位置調整
                    nextPasteX = Math.Max(nextPasteX, .Right)
                End With
                list.AddElement(dgmObj)
            End If
        Next

        'ConnectorはLayoutCacheに関係なく追加する
        Dim classifierConnIdConverter As New IdRemap
        ' Each source link is copied onto this diagram's link of the target connector, which is
        ' added when the diagram has none. A connector ID of 0 from CreateInstanceConnector falls
        ' back to the original connector.
        For Each dgmlnkOrg In dgmSource.DiagramLinks
            Log.WriteLog($"{My.Resources.StringMergeConnector}{dgmlnkOrg.ConnectorId}", 0)

            ' A result of 0 means the source connector has no stereotype, and the link then stays
            ' on the source connector itself.
            Dim targetConnectorId As Integer = CreateInstanceConnector(idConverter, dgmlnkOrg.ConnectorId)
            If targetConnectorId = 0 Then
                targetConnectorId = dgmlnkOrg.ConnectorId
            End If
            Dim dgmlnkCpyNew = FindOrAddLink(targetConnectorId)
            With dgmlnkCpyNew
                .CopyFrom(dgmlnkOrg)

                ' Link points shift by the first non-empty offset found under the client end, then
                ' the supplier end, then key -1.
                Dim conn As New ConnectorWrapper(dgmlnkOrg.ConnectorId)
                Dim p = offsetList.Get(conn.ClientId)
                If p.IsEmpty Then
                    p = offsetList.Get(conn.SupplierId)
                    If p.IsEmpty Then
                        p = offsetList.Get(-1)
                    End If
                End If
                .Path = p.ShiftCoordinates(dgmlnkOrg.Path)
                .Save()
                classifierConnIdConverter.SetMapping(dgmlnkOrg.ConnectorId, .ConnectorId)
            End With
        Next

        ' Each recorded proxy element whose connector was copied gets the copied connector as
        ' classifier, looked up through idConverter; a proxy whose connector had no link on the
        ' source diagram is skipped.
        For Each dictConnOrgID In connectorIdAsso.Keys
            If Not classifierConnIdConverter.HasMapping(connectorIdAsso(dictConnOrgID)) Then
                Continue For
            End If
            ConnectorWrapper.SetClassifier(idConverter(dictConnOrgID), classifierConnIdConverter(connectorIdAsso.Item(dictConnOrgID)), "")
        Next

        Return nextPasteX
    End Function
    ''' <summary>
    ''' Returns 0 for a connector with no stereotype, and -1 when either end is unmapped in
    ''' idConverter. Otherwise it returns the ID of a connector already joining the mapped ends with
    ''' the same type and stereotype, or else the ID of a newly created one.
    ''' </summary>
    Private Function CreateInstanceConnector(ByRef idConverter As IdRemap, fromID As Integer) As Integer
        Dim co As New ConnectorWrapper(fromID)
        If co.Stereotype = "" Then
            Return 0
        End If

        If Not idConverter.HasMapping(co.ClientId) OrElse Not idConverter.HasMapping(co.SupplierId) Then
            Return -1
        End If
        ' Single quotes in the type and stereotype are doubled before they go into the SQL text.
        Dim sql As String = $"SELECT Connector_ID FROM t_connector WHERE Start_Object_ID = {idConverter.Item(co.ClientId)} AND End_Object_ID = {idConverter.Item(co.SupplierId)} AND Connector_Type = '{Replace(co.ConnectorType, "'", "''")}' AND Stereotype = '{Replace(co.Stereotype, "'", "''")}'"
        Dim query As New QueryResult(sql)
        If query.HasRows() Then
            Return CInt(query.ToString)
        End If

        ' The new connector's stereotype is prefixed with MELLANEX::, and it copies direction,
        ' name, alias and notes; the ID tagged value is copied after the commit, and only when it
        ' is non-empty.
        Dim newCo As New ConnectorWrapper(Nothing, $"MELLANEX::{co.Stereotype}")
        With newCo
            If Not idConverter.HasMapping(co.SupplierId) OrElse Not idConverter.HasMapping(co.ClientId) Then
                Return 0
            End If
            .SupplierId = idConverter(co.SupplierId)
            .ClientId = idConverter(co.ClientId)
            .Direction = co.Direction
            .Name = co.Name
            .Alias = co.Alias
            .Notes = co.Notes
            .CommitChanges()
            Dim tgValue As String = co.GetTaggedValue("ID")
            If Not tgValue = "" Then
                newCo.SetTaggedValue("ID", tgValue, False)
            End If
            Return newCo.ConnectorId
        End With

    End Function
    ''' <summary>
    ''' Gives the object made for fromID the parent that fromID's own parent maps to; nothing
    ''' changes when fromID is unmapped, has no parent, or has an unmapped parent.
    ''' </summary>
    Private Sub SetParentRelation(ByVal fromID As Integer, ByRef idConverter As IdRemap)
        If Not idConverter.HasMapping(fromID) Then
            Return
        End If
        Dim registerElementID = idConverter(fromID)

        Dim sourceElement As EA.Element
        sourceElement = AppState.GetCachedElement(fromID)
        If sourceElement.ParentID = 0 Then
            Return
        End If
        If Not idConverter.HasMapping(sourceElement.ParentID) Then
            Return
        End If

        Dim element As EA.Element = AppState.GetCachedElement(registerElementID)
        element.ParentID = idConverter.Item(sourceElement.ParentID)
        element.Update()
    End Sub

    ''' <summary>
    ''' Returns the source element's own ID outside an instance model, or for an element that is not
    ''' a diagram node; otherwise it adds a new element to collection and returns its ID.
    ''' </summary>
    Public Function CreateInstance(ByRef collection As EA.Collection, ByRef fromElement As EA.Element, ByRef classifierConverter As IdRemap) As Integer
        If AppState.Project.IsInstanceModel = False Then
            Return fromElement.ElementID
        End If

        If AppState.IsDiagramNode(fromElement) = False Then
            Return fromElement.ElementID
        End If

        Dim sType As String
        Dim sStereotype As String

        ' Requirements become Objects with NFSRInstance or SRInstance, chosen by whether the
        ' source stereotype contains NFSR; element classes become ElementInstance Objects;
        ' anything else keeps its type and stereotype.
        If AppState.IsRequirementElement(fromElement) Then
            sType = "Object"
            If fromElement.Stereotype.Contains("NFSR") Then
                sStereotype = "NFSRInstance"
            Else
                sStereotype = "SRInstance"
            End If
        ElseIf AppState.IsElementClass(fromElement) Then
            sType = "Object"
            sStereotype = "ElementInstance"
        Else
            sType = fromElement.Type
            sStereotype = fromElement.Stereotype
        End If

        Dim newElement As EA.Element = collection.AddNew("", sType)
        newElement.Stereotype = sStereotype
        newElement.Name = fromElement.Name
        newElement.Alias = fromElement.Alias
        newElement.Notes = fromElement.Notes
        ' A proxy connector is saved at once, with no classifier, color or tag sync.
        If newElement.Type = "ProxyConnector" Then
            newElement.Update()
            Return newElement.ElementID
        End If
        ' The classifier is the source's classifier mapped through classifierConverter, or, when
        ' the source has none, the source element itself mapped, so an instance made from a class
        ' points at that class.
        If fromElement.ClassifierID <> 0 Then
            newElement.ClassifierID = classifierConverter(fromElement.ClassifierID)
        Else
            newElement.ClassifierID = classifierConverter(fromElement.ElementID)
        End If

        ' With colorizing on, the color that SrTypes holds for the classifier's stereotype is
        ' applied, converted to BGR; a stereotype without an entry keeps the default look.
        If newElement.ClassifierID <> 0 AndAlso AppState.Project.ColorizeInstances = True Then
            Dim classifier As EA.Element = AppState.GetCachedElement(newElement.ClassifierID)
            Dim typeDef As ColorEntry = AppState.Project.SrTypes(classifier.Stereotype)
            If Not typeDef Is Nothing Then
                Dim color As Integer = typeDef.Color.ToBgr()
                newElement.SetAppearance(1, 0, color)
            End If
        End If

        ' Saved before the stereotype tags are synced from the source.
        newElement.Update()

        ElementTagHelper.SyncStereotypeTags(fromElement, newElement)

        Return newElement.ElementID
    End Function

End Class
End Namespace
