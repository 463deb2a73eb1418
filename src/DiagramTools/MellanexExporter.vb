' Builds an XML export of repository diagrams and saves it to a file the user picks. BeginExport
' asks for the file, resets the GUID map and creates the document skeleton. ExportDiagram is then
' called for each diagram and appends one diagram element. Within it, drawn elements are written
' under a type node, and connectors go to WriteRelation. SaveDocument adds the namespace and
' writes the file. The document, the current diagram's type and relation nodes, and the
' per-diagram sets instanceNames and drawnElementIds are shared by all of these methods, so
' BeginExport must precede the rest.
Imports System.Drawing
Imports System.Windows.Forms

Namespace DiagramTools
Partial Friend Class MellanexExporter

#Region "変数宣言"
    '// 出力先のファイル名
    Private targetFileName As String = ""

    ''' <summary>
    ''' Created in BeginExport and written to disk by SaveDocument; every other method appends to
    ''' it.
    ''' </summary>
    Private doc As Xml.XmlDocument

    ''' <summary>
    ''' Created once in CreateDocumentRoot; each ExportDiagram call appends one diagram element
    ''' under it.
    ''' </summary>
    Private diagramsNode As XmlNodeWrapper
    Private selecteddiagram As MellanexDiagram
    ''' <summary>
    ''' Type node of the diagram being written; every Create* function appends its item here.
    ''' </summary>
    Private typeNode As XmlNodeWrapper
    Private relationNode As XmlNodeWrapper
    ''' <summary>
    ''' GUIDs of elements already written for the current diagram, so each element produces at most
    ''' one item node.
    ''' </summary>
    Private instanceNames As List(Of String)
    ''' <summary>
    ''' IDs of drawn elements plus their classifiers, filled by RegisterDrawnElements and used to
    ''' decide whether a parent link is written.
    ''' </summary>
    Private drawnElementIds As IdSet

#End Region


#Region "1.SCDLファイル作成処理関連"
    '********************************************************************************************
    '* 機能概要  ：SCDLファイルの作成
    '* 戻り値    ：処理結果 True:処理完了  False:キャンセルされた
    '* 備考      ：
    '*********************************************************************************************
    Public Function BeginExport() As Boolean

        'ファイル保存処理
        ChooseTargetFile()
        ' ChooseTargetFile leaves the name empty when the dialog is cancelled, so nothing is built.
        If targetFileName = "" Then
            Return False
        End If

        ' A fresh map for each export run, created only after the user has confirmed a file.
        AppState.IdsByGuid = New ElementGuidMap()

        '------------------------------------------------------------
        ' 出力すべき情報を収集する
        '-----------------------------------------------------------
        ' XML領域を確保する
        doc = New Xml.XmlDocument

        ' XMLの宣言を書き込む
        doc.AppendChild(doc.CreateProcessingInstruction("xml", "version='1.0' encoding='UTF-8'"))

        ' Creates the mellanex root and the diagrams container. ExportDiagram and SaveDocument both
        ' need it, so BeginExport must run first.
        CreateDocumentRoot()

        ' True only means the skeleton exists; ExportDiagram and SaveDocument still have to be
        ' called.
        Return True
    End Function

    Public Sub SaveDocument()

        'Add Xml Space
        Dim rootElement = doc.Item("mellanex")
        Dim rootNode As XmlNodeWrapper = XmlNodeWrapper.Wrap(rootElement)
        ' The namespace is set as a plain attribute on the root just before saving, after all
        ' diagrams have been appended.
        rootNode.SetAttribute("xmlns", My.Resources.XmlNs)

        'XMLを上書き保存する
        doc.Save(targetFileName)

        'SCDL作成完了後のメッセージ出力
        Dialogs.ShowInfo(My.Resources.MsgExportFinished)

    End Sub

    ''' <summary>
    ''' Sets targetFileName only when the dialog returns OK; otherwise the field keeps its current
    ''' value.
    ''' </summary>
    Private Sub ChooseTargetFile()

        Using saveDialog As SaveFileDialog = New SaveFileDialog

            ' ファイルの種類を設定
            saveDialog.Filter = My.Resources.StringFilterXmlFile

            ' ダイアログを表示する
            If saveDialog.ShowDialog(New ProcessWindow()) <> DialogResult.OK Then
                Return
            End If

            ' 選択されたファイル名を取得する
            targetFileName = saveDialog.FileName

        End Using
    End Sub

    ''' <summary>
    ''' Resets the UUID cache, instanceNames and drawnElementIds so each diagram is written
    ''' independently, even when the same element appears on several diagrams.
    ''' </summary>
    Public Sub ExportDiagram(reldia As MellanexDiagram)
        AppState.Uuids = New GuidCache()
        instanceNames = New List(Of String)
        drawnElementIds = New IdSet()
        Me.selecteddiagram = reldia
        WriteDiagram()
    End Sub

    ''' <summary>
    ''' The model id is the project GUID, and the name is taken from the repository connection
    ''' string by ProjectName.
    ''' </summary>
    Private Sub CreateDocumentRoot()
        Dim docroot As XmlNodeWrapper = New XmlNodeWrapper(doc, "mellanex")
        docroot.SetAttribute("version", "1.0")
        Dim model As XmlNodeWrapper = docroot.AddElement("model")
        model.SetAttribute("id", AppState.Repository.ProjectGUID)
        model.SetAttribute("name", ProjectName())

        '<documentation>
        Dim modeldoc As XmlNodeWrapper = model.AddElement("documentation")
        modeldoc.SetAttribute("documentVersion", "")
        modeldoc.SetAttribute("description", "")
        modeldoc.SetAttribute("author", "")
        ' The other documentation attributes stay empty; the timestamp is the current local time
        ' in the current culture's default format.
        modeldoc.SetAttribute("timestamp", Now.ToString())
        '</documentation>

        ' < diagrams >
        Me.diagramsNode = model.AddElement("diagrams")

        ' < extensions >
        Dim expr As XmlNodeWrapper = model.AddElement("extensions")
        Dim extension As XmlNodeWrapper = expr.AddElement("extension")
        extension.SetAttribute("exportVendor", "Enterprise Architect MELLANEX Add-in")
        Dim information As XmlNodeWrapper = extension.AddElement("information")
        information.SetAttribute("version", My.Application.Info.Version.ToString)
        ' </ extensions >
    End Sub

    Private Sub WriteDiagram()
        ' <diagram>
        Dim diaroot As XmlNodeWrapper = diagramsNode.AddElement("diagram")
        diaroot.SetAttribute("uuid", GetDiagramGuid(selecteddiagram.DiagramGuid))
        diaroot.SetAttribute("name", selecteddiagram.Name)
        diaroot.SetAttribute("text", selecteddiagram.Notes)
        If selecteddiagram.Stereotype <> "" Then
            diaroot.AddProperty("SafetyGoal", selecteddiagram.Stereotype)

        End If
        ' <type>
        Me.typeNode = diaroot.AddElement("type")
        ' <relation>
        Me.relationNode = diaroot.AddElement("relation")

        ' Must run before WriteDiagramObjects: it registers SyncUUID values and fills
        ' drawnElementIds, which the parent checks in the Create* functions read.
        RegisterDrawnElements()

        WriteDiagramObjects()

    End Sub

    ''' <summary>
    ''' Single quotes in the GUID are doubled so it stays a valid SQL string literal.
    ''' </summary>
    Private Function GetDiagramGuid(ByVal orgGuid As String) As String
        Dim sc As QueryResult = New QueryResult(String.Format("SELECT Description FROM t_xref WHERE Name = 'MELLANEX_uuidInfo' AND Client = '{0}'", Replace(orgGuid, "'", "''")))
        ' Without an MELLANEX_uuidInfo cross reference, the diagram's own GUID is used.
        If sc.IsEmpty() Then
            Return orgGuid
        Else
            ' When a MELLANEX_uuidInfo cross reference exists, its stored value replaces the
            ' diagram GUID as the exported uuid.
            Return sc.GetValue("Row")
        End If
    End Function

    Private Sub RegisterDrawnElements()
        'Priorityの高い図に記載されているオブジェクトのUUIDを事前検索.図に描かれている<<Other>>が検索で先にヒットするのを防ぐため
        drawnElementIds.Clear()
        ' drawnElementIds holds the drawn elements plus their classifiers. A parent link is
        ' written only to a member of this set.
        For Each drow As DiagramObjectData In selecteddiagram.DiagramObjects
            drawnElementIds.Add(drow.ElementId)

            Dim tempele As EA.Element = AppState.GetCachedElement(drow.ElementId)
            RegisterSyncUuid(tempele)

            ' ClassifierID 0 means the element has no classifier, so only the element itself is
            ' recorded. For example, an instance with ClassifierID 12 adds both its own ID and 12.
            If tempele.ClassifierID = 0 Then
                Continue For
            End If

            Dim tempele2 As EA.Element = AppState.GetCachedElement(tempele.ClassifierID)
            If tempele2 Is Nothing Then Continue For
            RegisterSyncUuid(tempele2)
            drawnElementIds.Add(tempele2.ElementID)
        Next

    End Sub

    ''' <summary>
    ''' 図に描かれているオブジェクトそれぞれに適した要素を<<Extention Box>>内に表現
    ''' </summary>
    Private Sub WriteDiagramObjects()

        ' First pass: write items and register their UUIDs. Connectors are written only in the
        ' second pass, after every drawn element's UUID is known.
        For Each drow As DiagramObjectData In selecteddiagram.DiagramObjects
            Dim tempele As EA.Element = AppState.GetCachedElement(drow.ElementId)
            Dim targetNode As XmlNodeWrapper = CreateItemElement(tempele)
            If targetNode Is Nothing Then Continue For

            ' For an instance, targetNode belongs to its classifier, so the instance ID is mapped
            ' to the classifier node's uuid.
            AppState.Uuids.Register(tempele.ElementID, targetNode.GetAttribute("uuid"))
            targetNode.AddGraphicsInfo(drow)

            Dim source As EA.Element = tempele
            ' In an instance model, tagged values and parent requirements come from the instance's
            ' classifier rather than the instance.
            If AppState.Project.IsInstanceModel And tempele.Stereotype.Contains("Instance") Then
                source = AppState.GetCachedElement(tempele.ClassifierID)
            End If
            targetNode.AddTaggedValues(source)
            targetNode.AddParentRequirements(source)

        Next

        For Each drow As DiagramObjectData In selecteddiagram.DiagramObjects
            Dim tempele As EA.Element = AppState.GetCachedElement(drow.ElementId)
            For Each conn As EA.Connector In tempele.Connectors
                ' Only connectors whose client end is this drawn element are written, so each one
                ' is handled once. A connector whose client is not on the diagram is skipped.
                If conn.ClientID <> tempele.ElementID Then
                    Continue For
                End If

                WriteRelation(New ConnectorWrapper(conn))
            Next

        Next

    End Sub

    ''' <summary>
    ''' 要素ごとに適した方法で<<object>>をつくる
    ''' </summary>
    ''' <remarks>対象のタイプごとに処理を変える</remarks>
    Public Function CreateItemElement(tempele As EA.Element) As XmlNodeWrapper

        ' A repeated GUID returns Nothing, and the caller then skips the object. For example, if a
        ' classifier is drawn before its instance, the instance's recursive call finds the
        ' classifier already listed. The instance is then not written.
        If instanceNames.Contains(tempele.ElementGUID) Then
            Return Nothing
        End If

        instanceNames.Add(tempele.ElementGUID)

        ' Dispatches on type and stereotype. Unsupported combinations return Nothing, but their
        ' GUID has already been recorded above.
        Select Case tempele.Type
            Case "Requirement"
                If tempele.Stereotype = "NFSR" Then
                    Return CreateNfsr(tempele)
                Else
                    Return CreateRequirement(tempele)
                End If
            Case "Class"
                If tempele.Stereotype <> "Element" Then
                    Return Nothing
                Else
                    Return CreateElement(tempele)
                End If
            Case "UseCase"
                If tempele.Stereotype <> "RequirementGroup" Then
                    Return Nothing
                Else
                    Return CreateRequirementGroup(tempele)
                End If
            Case "Object" 'Instance
                If tempele.ClassifierID = 0 Then Return Nothing
                If tempele.Stereotype.Contains("Instance") = False Then Return Nothing

                ' An instance is exported as its classifier's node. The instance contributes only
                ' its weight and, for SRInstance, its parent link.
                Dim _bi As XmlNodeWrapper = CreateItemElement(AppState.GetCachedElement(tempele.ClassifierID))
                If _bi Is Nothing Then Return Nothing
                _bi.AddWeight(tempele)

                If tempele.Stereotype.Contains("SRInstance") = False Then Return _bi
                _bi.AddParent(tempele, drawnElementIds.Contains(tempele.ParentID))
                Return _bi
            Case "Decision"
                If tempele.Stereotype <> "ExternalRequirement" Then
                    Return Nothing
                Else
                    Return CreateRequirement(tempele)
                End If
            Case Else
                Return Nothing
        End Select

    End Function

    Private Function CreateRequirement(pEle As EA.Element) As XmlNodeWrapper
        Dim _bi As XmlNodeWrapper = typeNode.AddElement("requirement")
        _bi.AddElementAttributes(pEle)
        _bi.SetAttribute("type", pEle.Stereotype)

        ' In an instance model, weight and parent usually come from the instance through the
        ' Object case. Decision elements always write them here.
        If AppState.Project.IsInstanceModel = False Or pEle.Type = "Decision" Then
            _bi.AddWeight(pEle)
            _bi.AddParent(pEle, drawnElementIds.Contains(pEle.ParentID))
        End If


        ' Only a tagged value exactly equal to "true" gives isAllocated="false"; a missing tag or
        ' any other value gives "true".
        Dim isolatedFlagTV As EA.TaggedValue = DirectCast(pEle.TaggedValues.GetByName("isolated"), EA.TaggedValue)
        If isolatedFlagTV IsNot Nothing AndAlso isolatedFlagTV.Value = "true" Then
            _bi.SetAttribute("isAllocated", "false")
        Else
            _bi.SetAttribute("isAllocated", "true")
        End If

        _bi.AddExtensions(pEle)

        Return _bi
    End Function
    ''' <summary>
    ''' NFSR requirements are exported as constraints with weight but no parent link.
    ''' </summary>
    Private Function CreateNfsr(pEle As EA.Element) As XmlNodeWrapper
        Dim _bi As XmlNodeWrapper = typeNode.AddElement("constraint")
        _bi.AddElementAttributes(pEle)
        _bi.SetAttribute("type", "NFSR")
        _bi.AddWeight(pEle)
        _bi.AddExtensions(pEle)
        Return _bi
    End Function
    Private Function CreateElement(pEle As EA.Element) As XmlNodeWrapper
        Dim _bi As XmlNodeWrapper = typeNode.AddElement("element")
        _bi.AddElementAttributes(pEle)
        _bi.AddWeight(pEle)

        ' Top-level elements get an empty parent_uuid attribute.
        If pEle.ParentID = 0 Then
            _bi.AddAttribute("parent_uuid", "")
            _bi.AddExtensions(pEle)
            Return _bi
        End If

        Dim orgParent As EA.Element = AppState.GetCachedElement(pEle.ParentID)
        ' A parent reference is written only when the parent is drawn or is a drawn element's
        ' classifier. Otherwise parent_uuid is left empty.
        If drawnElementIds.Contains(orgParent.ElementID) Then
            _bi.AddParentReference(orgParent.ElementID, "ElementOwnElement")
        Else
            _bi.AddAttribute("parent_uuid", "")
        End If
        _bi.AddExtensions(pEle)
        Return _bi
    End Function
    Private Function CreateRequirementGroup(pEle As EA.Element) As XmlNodeWrapper
        Dim _bi As XmlNodeWrapper = typeNode.AddElement("requirementGroup")
        _bi.AddElementAttributes(pEle)
        _bi.AddExtensions(pEle)
        Return _bi
    End Function

    ''' <summary>
    ''' Recursively writes the whole chain of Interaction connectors that meet at DividedPoint
    ''' elements into one points list. For A→DP (conn1) and DP→B (conn2), the list gets conn1's
    ''' start, conn1's bends and end, then conn2's bends and end. Conn2's start point is not added
    ''' separately.
    ''' </summary>
    Public Sub WritePoints(targetNode As XmlNodeWrapper, CO As ConnectorWrapper)

        Dim _bi As XmlNodeWrapper = targetNode.SelectOrCreateChild("points")
        Dim condraw As DiagramLinkWrapper = selecteddiagram.FindOrAddLink(CO.ConnectorId)
        Dim prevPoint As ConnectorWrapper = GetIncomingInteraction(CO)

        If prevPoint Is Nothing Then
            _bi.AddPoint(condraw.GetStartPoint())
        Else
            WritePoints(targetNode, prevPoint)
        End If

        ' Path holds semicolon-separated bend points; empty segments, such as one after a trailing
        ' semicolon, are skipped.
        Dim bendPoints() As String = condraw.Path.Split(";"c)
        For Each p As String In bendPoints
            If p.Trim() = "" Then Continue For

            Dim bendPoint As Point = condraw.ParsePoint(p)
            _bi.AddPoint(bendPoint)
        Next

        _bi.AddPoint(condraw.GetEndPoint())

    End Sub

    Private Function GetUuid(n As Integer) As String
        Return AppState.Uuids.GetGuid(n)
    End Function

    ''' <summary>
    ''' Walks the same chain as WritePoints back to the client of its first connector.
    ''' </summary>
    Private Function GetRootClientId(CO As ConnectorWrapper) As Integer
        Dim prevPoint As ConnectorWrapper = GetIncomingInteraction(CO)
        If prevPoint Is Nothing Then
            Return CO.ClientId
        Else
            Return GetRootClientId(prevPoint)
        End If
    End Function

    ''' <summary>
    ''' Returns an incoming Interaction connector only when the client is a DividedPoint and not a
    ''' requirement. If several match, the first one found is returned.
    ''' </summary>
    Private Function GetIncomingInteraction(CO As ConnectorWrapper) As ConnectorWrapper

        Dim clientElement As EA.Element = AppState.GetCachedElement(CO.ClientId)

        If AppState.IsRequirementElement(clientElement, False) Or clientElement.Stereotype = "ExternalRequirment" Then Return Nothing
        If clientElement.Stereotype <> "DividedPoint" Then Return Nothing

        For Each conn As EA.Connector In clientElement.Connectors
            If conn.SupplierID <> clientElement.ElementID Then Continue For
            If conn.Stereotype <> "Interaction" Then Continue For

            Return New ConnectorWrapper(conn)
        Next


        Return Nothing
    End Function

    Private Function GetClassifierGuid(ByVal gid As Integer) As String

        ' The integer is formatted straight into the query; the classifier GUID is returned via
        ' the result's ToString.
        Dim sqlstrings As String = String.Format("SELECT Classifier_guid FROM t_object WHERE Object_ID = {0}", gid)
        Dim sc As QueryResult = New QueryResult(sqlstrings)

        Return sc.ToString()
    End Function

    Private Function ProjectName() As String
        Dim connectionString As String = AppState.Repository.ConnectionString
        ' Text after the last backslash. For example, "C:\models\plant.eap" gives "plant.eap";
        ' with no backslash, LastIndexOf gives -1 and the whole string is returned.
        Return connectionString.Substring(connectionString.LastIndexOf("\") + 1)
    End Function

    Private Sub RegisterSyncUuid(ByRef tempele As EA.Element)
        Dim gid As String = ElementTagHelper.GetTaggedValue(tempele, "SyncUUID", "")
        ' Elements without a SyncUUID tagged value keep whatever UUID the cache assigns; tagged
        ' elements are registered with the tag's value.
        If gid = "" Then Return
        AppState.Uuids.Register(tempele.ElementID, gid)
    End Sub

#End Region

End Class
End Namespace
