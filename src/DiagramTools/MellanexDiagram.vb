Namespace DiagramTools
Partial Friend Class MellanexDiagram

#Region " Attributes "
    ''' <summary>
    ''' COM repository EA Diagram
    ''' </summary>
    Private ReadOnly dgr As EA.Diagram
#End Region


#Region " Constructors "

    ''' <summary>
    ''' Constructeur de MellanexDiagram
    ''' </summary>
    ''' <param name="pDiagram">Diagramme COM</param>
	Public Sub New(pDiagram As EA.Diagram)

        ' dgr may be Nothing. Only IsMellanexDiagram, HasSelectedObjects and members guarded by
        ' IsMellanexDiagram cope with that; the others throw NullReferenceException.
        dgr = pDiagram

    End Sub


    ''' <summary>
    ''' Constructeur de MellanexDiagram à partir de son 'Diagram_ID'
    ''' </summary>
    ''' <param name="pDiagramID">'Diagram_ID'</param>
	Public Sub New(pDiagramID As Integer)

        dgr = AppState.Repository.GetDiagramByID(pDiagramID)

    End Sub


    ''' <summary>
    ''' Constructeur de MellanexDiagram à partir de son 'Diagram_GUID' ou de son 'Diagram_ID'
    ''' </summary>
    ''' <param name="pDiagramGUID">'Diagram_GUID' ou 'Diagram_ID'</param>
	Public Sub New(pDiagramGUID As String)

        ' Strings shorter than 30 characters are read as a numeric Diagram_ID through CInt, which
        ' throws on non-numeric text. Longer strings go to GetDiagramByGuid. "42" loads ID 42,
        ' while a braced 38-character GUID loads by GUID.
        If (pDiagramGUID.Length < 30) Then

            dgr = AppState.Repository.GetDiagramByID(CInt(pDiagramGUID))

        Else

            dgr = AppState.Repository.GetDiagramByGuid(pDiagramGUID)

        End If


    End Sub


    ''' <summary>
    ''' Retourne le diagramme courant dans Enterprise Architect
    ''' </summary>
    ''' <returns>Diagramme MELLANEX</returns>
    Public Shared Function FromCurrentDiagram() As MellanexDiagram

        ' Wraps whatever diagram is current, MELLANEX or not, so callers test IsMellanexDiagram.
        Return New MellanexDiagram(AppState.Repository.GetCurrentDiagram())

    End Function

#End Region


#Region " Properties "
    ''' <summary>
    ''' 'Diagram_ID' of the selected Diagram
    ''' </summary>
    Public ReadOnly Property DiagramId() As Integer

        Get
            ' Returns 0 both for a missing diagram and for a non-MELLANEX one. The save, reload, open
            ' and close methods rely on the IsMellanexDiagram check to pass a real ID.
            If (Not IsMellanexDiagram()) Then Return 0
            Return dgr.DiagramID
        End Get

    End Property


    ''' <summary>
    ''' 'Diagram_GUID' of the selected Diagram
    ''' </summary>
    Public ReadOnly Property DiagramGuid() As String

        Get
            Return dgr.DiagramGUID
        End Get

    End Property


    ''' <summary>
    ''' Diagram Name
    ''' </summary>
    Public Property Name() As String

        Get
            Return dgr.Name
        End Get
        Set(value As String)
            dgr.Name = value
        End Set

    End Property


    ''' <summary>
    ''' Diagram Notes
    ''' </summary>
    Public Property Notes() As String

        Get
            Return dgr.Notes
        End Get
        Set(value As String)
            dgr.Notes = value
        End Set

    End Property


    ''' <summary>
    ''' Diagram Stereotype
    ''' </summary>
    Public Property Stereotype() As String

        Get
            Return dgr.Stereotype
        End Get
        Set(value As String)
            dgr.Stereotype = value
        End Set

    End Property


    ''' <summary>
    ''' Parent package ID of the diagram
    ''' </summary>
    Public ReadOnly Property PackageId() As Integer

        Get
            If (Not IsMellanexDiagram()) Then Return 0
            Return dgr.PackageID
        End Get

    End Property


    ''' <summary>
    ''' Parent element ID of the diagram
    ''' </summary>
    Public ReadOnly Property ParentId() As Integer

        Get
            If (Not IsMellanexDiagram()) Then Return 0
            Return dgr.ParentID
        End Get

    End Property


    ''' <summary>
    ''' Selected Diagram Meta Type (without 'MELLANEX::' stereotype)
    ''' </summary>
    Public ReadOnly Property DiagramKind() As String

        Get

            ' "MELLANEX::SRAD" gives "SRAD", the form matched by the Select Case blocks below.
            Return MetaType.Replace("MELLANEX::", "")

        End Get

    End Property


    ''' <summary>
    ''' Selected Diagram Meta Type (with 'MELLANEX::' stereotype)
    ''' </summary>
    Public ReadOnly Property MetaType() As String

        Get

            Return dgr.MetaType

        End Get

    End Property


    ''' <summary>
    ''' Filter of show/hide elements
    ''' </summary>
    Public Property FilterElements() As String
        Get
            Return dgr.FilterElements
        End Get
        Set(value As String)
            dgr.FilterElements = value
        End Set
    End Property

#End Region


#Region " Publics Methods "

    ''' <summary>
    ''' Check if the diagram is an MELLANEX diagram
    ''' </summary>
    ''' <returns>True or false</returns>
    Public Function IsMellanexDiagram() As Boolean

        If (dgr Is Nothing) Then Return False

        ' The test uses Contains rather than StartsWith, so the prefix may appear anywhere in
        ' MetaType.
        If (dgr.MetaType.Contains("MELLANEX::")) Then
            Return True
        Else
            Return False
        End If

    End Function


    ''' <summary>
    ''' Save current Diagram
    ''' </summary>
    Public Sub SaveDiagram()

        If (Not IsMellanexDiagram()) Then Return
        AppState.Repository.SaveDiagram(DiagramId)

    End Sub


    ''' <summary>
    ''' Save All opened diagrams
    ''' </summary>
    Public Shared Sub SaveAllDiagrams()

        ' Acts on every open diagram regardless of type, so it has no MELLANEX check.
        AppState.Repository.SaveAllDiagrams()

    End Sub


    ''' <summary>
    ''' Reload current Diagram
    ''' </summary>
    Public Sub ReloadDiagram()

        If (Not IsMellanexDiagram()) Then Return
        AppState.Repository.ReloadDiagram(DiagramId)

    End Sub


    ''' <summary>
    ''' Open current Diagram
    ''' </summary>
    Public Sub OpenDiagram()

        If (Not IsMellanexDiagram()) Then Return
        AppState.Repository.OpenDiagram(DiagramId)

    End Sub


    ''' <summary>
    ''' Close current Diagram
    ''' </summary>
    Public Sub CloseDiagram()

        If (Not IsMellanexDiagram()) Then Return
        AppState.Repository.CloseDiagram(DiagramId)

    End Sub


    ''' <summary>
    ''' Update current Diagram in database
    ''' </summary>
    Public Sub UpdateDiagram()

        If (Not IsMellanexDiagram()) Then Return
        dgr.Update()

    End Sub


    ''' <summary>
    ''' Vérification que le diagramme courant contient au moins un objet sélectionné
    ''' </summary>
    ''' <returns>Retourne True si au moins un objet est sélectionné, False sinon.</returns>
    Public Function HasSelectedObjects() As Boolean

        If (dgr Is Nothing) Then Return False

        dgr.SelectedObjects.Refresh()
        If (dgr.SelectedObjects.Count = 0) Then

            Return False

        Else

            Return True

        End If


    End Function


    ''' <summary>
    ''' Mise à jour des éléments du diagramme
    ''' </summary>
    ''' <param name="pVerbose">Affiche le message de fin de mise à jour</param>
    Public Sub CheckDiagram(Optional pVerbose As Boolean = False)

        AppState.IgnoreNextUpdate = True
        SaveDiagram()

        With New ElementCollection(Me, False)

            .UpdateNestingStyles(False)
            If Not .UpdateAll() Then

                If pVerbose Then Dialogs.ShowWarning(My.Resources.ErrorNoTargetDiagram)

            Else

                If pVerbose Then Dialogs.ShowInfo(My.Resources.MsgCompleteUpdate)

                ' The reload follows only a successful UpdateAll, whatever pVerbose is. pVerbose
                ' controls only the messages.
                ReloadDiagram()

            End If

        End With

    End Sub


    ''' <summary>
    ''' Active ou désactive l'option d'un stéréotype pour les éléments du diagramme
    ''' </summary>
    ''' <param name="pStereotype">Stéréotype de la métaclasse d'éléments</param>
    ''' <param name="pEnable">Booleén qui spécifie si le stéréotype est activé (True) ou désactivé (False)</param>
    Public Sub SetDiagramOption(pStereotype As String, pEnable As Boolean)

        ' valToSet is only compared against existing option values. What gets written is its
        ' opposite or nothing, as decided below.
        Dim valToSet As String = "1"
        If Not pEnable Then valToSet = "0"

        AppState.IgnoreNextUpdate = True
        SaveDiagram()

        'Récupération des données
        Dim cmd As String = String.Format("SELECT t_diagramobjects.ObjectStyle, t_diagramobjects.Object_ID FROM t_object, t_diagramobjects WHERE t_object.Object_ID = t_diagramobjects.Object_ID AND NOT t_object.Stereotype = '' AND t_diagramobjects.Diagram_ID = {0}", dgr.DiagramID)
        Dim sql_result As New QueryResult(cmd)
        ' With no stereotyped object on the diagram, StyleEx is left as it is and no message is
        ' shown. The save above has already run.
        If sql_result.IsEmpty() Then Return
        Dim newStyle As String = ""
        Dim hasDifferentValue As Boolean = False

        'Récupération de l'ensemble des valeurs
        Dim splitDiagramStyleEx() As String = dgr.StyleEx.Split(";"c)
        For cnt01 As Integer = 0 To splitDiagramStyleEx.Length - 1

            'Lecture de chaque ligne (propriétés ou options x de DUID y)
            Dim rowLine As String = splitDiagramStyleEx(cnt01)
            ' Empty entries from doubled or trailing ';' are dropped. Every kept entry is written
            ' back followed by ';'.
            If rowLine = "" Then Continue For

            'Récupération de la ligne d'une propriété
            If Not rowLine.Contains("OPTIONS_") Then

                newStyle &= String.Format("{0};", rowLine)
                Continue For

            End If

            'Récupération de l'ensemble des options d'un élément
            Dim isRowListed As Boolean = False
            For Each elt As Xml.XmlNode In sql_result

                Dim DUID As String = ""
                Dim objectStyleId As String = elt("ObjectStyle").InnerText
                Dim splitObjectStyleId() As String = objectStyleId.Split(";"c)
                For cnt02 As Integer = 0 To splitObjectStyleId.Length - 1

                    'Lecture des styles 'MELLANEX'
                    Dim style As String = splitObjectStyleId(cnt02)
                    If style = "" Then Continue For

                    ' The DUID is the text between the first and second '=' of the first
                    ' ObjectStyle entry containing "DUID=". Objects without one are skipped.
                    If style.Contains("DUID=") Then

                        'Vérification si l'élément a un DUID
                        DUID = style.Split("="c)(1)
                        Exit For

                    End If

                Next
                If DUID = "" Then Continue For

                'Si le style contient le même tag
                If Not rowLine.StartsWith($"OPTIONS_{DUID}=") Then Continue For
                isRowListed = True

                'Récupération de la valeur du tag
                Dim existingTagValue As String = rowLine.Substring(rowLine.IndexOf("=") + 1)
                Dim isStyleFound As Boolean = False
                newStyle &= $"OPTIONS_{DUID}="

                ' Options are ':'-separated name=value pairs. Non-matching ones are copied in
                ' order, and the matching one is replaced in place by the placeholder. A row
                ' without it gets the placeholder appended after its other options.
                Dim splitOptions() As String = existingTagValue.Split(":"c)
                For Each [option] As String In splitOptions

                    'Vérifie si l'option contient le même style qu'on recherche
                    If [option] = "" Then Continue For
                    If Not [option].StartsWith($"{pStereotype}=") Then

                        newStyle &= $"{[option]}:"
                        Continue For

                    End If

                    'Changement de valeur si nécessaire
                    isStyleFound = True
                    ' The option's text is left as a placeholder because its final value depends
                    ' on every OPTIONS_ row. It is resolved only after both loops, by one Replace
                    ' over the whole style.
                    newStyle &= "#NEWVALUE#"
                    ' A single differing value in any row sets this flag for the whole diagram, so
                    ' every element's option is resolved the same way.
                    If [option].Split("="c)(1) <> valToSet Then hasDifferentValue = True

                Next

                'Vérifie si le style est ajouté ou non
                If Not isStyleFound Then newStyle &= "#NEWVALUE#"
                newStyle &= ";"

            Next
            ' The row of an object that the query does not list, one without a stereotype for
            ' example, is kept as it is.
            If Not isRowListed Then newStyle &= String.Format("{0};", rowLine)

        Next

        'Vérifie que chaque élément a un style DUID dans le diagramme
        For Each elt As Xml.XmlNode In sql_result

            Dim DUID As String = ""
            Dim objectStyleId As String = elt("ObjectStyle").InnerText
            Dim splitObjectStyleId() As String = objectStyleId.Split(";"c)
            For cnt02 As Integer = 0 To splitObjectStyleId.Length - 1

                'Lecture des styles 'MELLANEX'
                Dim style As String = splitObjectStyleId(cnt02)
                If style = "" Then Continue For

                If style.Contains("DUID=") Then

                    'Vérification si l'élément a un DUID
                    DUID = style.Split("="c)(1)
                    Exit For

                End If

            Next
            If DUID = "" Then Continue For

            'Vérifie si le style existe dans le diagramme
            If dgr.StyleEx.Contains($"OPTIONS_{DUID}=") Then Continue For

            ' An element with a DUID but no OPTIONS_ row gets a new row holding only the
            ' placeholder, so it takes the same resolved value. The test reads dgr.StyleEx, which
            ' still holds the original text here.
            newStyle &= $"OPTIONS_{DUID}=#NEWVALUE#;"

        Next

        'Remplacement de la nouvelle valeur du stéréotype
        If hasDifferentValue Then

            ' When some element held a value other than valToSet, the option is removed from every
            ' row. For example, with pStereotype "X" and pEnable True, "OPTIONS_7=X=0:Y=0:"
            ' becomes "OPTIONS_7=Y=0:;".
            newStyle = newStyle.Replace("#NEWVALUE#", "")

        Else

            ' Otherwise every placeholder gets the value opposite to valToSet: enabling writes
            ' "=0" and disabling writes "=1". With pEnable True, "OPTIONS_7=X=1:Y=0:" becomes
            ' "OPTIONS_7=X=0:Y=0:;".
            If pEnable Then

                newStyle = newStyle.Replace("#NEWVALUE#", $"{pStereotype}=0:")

            Else

                newStyle = newStyle.Replace("#NEWVALUE#", $"{pStereotype}=1:")

            End If

        End If

        'Enregistrement du diagramme
        dgr.StyleEx = newStyle
        ' UpdateDiagram writes only for an MELLANEX diagram. For any other diagram the new StyleEx
        ' stays on the in-memory object.
        UpdateDiagram()
        Dialogs.ShowInfo(My.Resources.MsgCompleteUpdate)

        'Refresh du diagramme
        ReloadDiagram()

    End Sub


    ''' <summary>
    ''' Import de la disposition du diagramme puis réouverture éventuelle
    ''' </summary>
    ''' <param name="pReopen">Spécifie si le diagramme est fermé puis rouvert</param>
    Public Sub AutoLayout(pReopen As Boolean)

        Dim importer As New DiagramLayoutImporter()
        If Not importer.ImportDiagram(Me) Then Return
        If Not pReopen Then Return

        ' Nothing is closed when the import fails or pReopen is False. When it does close, the
        ' diagram stays closed until the message is dismissed.
        CloseDiagram()
        Dialogs.ShowInfo(My.Resources.MsgReloadDiagram)
        OpenDiagram()

    End Sub


    ''' <summary>
    ''' Traitement de l'élément ou du connecteur sélectionné
    ''' </summary>
    Public Sub ProcessSelection()

        Dim layout As New DiagramLayout()
        Dim connector As ConnectorWrapper
        ' With exactly one selected element, only a DividedPoint is processed and any selected
        ' connector is ignored. With zero or several elements, only a selected Interaction
        ' connector is processed.
        If SelectedElements.Count() = 1 Then

            Dim element As EA.Element = SelectedElements.First()
            If element.Stereotype <> "DividedPoint" Then Return
            layout.RemoveDividedPoint(New ElementEditor(element))

        Else

            If dgr.SelectedConnector Is Nothing Then Return
            connector = New ConnectorWrapper(dgr.SelectedConnector)
            If connector.Stereotype <> "Interaction" Then Return
            layout.AddDividedPoint(connector)

        End If

    End Sub


    ''' <summary>
    ''' Import des éléments selon le type de diagramme
    ''' </summary>
    Public Sub MergeDiagram()

        ClearElementCache()
        Log.PrepareOutput()

        'Vérification du mode du modèle avant de lancer tout import
        If Not AppState.Project.IsInstanceModel Then

            Dialogs.ShowWarning(My.Resources.ErrorInvalidModelMode)

        Else

            'Récupération du type de diagramme
            Select Case DiagramKind

                Case "SCD"
                    ' ImportMatchingObjects reloads and reports by itself, so SCD needs no reload
                    ' here.
                    ImportMatchingObjects(2)

                Case "SRAD"
                    ImportSubDiagramElements(2)
                    If Not ImportFromSrsdDiagram() Then Return

                    'Rafraichissement du diagramme
                    ReloadDiagram()

                    Dialogs.ShowInfo(My.Resources.MsgCompleteLayout)

                Case "MELLANEX"
                    ImportSubDiagramElements(2)

                    'Rafraichissement du diagramme
                    ReloadDiagram()

                    Dialogs.ShowInfo(My.Resources.MsgCompleteLayout)

                Case Else
                    Dialogs.ShowWarning(My.Resources.ErrorInvalidTypeDiagram)

            End Select

        End If

    End Sub


    ''' <summary>
    ''' Mise à jour du diagramme selon son type
    ''' </summary>
    Public Sub RefreshByType()

        Log.PrepareOutput()

        'Récupération du type de diagramme
        Select Case DiagramKind

            Case "SRSD", "SRAD", "SCD"

                Dim layout As New DiagramLayout()
                ' Outside instance mode these kinds are only laid out; nothing is imported.
                If Not AppState.Project.IsInstanceModel Then

                    layout.LayoutDiagram(Me)
                    Return

                End If

                'Diagramme déjà rempli
                If dgr.DiagramObjects.Count > 0 Then

                    ' A diagram that already has objects is only recoloured. Import runs only on
                    ' an empty diagram.
                    layout.ColorDiagramElements(Me, True)
                    Return

                End If

                ' IsInstanceModel is always True here, so an empty diagram is first moved into a new
                ' package named after it.
                If AppState.Project.IsInstanceModel Then CreatePackage()
                ClearElementCache()

                ' An empty SRSD diagram gets its package but no import, since only SRAD and SCD
                ' are handled here.
                Select Case DiagramKind

                    Case "SRAD"

                        ImportSubDiagramElements(0)
                        ' ImportFromSrsdDiagram has already warned when it returns False, so no
                        ' reload or completion message follows.
                        If Not ImportFromSrsdDiagram() Then Return

                        'Rafraichissement du diagramme
                        ReloadDiagram()

                        Dialogs.ShowInfo(My.Resources.MsgCompleteLayout)

                    Case "SCD"

                        ImportMatchingObjects(1)

                End Select

            Case "RTD"

                'Contrôle de la présence d'objets et de connecteurs
                If dgr.DiagramObjects.Count = 0 Then Return
                ' Both objects and links are required. The diagram is reloaded only when
                ' SyncDiagramLinks returns True.
                If dgr.DiagramLinks.Count = 0 Then Return

                Dim importer As New DiagramLayoutImporter()
                If importer.SyncDiagramLinks(Me, "Association", "Interaction") Then ReloadDiagram()

            Case "MELLANEX"

                Dim colorLayout As New DiagramLayout()
                If dgr.DiagramObjects.Count > 0 Then colorLayout.ColorDiagramElements(Me, True)

        End Select

    End Sub


    ''' <summary>
    ''' Import des objets des diagrammes SRAD sélectionnés
    ''' </summary>
    ''' <param name="pStep">Etape de l'import</param>
    Public Sub ImportMatchingObjects(pStep As Integer)

        'Sélection des diagrammes SRAD
        Dialogs.ShowInfo(My.Resources.MsgSpecifySrad)
        Dim picker As New DiagramPickerForm()
        picker.Populate("SRAD", -1, DiagramId <> 0)
        If picker.ShowDialog(New ProcessWindow()) = DialogResult.Cancel Then Return
        If picker.SelectedValue = "" Then

            Dialogs.ShowWarning(My.Resources.ErrorNotSpecifiedDiagram)

        Else

            Cursor.Current = Cursors.WaitCursor

            AppState.IgnoreNextUpdate = True
            AppState.Repository.SaveAllDiagrams()
            Dim cache As New LayoutCache()
            Dim posY As Integer = 0
            Dim remap As New IdRemap()
            Dim elements As ElementCollection
            ' SelectedValue holds ';'-separated diagram IDs, and blank pieces are skipped. One
            ' IdRemap and one LayoutCache are shared by all sub-diagrams rather than reset for
            ' each.
            For Each subDiagramId As String In picker.SelectedValue.Split(";"c)

                'Sélection des sous-diagrammes
                If subDiagramId.Trim().Length = 0 Then Continue For

                Dim collection As New ElementCollection(Me, True)
                Dim subDiagram As New MellanexDiagram(subDiagramId)
                Log.WriteLog($"{My.Resources.StringMergeInfoDiagram}{subDiagram.Name}", 0)

                'Récupération des données
                posY = ImportDiagramElements(subDiagram, remap, collection, True, True, cache, pStep, Nothing)
                ' The second pass, with the fourth argument False, runs only in instance mode. Its
                ' return value is ignored, so posY comes from the first pass.
                If AppState.Project.IsInstanceModel Then ImportDiagramElements(subDiagram, remap, collection, False, True, cache, pStep, Nothing)
                collection.UpdateAll()

                ' A 20-unit gap separates sub-diagrams. A first pass ending at 340 makes the next
                ' one start at 360.
                posY += 20
                cache.SetCurrent(posY)

            Next

            'Réouverture du diagramme pour affichage des éléments
            ReloadDiagram()
            ' Arranging follows the reload, and the nesting update below uses a fresh collection
            ' built after both.
            If AppState.Project.IsInstanceModel Then ArrangeDiagram()

            elements = New ElementCollection(Me, False)
            elements.UpdateNestingStyles(True)
            elements.UpdateAll()

            Dialogs.ShowInfo(My.Resources.MsgCompleteCreate)
            ReloadDiagram()

        End If

    End Sub


    ''' <summary>
    ''' Disposition et coloration des éléments du diagramme
    ''' </summary>
    Private Sub ArrangeDiagram()

        Dim layout As New DiagramLayout()
        layout.RemoveConnectorPoints(Me)
        layout.LayoutDiagram(Me)
        layout.ColorDiagramElements(Me, False)

        Dim traverser As New ElementTraverser()
        traverser.ProcessDiagram(Me)

    End Sub

#End Region


#Region " Paquetages "

    ''' <summary>
    ''' Création d'un paquetage et déplacement du diagramme dans celui-ci
    ''' </summary>
    Private Sub CreatePackage()

        Dim obj As PackageHandle = New PackageHandle(PackageId)
        Dim id As Integer = obj.AddPackage(Name)
        ' When AddPackage returns 0 the diagram stays in its current package.
        If id = 0 Then Return

        dgr.PackageID = id
        dgr.Update()
        obj.Reload()
        AppState.Repository.ShowInProjectView(dgr)

    End Sub


    ''' <summary>
    ''' Import des éléments depuis un diagramme choisi
    ''' </summary>
    ''' <param name="pStep">Etape de l'import</param>
    Private Sub ImportSubDiagramElements(pStep As Integer)

        AppState.Repository.SaveAllDiagrams()
        Dim elements As ElementCollection
        elements = New ElementCollection(Me, False)
        If Dialogs.ConfirmYesNo(My.Resources.MsgAddElements) Then

            AddElementsFromDiagram(elements, "ELSD", True, True, pStep)
            AppState.IgnoreNextUpdate = True

        End If
        ' Nesting styles and UpdateAll run even when the user declines the import, so existing
        ' elements are still updated. The result of AddElementsFromDiagram is ignored.
        elements.UpdateNestingStyles(True)
        elements.UpdateAll()

    End Sub


    ''' <summary>
    ''' Import des éléments depuis le diagramme SRSD du paquetage
    ''' </summary>
    ''' <returns>Vrai si des éléments ont été importés, Faux sinon</returns>
    Private Function ImportFromSrsdDiagram() As Boolean

        Dim elements As ElementCollection
        Dim found As Boolean
        Dim package As PackageHandle
        Dim layout As DiagramLayout
        elements = New ElementCollection(Me, False)
        found = False
        package = New PackageHandle(PackageId)

        'Recherche du premier diagramme SRSD du paquetage
        For Each subDiagram As MellanexDiagram In package.EnumerateDiagrams()

            ' Only the first SRSD diagram of the package is imported, with element and connector
            ' creation both off.
            If subDiagram.DiagramKind <> "SRSD" Then Continue For

            found = True
            Dim remap As New IdRemap()
            ImportDiagramElements(subDiagram, remap, elements, False, False, Nothing, 2, Nothing)
            Exit For

        Next

        ' The picker is offered only when the package has no SRSD diagram. It lists SRSD and SRAD
        ' diagrams and creates connectors but not elements.
        If Not found AndAlso Dialogs.ConfirmYesNo(My.Resources.MsgAddReq) Then AddElementsFromDiagram(elements, "SRSD,SRAD", False, True, 2)

        'Contrôle de la présence d'éléments
        If elements.ElementCount = 0 Then

            ' The count covers both sources. An empty result gives a warning and False, and
            ' callers then skip their reload.
            Dialogs.ShowWarning(My.Resources.ErrorNoElement)
            Return False

        Else

            elements.UpdateAll()
            layout = New DiagramLayout()
            layout.LayoutDiagram(Me)
            layout.ColorDiagramElements(Me, True)
            Return True

        End If

    End Function


    ''' <summary>
    ''' Import des éléments d'un diagramme sélectionné par l'utilisateur
    ''' </summary>
    ''' <returns>Vrai si un diagramme a été sélectionné, Faux sinon</returns>
    Private Function AddElementsFromDiagram(ByRef pElements As ElementCollection, pDiagramTypes As String, pCreateElements As Boolean,
                                            pCreateConnectors As Boolean, pStep As Integer) As Boolean

        Dim selectedId As Integer = SelectDiagram(pDiagramTypes, DiagramId)
        If selectedId = 0 Then

            Return False

        Else

            Cursor.Current = Cursors.WaitCursor
            Dim sourceDiagram As New MellanexDiagram(selectedId)
            Dim remap As New IdRemap()
            ImportDiagramElements(sourceDiagram, remap, pElements, pCreateElements, pCreateConnectors, Nothing, pStep, Nothing)
            Return True

        End If

    End Function

#End Region


#Region " Tools "

    ''' <summary>
    ''' Selection a diagram from the model
    ''' </summary>
    ''' <returns>Returns the 'Diagram_ID' of the selected diagram</returns>
    Private Function SelectDiagram(pDiagramKinds As String, pExcludedDiagramId As Integer) As Integer

        Dim picker As New DiagramPickerForm()
        picker.Populate(pDiagramKinds, pExcludedDiagramId, False)
        ' Cancel, or OK with no diagram chosen, maps to 0, which AddElementsFromDiagram treats as
        ' no selection.
        If picker.ShowDialog(New ProcessWindow()) = DialogResult.Cancel OrElse picker.SelectedValue = "" Then Return 0
        Return CInt(picker.SelectedValue)

    End Function


    ''' <summary>
    ''' Remove selected elements from the selection and find the given element in the diagram
    ''' </summary>
    ''' <param name="pIDElement">'Object_ID' of the element to find</param>
    Public Sub RemoveSelectionAndFind(pIDElement As Integer)

        ' With no selection Count - 1 is -1, so the loop does not run.
        Dim nmbrElt As Short = CShort(dgr.SelectedObjects.Count - 1)
        For cnt01 As Short = 0 To nmbrElt

            dgr.SelectedObjects.DeleteAt(cnt01, False)

        Next
        dgr.FindElementInDiagram(pIDElement)

    End Sub


    ''' <summary>
    ''' Get a DiagramObjectData by given Object ID
    ''' </summary>
    ''' <returns>DiagramObjectData</returns>
    Public Function GetObjectWrapper(pObjectID As Integer) As DiagramObjectData

        Dim dgrObj As EA.DiagramObject = dgr.GetDiagramObjectByID(pObjectID, "")
        ' Returns Nothing when the object is not on this diagram.
        If dgrObj Is Nothing Then Return Nothing
        Return New DiagramObjectData(dgrObj)

    End Function


    ''' <summary>
    ''' Recherche de l'id de l'élément dans le diagramme
    ''' </summary>
    ''' <param name="pParentID">'Diagram_ID' du diagramme dans lequel l'élément est recherché</param>
    ''' <returns>Retourne l'ID de l'élément si l'élément est dans le diagramme, 0 sinon.</returns>
    Private Function GetElementIdInDiagram(ByRef pElements As ElementCollection, ByRef pElement As EA.Element,
                                                       pParentID As Integer) As Integer

        ' Lookups run in order and the first nonzero ID wins. They are: parent classifier in
        ' pElements, then name, stereotype and "ID" tagged value, then an object on pParentID
        ' classified by pElement, then the two Interaction queries for an ExternalRequirement in
        ' instance mode. 0 means not found.
        Dim ID As Integer

        'Vérifie si l'élément a le même ClassifierID
        If pElements.ContainsClassifier(pElement.ClassifierID) Then

            'L'élément existe et il est valable
            ID = pElements.FindIdByClassifier(pElement.ClassifierID)
            If ID <> 0 Then Return ID

        End If

        'Vérifie si l'élément a le même Nom/Stéréotype/ID
        ID = pElements.FindElementId(pElement.Name, pElement.Stereotype, ElementTagHelper.GetTaggedValue(pElement, "ID", ""))
        If ID <> 0 Then Return ID

        'Sélectionne l'ID de l'élément dont le Classifier est l'élément cherché
        Dim requete As String = $"SELECT o1.Object_ID FROM t_object o1, t_diagramobjects td WHERE o1.Object_ID = td.Object_ID AND td.Diagram_ID = {pParentID} AND o1.Classifier = {pElement.ElementID}"

        'Récupère les données
        Dim MyReq As QueryResult = New QueryResult(requete)
        If MyReq.HasRows() Then

            ' Only the first returned row is used.
            ID = CInt(MyReq.GetValue("Row,Object_ID"))
            If ID <> 0 Then Return ID

        End If

        ' Outside instance mode the search ends after the three direct lookups.
        If Not AppState.Project.IsInstanceModel Then Return 0

        'Vérifie si l'ExternalRequirement est relié par des interactions
        If pElement.Stereotype <> "ExternalRequirement" Then Return 0

        'Sous-cas 1:
        requete = $"SELECT o1.Object_ID FROM t_object o1, t_object o2, t_object o3, t_diagramobjects td, t_connector c1, t_connector c2 WHERE o1.Stereotype = 'ExternalRequirement' AND o1.Object_ID = td.Object_ID AND td.Diagram_ID = {pParentID}"
        ' Sub-case 1 matches an ExternalRequirement o1 on the diagram with an Interaction o1 to
        ' o2, while pElement has an Interaction to o3. o2 and o3 must be distinct objects sharing
        ' a nonzero Classifier.
        requete &= " AND c1.Stereotype = 'Interaction' AND c2.Stereotype = 'Interaction' AND o2.Classifier = o3.Classifier AND NOT o3.Classifier = 0 AND NOT c1.Connector_ID = c2.Connector_ID AND NOT o2.Object_ID = o3.Object_ID"
        requete &= $" AND c1.Start_Object_ID = o1.Object_ID AND c1.End_Object_ID = o2.Object_ID AND c2.Start_Object_ID = {pElement.ElementID} AND c2.End_Object_ID = o3.Object_ID"

        'Récupère les données
        MyReq = New QueryResult(requete)
        If MyReq.HasRows() Then

            ID = CInt(MyReq.GetValue("Row,Object_ID"))
            If ID <> 0 Then Return ID

        End If

        'Sous-cas 2:
        requete = $"SELECT o1.Object_ID FROM t_object o1, t_object o2, t_object o3, t_diagramobjects td, t_connector c1, t_connector c2 WHERE o1.Stereotype = 'ExternalRequirement' AND o1.Object_ID = td.Object_ID AND td.Diagram_ID = {pParentID}"
        ' Sub-case 2 is the same match with both Interaction directions reversed.
        requete &= " AND c1.Stereotype = 'Interaction' AND c2.Stereotype = 'Interaction' AND o2.Classifier = o3.Classifier AND NOT o3.Classifier = 0 AND NOT c1.Connector_ID = c2.Connector_ID AND NOT o2.Object_ID = o3.Object_ID"
        requete &= $" AND c1.Start_Object_ID = o2.Object_ID AND c1.End_Object_ID = o1.Object_ID AND c2.Start_Object_ID = o3.Object_ID AND c2.End_Object_ID = {pElement.ElementID}"

        'Récupère les données
        MyReq = New QueryResult(requete)
        If MyReq.HasRows() Then

            ID = CInt(MyReq.GetValue("Row,Object_ID"))
            If ID <> 0 Then Return ID

        End If
        Return 0

    End Function


    ''' <summary>
    ''' Traitement des éléments du diagramme s'il n'est pas verrouillé
    ''' </summary>
    Public Sub LayoutObjects()

        'Contrôle du verrouillage du diagramme
        If dgr.IsLocked Then Return

        ' Reached only for unlocked diagrams. A locked diagram is skipped without any message.
        Dim traverser As New ElementTraverser()
        traverser.ProcessDiagram(Me)

    End Sub


    ''' <summary>
    ''' Ajout d'un objet dans le diagramme
    ''' </summary>
    Public Function AddObject() As DiagramObjectData

        Dim newObject As EA.DiagramObject = dgr.DiagramObjects.AddNew("", "")
        Return New DiagramObjectData(newObject)

    End Function


    ''' <summary>
    ''' Ajout d'un lien dans le diagramme
    ''' </summary>
    Public Function AddLink() As DiagramLinkWrapper

        Return New DiagramLinkWrapper(CType(dgr.DiagramLinks.AddNew("", ""), EA.DiagramLink), Me)

    End Function


    ''' <summary>
    ''' Retourne la liste des objets du diagramme
    ''' </summary>
    Public ReadOnly Iterator Property DiagramObjects() As IEnumerable(Of DiagramObjectData)

        Get

            ' The iterator runs lazily: Refresh happens each time enumeration starts, not when the
            ' property is read.
            Me.dgr.DiagramObjects.Refresh()
            For Each CurrentElt As EA.DiagramObject In Me.dgr.DiagramObjects

                Yield New DiagramObjectData(CurrentElt)

            Next

        End Get

    End Property


    ''' <summary>
    ''' Retourne la liste des éléments sélectionnés
    ''' </summary>
    Public ReadOnly Iterator Property SelectedElements() As IEnumerable(Of EA.Element)

        Get

            ' Each enumeration refreshes again, so Count() followed by First() in ProcessSelection
            ' refreshes twice.
            Me.dgr.SelectedObjects.Refresh()
            For Each CurrentElt As EA.DiagramObject In Me.dgr.SelectedObjects

                Yield AppState.GetCachedElement(CurrentElt.ElementID)

            Next

        End Get

    End Property


    ''' <summary>
    ''' Retourne la liste des liens du diagramme
    ''' </summary>
    Public ReadOnly Iterator Property DiagramLinks() As IEnumerable(Of DiagramLinkWrapper)

        Get

            dgr.DiagramLinks.Refresh()
            For Each CurrentLnk As EA.DiagramLink In dgr.DiagramLinks

                Yield New DiagramLinkWrapper(CurrentLnk, Me)

            Next

        End Get

    End Property


    ''' <summary>
    ''' Retourne le lien du connecteur donné, ajouté au diagramme s'il n'existe pas
    ''' </summary>
    Public Function FindOrAddLink(pConnectorID As Integer) As DiagramLinkWrapper

        For Each dgrLnk As DiagramLinkWrapper In DiagramLinks
            If dgrLnk.ConnectorId = pConnectorID Then Return dgrLnk
        Next
        ' A link is added only after a full scan finds none. Only ConnectorId is set on the new
        ' link.
        Dim newLink As DiagramLinkWrapper = AddLink() 'Ajoute un connecteur
        newLink.ConnectorId = pConnectorID
        Return newLink

    End Function


    ''' <summary>
    ''' Vidage du cache des éléments
    ''' </summary>
    Private Sub ClearElementCache()

        AppState.ElementsById.Clear()

    End Sub

#End Region


End Class
End Namespace
