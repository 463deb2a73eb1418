' Wraps an EA element together with the element it stands for, and exposes its name, alias, notes,
' stereotype and selected tagged values for editing. If the element's stereotype contains
' "SRInstance", the constructor looks up its classifier through the AppState cache; otherwise the
' element is paired with itself. Tagged values from both elements are merged into two dictionaries
' keyed by tag name: one holds the live EA tag and the other the value as it was loaded. Save
' writes the properties back: tags first, then name, alias and notes with a single Update, then
' the Asil tags, with optional nested-element work before and after.
Namespace DiagramTools
Friend Class ElementWrapper
    ' 変数 ----------------------------------------------
    ' EA本体(所属するパッケージ内の要素)
    Protected _element As EA.Element = Nothing
    ' EA本体(基本構成要素)
    Protected _linkedElement As EA.Element = Nothing
    ' プロパティーとタグ付き値(EA)
    Private ReadOnly _taggedValues As New Dictionary(Of String, EA.TaggedValue)
    ' プロパティとタグ付き値(ローカル)
    Private ReadOnly _localValues As New Dictionary(Of String, String)
    ' 孤立フラグ
    Private _isolated As Boolean
    ' 識別子(初期値)
    Private ReadOnly _initialId As String
    ' -------------------------------------------------------

    ' -------------------------------- プロパティー ダイアログと共通
    Public Property Name As String
    Public Property [Alias] As String
    Public Property Id As String
    Public Property Notes As String
    Public Property Asil As AsilRating
    Public Property Mark As String
    Public Property BaseInstance As String

    Public Property Stereotype As String
        Set(ByVal value As String)
            ' With display names on, the incoming text is a display name and is turned back into
            ' its stored key. The colour lookup below then uses that key. If no colour entry is
            ' found, the stereotype is still set but the appearance is left as it was.
            If AppState.Project.ShowDisplayName = True Then
                value = AppState.Project.SrTypes.ToKey(value) ' 可逆変換
            End If
            _linkedElement.Stereotype = value ' ステレオタイプのセット
            _linkedElement.StereotypeEx = value ' ステレオタイプの拡張情報のセット
            Dim colorEntry As ColorEntry = AppState.Project.SrTypes(value)
            If colorEntry Is Nothing Then Exit Property
            Dim colorValue As Integer = colorEntry.Color.ToBgr()
            _linkedElement.SetAppearance(1, 0, colorValue)
        End Set
        Get
            ' This is Nothing when an instance has no classifier, so callers get an empty string
            ' instead.
            If _linkedElement Is Nothing Then Return ""
            Return _linkedElement.Stereotype
        End Get
    End Property


    Public Property Isolated As String
        Set(ByVal value As String)
            ' An empty string and any text that Boolean.TryParse rejects both leave the flag
            ' False. The getter returns lower case, so "True" reads back as "true".
            If value = "" Then
                _isolated = False
            Else
                Boolean.TryParse(value, _isolated)
            End If
        End Set
        Get
            Return _isolated.ToString.ToLower
        End Get
    End Property

    Public ReadOnly Property DisplayTypeName As String
        Get
            If AppState.Project.ShowDisplayName = True Then
                ' The NFSR check looks at the wrapped element's own stereotype and takes priority
                ' over the type-name mapping.
                If IsNfsrStereotype() Then Return My.Resources.TypeNfsr
                Return AppState.Project.SrTypes.ToDisplayValue(_linkedElement.Stereotype) ' 可逆変換
            End If
            Return Stereotype
        End Get
    End Property

    ' ------------------------------------------------------------

    Public Sub New(ByVal element As EA.Element)
        _element = element

        ' パッケージ内の要素(インスタンス)の場合、その参照先を得る
        If element.Stereotype.Contains("SRInstance") Then
            ' An instance without a classifier keeps _linkedElement as Nothing. Then only the
            ' instance's own tags are loaded, every property stays unset, and Save returns True at
            ' once.
            If element.ClassifierID = 0 Then Exit Sub
            _linkedElement = AppState.GetCachedElement(element.ClassifierID)
        Else
            ' スレッドに作成する場合タグ付き値はすべてローカルに存在する
            _linkedElement = _element

        End If

        ' パッケージ内の要素のプロパティー
        ' Null参照等が発生する場合はEAを再インストールする
        If Not _linkedElement Is Nothing Then
            ' The linked element's tags go in first, with ID and isolated always kept. If a tag
            ' name repeats, the first occurrence wins.
            Dim baseTag As EA.TaggedValue
            ' 対象の要素(基本要素)のタグ付き値
            For Each baseTag In _linkedElement.TaggedValues
                ' 表示しないものは無視
                If IsTagToKeep(baseTag.Name, True) = False Then Continue For
                ' 同じ
                If _taggedValues.ContainsKey(baseTag.Name) = True Then Continue For
                _taggedValues.Add(baseTag.Name, baseTag)
                _localValues.Add(baseTag.Name, baseTag.Value)
            Next
        End If

        ' パッケージ内の要素ののタグ付き値
        Dim packageTag As EA.TaggedValue
        ' The wrapped element's tags overwrite linked ones of the same name, except ID and
        ' isolated: a linked ID "A" stays "A" even if the instance's tag says "B". When both
        ' elements are the same, these tags are simply seen a second time.
        For Each packageTag In _element.TaggedValues
            ' 表示しないものは無視
            If IsTagToKeep(packageTag.Name, False) = False Then Continue For
            ' 登録済みの場合更新する
            If _taggedValues.ContainsKey(packageTag.Name) = True Then
                _taggedValues(packageTag.Name) = packageTag
                _localValues(packageTag.Name) = packageTag.Value
            Else
                ' 登録されていない場合、新たに登録
                _taggedValues.Add(packageTag.Name, packageTag)
                _localValues.Add(packageTag.Name, packageTag.Value)
            End If
        Next
        ' The properties below, and the _initialId snapshot used by Save and IsIdAvailable, are
        ' filled only when a linked element exists.
        If _linkedElement Is Nothing Then Exit Sub

        ' 要素名
        Name = _linkedElement.Name
        ' エイリアス
        [Alias] = _linkedElement.Alias
        ' ID
        Id = GetTaggedValue("ID")
        ' メモ
        Notes = _linkedElement.Notes

        ' タグ付き値
        ' 孤立
        Isolated = GetTaggedValue("isolated")

        ' リンク
        Asil = New AsilRating(_element, _linkedElement)
        ' マーク
        Mark = GetTaggedValue("mark")
        ' 置き換え元の識別子(変更前の識別子)
        BaseInstance = GetTaggedValue("BaseInstance")
        ' 構成要素の初期識別子
        _initialId = Id
    End Sub

    ' 必要のないタグ付き値か確認する
    Private Function IsTagToKeep(ByVal tagName As String, ByVal includeAll As Boolean) As Boolean
        ' 昔の名前(使用禁止)
        If tagName = "ASIL" Then Return False
        If tagName = "ASIL2" Then Return False
        ' ID and isolated from the wrapped element are accepted only when the linked element did
        ' not already supply them.
        If tagName = "ID" Or tagName = "isolated" Then
            ' 構成要素のタグ付き値すべて返す(for 構成要素のEA追加)
            If includeAll = True Then Return True
            ' パッケージ要素のタグ付き値(除外条件 パッケージにアイテムが元々なければ登録しない)
            If _taggedValues.ContainsKey(tagName) = False Then Return True
            Return False
        End If
        Return True
    End Function

    ' プロパティ更新 戻り値 削除が発生した場合True
    Public Function Save(Optional ByVal forceUpdate As Boolean = False) As Boolean
        ' EAの基本要素が存在しない場合、削除されたと判定する
        If _linkedElement Is Nothing Then Return True

        ' アイテムが削除されたかチェックを行う
        Dim layout As New DiagramLayout
        ' Nested elements are synced against the current Asil before any value is written back.
        If AppState.Project.InheritAsil = True Then
            layout.SyncNestedElements(_linkedElement, Asil, False)
        End If

        ' Tags are written before the element's Update call, and Asil writes its own tags after
        ' it.
        UpdateTaggedValues()

        ' 名前、エイリアスの更新
        ' スペースはトリムする
        _linkedElement.Name = Me.Name.Trim
        _linkedElement.Alias = Me.Alias.Trim
        ' メモの更新
        _linkedElement.Notes = Me.Notes
        ' 名前、エイリアス、メモの更新
        _linkedElement.Update()
        ' Asil writes its own tags after the element's Update, so the Update above does not carry
        ' them.
        Asil.SaveTaggedValues()

        ' 見た目の更新
        If AppState.Project.IsInstanceModel = True Then
            ' ステレオタイプ名称の変換
            Dim colorValue As Integer = -1
            Dim colorEntry As ColorEntry = AppState.Project.SrTypes(Stereotype)
            If colorEntry Is Nothing = False Then colorValue = colorEntry.Color.ToBgr()
            ' Color変換
            layout.UpdateInstances(_linkedElement, Id)

        End If


        ' _initialId was captured at construction, so this branch runs only after the ID was
        ' edited. Nested IDs are cleared and renumbered only if parent IDs are in use, the element
        ' has connectors, and the caller forces it or the user agrees.
        If _initialId <> Id Then
            ' 別の構成要素と置き換えた場合の接続線の作成(RPCの作成)
            If AppState.Project.UseParentIds = True Then
                If _linkedElement.Connectors.Count > 0 Then
                    If forceUpdate = True OrElse Dialogs.ConfirmYesNo(My.Resources.MsgUpdateRelatedId) = True Then
                        layout.ClearNestedIds(_linkedElement, New IdSet)
                        layout.RenumberNestedElements(_linkedElement, New IdSet)
                    End If
                End If
            End If
        End If

        Return False

    End Function

    ' タグ付き値の更新
    Private Sub UpdateTaggedValues()
        ' These calls omit createIfMissing, so a tag that does not already exist on either element
        ' is not created.
        SetTaggedValue("ID", Id) ' IDは上段に移動
        SetTaggedValue("isolated", Isolated) ' 孤立
        SetTaggedValue("mark", Mark) ' マーク
        SetTaggedValue("BaseInstance", BaseInstance) ' 置き換えID
        Dim taggedValue As EA.TaggedValue
        For Each taggedValue In _taggedValues.Values
            ' 除外パラメータ
            ' ローカル上になければ更新を行わない
            If _localValues.ContainsKey(taggedValue.Name) = False Then Continue For
            ' _localValues still holds the value from load time, and tags created by
            ' SetTaggedValue start at "". A tag whose current value equals that snapshot is
            ' skipped. Memo tags are always updated, because their data lives in Notes and the
            ' Value stays "<memo>".
            Dim localValue As String = _localValues(taggedValue.Name)
            ' 更新を行わない
            If _localValues(taggedValue.Name) = taggedValue.Value And taggedValue.Value <> "<memo>" Then Continue For
            ' EA上のデータを更新
            taggedValue.Update()
        Next
    End Sub

    ' タグ付き値から値を取得する 見つからない場合""を返す
    ' その他のタグ付き値はEA上のタグに依存する
    Public Function GetTaggedValue(tagName As String) As String
        If _taggedValues.ContainsKey(tagName) = False Then Return ""
        ' "<memo>" as the loaded value marks a tag whose real content is stored in its Notes.
        If _localValues(tagName) = "<memo>" Then Return _taggedValues(tagName).Notes
        Return _taggedValues(tagName).Value
    End Function

    ' タグ付き値に値を追加する、すでに存在する場合値を更新する
    Public Function SetTaggedValue(ByVal tagName As String, ByVal value As String, Optional ByVal createIfMissing As Boolean = False) As Boolean
        If value Is Nothing Then value = ""
        If _taggedValues.ContainsKey(tagName) = False Then
            If createIfMissing = False Then Return False
            ' A new tag is added to the linked element and recorded with a local value of "".
            ' Setting it to "X" then differs from that snapshot, so UpdateTaggedValues saves it.
            ' Setting it to "" leaves it unsaved.
            Dim newTag As EA.TaggedValue = _linkedElement.TaggedValues.AddNew(tagName, "")
            _taggedValues.Add(tagName, newTag)
            _localValues.Add(tagName, "")
        End If

        ' For memo tags the data goes into Notes, and True is returned even when nothing changed.
        If _localValues(tagName) = "<memo>" Then
            ' メモに代入
            _taggedValues(tagName).Value = "<memo>"
            ' データをメモに
            _taggedValues(tagName).Notes = value
            Return True
        End If

        ' True means the EA value actually changed. The change is not saved until
        ' UpdateTaggedValues runs.
        If _taggedValues(tagName).Value = value Then Return False
        _taggedValues(tagName).Value = value
        Return True
    End Function

    ' 別の要素を参照しているか
    Public Function IsLinkedToOtherElement() As Boolean
        If _linkedElement Is Nothing Then Return False
        ' Equal IDs mean the wrapper was built from a non-instance element, which is paired with
        ' itself.
        If _element.ElementID = _linkedElement.ElementID Then Return False
        Return True
    End Function

    ' 構成要素があるか 
    Public Function HasElements() As Boolean
        If _linkedElement Is Nothing Then Return False
        If _element Is Nothing Then Return False
        Return True
    End Function

    ' EAへの書き込み処理
    Public Sub RefreshElements()
        ' モデルツリー更新
        AppState.InvalidateElement(_linkedElement.ElementID)
        AppState.InvalidateElement(_element.ElementID)
    End Sub

    Public Overridable Function IsNfsrStereotype() As Boolean
        ' This reads the wrapped element, not the linked one, so an instance is judged by its own
        ' stereotype.
        If _element.Stereotype.Contains("NFSR") Then Return True
        ' NFSRインスタンス
        If _element.Stereotype.Contains("NFSRInstance") Then Return True
        Return False
    End Function

    Public Function HasNestingConnector() As Boolean
        ' 子要素である接続子のコネクタ部分をチェックする
        Dim connector As EA.Connector
        ' This counts only Nesting connectors whose client is the linked element itself, meaning
        ' it is nested under something else.
        For Each connector In _linkedElement.Connectors
            ' 子要素のリンク情報(クライアントが対象の場合)
            If connector.Type = "Nesting" And connector.ClientID = _linkedElement.ElementID Then Return True
        Next
        Return False
    End Function


    ' 置き換えを行わない場合
    Public Function IsIdAvailable() As Boolean
        ' 別の要素と置き換えていない場合
        If _initialId = Id Then Return True

        ' 識別子が2重登録されていないかチェック
        Dim layout As New DiagramLayout
        ' The uniqueness check runs only when the ID differs from the one loaded at construction.
        Return layout.IsIdUnique(_linkedElement.ElementID, Id)
    End Function

    ' SG要素かチェック
    Public Function IsSafetyGoal() As Boolean
        ' This compares the stored stereotype key from the getter, not the display name.
        If Stereotype = "SG" Then Return True
        Return False
    End Function

End Class
End Namespace
