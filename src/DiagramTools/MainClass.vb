' Implements the add-in class that EA creates through COM and calls through the EA_* event
' methods. Initialization builds the technology template, loads the project options and registers
' a custom search. CheckDatabaseConnection then sets bAddinDisabled, which most handlers test
' before doing anything. File open and close set up or clear the shared AppState: repository,
' selection, element cache and checker mode. The menu, double-click, element, connector and
' diagram handlers enforce modelling rules and assign requirement numbers. lastModificationTime
' throttles automatic layout, and currentElement carries a newly created requirement from
' EA_OnPostNewElement to EA_OnPostNewDiagramObject.
Imports EA
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Namespace DiagramTools
''' <summary>
''' The COM ProgId under which the host instantiates this class.
''' </summary>
<ProgId("MELLANEX.Connector")>
Public Class MainClass
    ''' <summary>
    ''' The review window, created lazily by ShowReviewWindow and then reused; it is only ever
    ''' assigned there.
    ''' </summary>
    Private oView As ReviewView
    ''' <summary>
    ''' Set on file open, before new elements, before deletions and after each layout.
    ''' EA_OnNotifyContextItemModified skips layout while less than one second has passed since this
    ''' time.
    ''' </summary>
    Private lastModificationTime As Date
    ''' <summary>
    ''' Created only when the add-in is enabled at post-initialization; used by the tree-drop and
    ''' new-connector checks.
    ''' </summary>
    Private oDropHandler As RequirementDropHandler
    ''' <summary>
    ''' Holds a requirement created in EA_OnPostNewElement so that EA_OnPostNewDiagramObject can act
    ''' on it. EA_OnPostNewConnector also uses it as scratch space and clears it afterwards.
    ''' </summary>
    Private currentElement As EA.Element
    ''' <summary>
    ''' True once the repository check has passed for the current file. It stops EA_FileOpen and
    ''' EA_OnContextItemChanged from checking again, and EA_FileClose and CheckDatabaseConnection
    ''' clear it.
    ''' </summary>
    Private bIsFileOpen As Boolean
    ''' <summary>
    ''' The single switch that almost every handler tests first; only CheckDatabaseConnection and
    ''' EA_OnContextItemChanged change it.
    ''' </summary>
    Private bAddinDisabled As Boolean = False
#Region "EA Addin Interface"
    '***Initialisation***
    Public Function EA_OnInitializeTechnologies(ByRef Repository As EA.Repository) As Object
        'Create any technology objects you will use during the
        'life of the add-in.
        CheckDatabaseConnection(Repository)
        ' An empty string gives EA no technology to load.
        If bAddinDisabled Then Return "" 'Disable Add-in if EA Version is to old

        ' Otherwise the XML built by TemplateBuilder is returned as the technology definition.
        Return TemplateBuilder.BuildTemplate()
    End Function
    Sub EA_OnPostInitialized(ByRef Repository As EA.Repository)
        ' Settings of a previous version are brought forward once, before the options object is
        ' created, so they are already in place; later starts keep the current ones.
        My.Settings.UpgradeOnce()
        AppState.WindowLayouts.LoadPositions()
        ' The options object is created before the check below, so AppState.Project exists even
        ' when the add-in ends up disabled.
        AppState.Project = New MellanexOptions
        ' The check runs again here because it recomputes both flags from scratch on every call.
        CheckDatabaseConnection(Repository)
        If bAddinDisabled Then Return 'Disable Add-in if EA Version is to old.
        ' The query becomes the Filter attribute of a custom SQL search named
        ' MELLANEX-Requirement, which AddDefinedSearches registers with EA.
        Dim searchString As String = AppState.BuildReportQuery("MELLANEX-Requirement")
        Repository.AddDefinedSearches("<?xml version='1.0' encoding='UTF-8'?><RootSearch><Search Name='MELLANEX-Requirement' GUID='{D3ED2013-0FFD-435a-87DC-0F90EF224461}' PkgGUID='-1' Type='0' LnksToObj='0' CustomSearch='1' AddinAndMethodName=''><SrchOn><RootTable Filter=""" & searchString & """ Type='-1'><TableName Display='Custom SQL Search' Name=''/><TableHierarchy Display='' Hierarchy=''/></RootTable></SrchOn><LnksTo/></Search></RootSearch>")

        ' Reached only when the add-in is enabled, so oDropHandler stays Nothing if it was
        ' disabled at this point.
        oDropHandler = New RequirementDropHandler

    End Sub
    ''' <summary>
    ''' Resets both flags and then tests the conditions in order, stopping at the first one that
    ''' fails. For example, LibraryVersion 1500 disables the add-in, and the edition, technology and
    ''' type checks are never reached. An empty connection string returns early with the add-in
    ''' still enabled.
    ''' </summary>
    Private Sub CheckDatabaseConnection(ByRef xrep As EA.Repository)
        ' bIsFileOpen is cleared on every check, so callers set it back to True only after the
        ' check has passed.
        bIsFileOpen = False
        bAddinDisabled = False

        ' bAddinDisabled is the single disable switch. It is set for a library older than 1600,
        ' an unknown edition, an undefined MELLANEX technology and a repository type other than SL3.
        If xrep.LibraryVersion < 1600 Then
            bAddinDisabled = True
            Return
        End If

        If xrep.EAEdition = -1 Then 'Disable Add-in if the EA edition is unknown
            bAddinDisabled = True
            Return
        End If

        ' Returning here skips the technology and repository-type tests. EA_GetMenuState still
        ' keeps every item except About disabled while the connection string is empty.
        If xrep.ConnectionString = "" Then 'no database connection --> do nothing
            Return
        End If

        If Not xrep.IsTechnologyEnabled("MELLANEX") Then 'Disable Add-in if the Technology MELLANEX is not defined
            bAddinDisabled = True
            Return
        End If

        ' The repository type must equal "SL3" exactly; any other value disables the add-in.
        If xrep.RepositoryType() <> "SL3" Then
            bAddinDisabled = True
            Return
        End If

    End Sub
    ''' <summary>
    ''' The re-check runs only when no earlier handler has already marked the file as open. After
    ''' that, the shared session state is reset in a fixed order: repository, project
    ''' initialization, selection, checker mode, review window, element cache.
    ''' </summary>
    Sub EA_FileOpen(ByRef Repository As EA.Repository)
        ' After EA_OnContextItemChanged has checked the repository and asked for the project
        ' mode, its result stands: a cancelled question keeps the add-in disabled for this file.
        If Not bIsFileOpen Then CheckDatabaseConnection(Repository)
        If bAddinDisabled Then Return

        ' Cleared so that the first diagram-modified notification for this file is not swallowed
        ' by a flag left over from before.
        AppState.IgnoreNextUpdate = False
        ' Stamping the time now means that diagram modifications arriving within the first second
        ' after opening are not laid out.
        lastModificationTime = Date.Now
        AppState.Repository = Repository
        AppState.Project.Initialize()
        bIsFileOpen = True
        AppState.Selection = New DiagramSelection
        currentElement = Nothing
        AppState.CheckerMode = False
        If AppState.Project.ShowReviewView Then
            ShowReviewWindow() 'Open the ReviewWindow if Option is selected
        End If
        ' Clearing the cache last drops elements cached from a previous file, including any read
        ' while the review window was opening.
        AppState.ElementsById.Clear()

    End Sub
    Sub EA_FileClose(ByRef Repository As EA.Repository)
        ' Cleared before the disabled test, so the next file always gets a fresh repository check.
        bIsFileOpen = False
        If bAddinDisabled Then Return

        If oView IsNot Nothing Then oView.UpdateStatus(False)
        ' The filter is reset while the selection object still exists, just before the reference
        ' is dropped.
        If AppState.Selection IsNot Nothing Then AppState.Selection.ResetFilter()
        AppState.Selection = Nothing
        currentElement = Nothing
        AppState.CheckerMode = False
        UpdateReviewWindowStatus(False)

        AppState.ElementsById.Clear() 'Delete ElementCache
        ' Forces a collection and waits for finalizers, so objects released above are finalized
        ' before the close finishes.
        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()
    End Sub
#End Region

#Region "EA-MenuInterface"
    ''' <summary>
    ''' EA first asks with MenuName "", then again with each submenu name this method returns. That
    ''' gives "" → "-MELLANEX" → its items, and MenuEdit → its items. When the add-in is disabled,
    ''' the main menu offers only About and the diagram context menu is empty.
    ''' </summary>
    Public Function EA_GetMenuItems(ByRef Repository As EA.Repository, ByVal MenuLocation As String, ByVal MenuName As String) As Object
        Select Case MenuLocation
            Case "MainMenu" ' define the top level menu option
                Select Case MenuName
                    Case ""
                        Return "-MELLANEX" 'Tree Main Menu, displayed as MELLANEX-Parent
                    Case My.Resources.MenuEdit
                        ' Each "-" entry is a separator.
                        Return New String() {My.Resources.MenuEditReqType, My.Resources.MenuEditGroupType, "-", My.Resources.MenuEditAttribute} 'Menü MELLANEX
                    Case "-MELLANEX"
                        If bAddinDisabled Then
                            Return My.Resources.MenuAbout
                        Else
                            Return New String() {My.Resources.MenuExportList, "-", My.Resources.MenuShowReviewView, "-", My.Resources.MenuOptions, My.Resources.MenuEdit, "-", My.Resources.MenuExportXml, My.Resources.MenuImportXml, "-", My.Resources.MenuAbout}
                        End If
                End Select
            Case "Diagram" ' define the context sensitive menu options for the diagram
                If bAddinDisabled Then
                    Return Nothing
                End If
                Select Case MenuName
                    Case "" 'Context-Diagram, displayed as top-level-Element in Context Menue
                        Return "-MELLANEX"
                    Case My.Resources.MenuSwitch
                        Return New String() {My.Resources.MenuSelectElements, My.Resources.MenuShowId, My.Resources.MenuShowType, My.Resources.MenuShowDescription}
                    Case "-MELLANEX"
                        ' The merge command is offered only in an instance model; otherwise the
                        ' shorter list below is returned.
                        If AppState.Project.IsInstanceModel Then
                            Return New String() {My.Resources.MenuSwitch, My.Resources.MenuAutoLayout, My.Resources.MenuUpdateProperties, My.Resources.MenuMergeDiagram}
                        End If
                        Return New String() {My.Resources.MenuSwitch, My.Resources.MenuAutoLayout, My.Resources.MenuUpdateProperties}
                End Select
        End Select
        ' Any other location or name gets no menu.
        Return Nothing
    End Function

    ''' <summary>
    ''' Both outputs start False, and IsChecked is never set. About is always enabled. Other items
    ''' need an enabled add-in and a non-empty connection string, and the items listed below also
    ''' need an open diagram.
    ''' </summary>
    Public Sub EA_GetMenuState(ByRef Repository As EA.Repository, ByVal Location As String, ByVal MenuName As String, ByVal ItemName As String, ByRef IsEnabled As Boolean, ByRef IsChecked As Boolean)
        IsEnabled = False
        IsChecked = False
        If ItemName = My.Resources.MenuAbout Then
            IsEnabled = True
        Else
            If bAddinDisabled Then Return
            If Repository.ConnectionString = "" Then Return
            Select Case ItemName
                Case My.Resources.MenuSelectElements, My.Resources.MenuShowId, My.Resources.MenuAutoLayout, My.Resources.MenuMergeDiagram, My.Resources.MenuShowDescription, My.Resources.MenuExportXml ' only enabled if a diagram is open
                    If Repository.GetCurrentDiagram Is Nothing Then
                        Exit Sub
                    End If
            End Select
            IsEnabled = True
        End If
    End Sub
    ''' <summary>
    ''' About works even when the add-in is disabled. Add-in-level commands are handled first and
    ''' return early. The remaining commands act on the current diagram.
    ''' </summary>
    Public Sub EA_MenuClick(ByRef Repository As EA.Repository, ByVal MenuLocation As String, ByVal MenuName As String, ByVal ItemName As String)
        Dim eaDiagram As MellanexDiagram

        If ItemName = My.Resources.MenuAbout Then
            Dim oAboutDialog As New AboutDialog(bAddinDisabled)
            oAboutDialog.ShowDialog(New ProcessWindow)
        Else
            If bAddinDisabled Then Return

            ' Every command starts with the current repository and an empty element cache, so it
            ' reads fresh element data.
            AppState.Repository = Repository
            AppState.ElementsById.Clear()
            ' From here on, any runtime error jumps to ErrorHandler, which shows Err.Description
            ' in a warning.
            On Error GoTo ErrorHandler

            If ItemName = My.Resources.MenuExportList Then
                Dim objExportListDialog As New ExportListDialog
                objExportListDialog.ShowDialog(New ProcessWindow)
                Return
            ElseIf ItemName = My.Resources.MenuOptions Then
                Dim obDialog As New OptionDialog
                ' Settings are persisted only when the dialog closes with OK; cancelling leaves
                ' them unsaved.
                If obDialog.ShowDialog(New ProcessWindow) <> DialogResult.OK Then Return
                AppState.Project.PersistSettings()
                Return
            ElseIf ItemName = My.Resources.MenuEditReqType Then
                Dim obDialog As New TypeDefinitionDialog
                If obDialog.ShowDialog(New ProcessWindow) <> DialogResult.OK Then Return
                AppState.Project.PersistSettings()
                Return
            ElseIf ItemName = My.Resources.MenuEditGroupType Then
                Dim obDialog As New RequirementGroupDefinitionDialog
                If obDialog.ShowDialog(New ProcessWindow) <> DialogResult.OK Then Return
                AppState.Project.PersistSettings()
                Return
            ElseIf ItemName = My.Resources.MenuEditAttribute Then
                Dim obDialog As New AttributeEditDialog
                If obDialog.ShowDialog(New ProcessWindow) <> DialogResult.OK Then Return
                AppState.Project.PersistSettings()
                Return
            ElseIf ItemName = My.Resources.MenuShowReviewView Then
                ShowReviewWindow()
                Return
            ElseIf ItemName = My.Resources.MenuImportXml Then
                Dim oImporter As New MellanexImporter
                oImporter.ImportDiagrams()
                Return
            End If

            eaDiagram = MellanexDiagram.FromCurrentDiagram()
            ' The remaining commands act on the open diagram and silently do nothing unless it is
            ' an MELLANEX diagram.
            If Not eaDiagram.IsMellanexDiagram() Then
                Return
            End If

            AppState.Selection.ResetFilter()

            Select Case ItemName
                Case My.Resources.MenuSelectElements
                    eaDiagram.CheckDiagram(True)
                Case My.Resources.MenuShowId
                    ' Each display switch writes the project's current setting for that option
                    ' into the diagram.
                    eaDiagram.SetDiagramOption("ShowID", AppState.Project.ShowReqId)
                Case My.Resources.MenuShowType
                    eaDiagram.SetDiagramOption("ShowType", AppState.Project.ShowReqType)
                Case My.Resources.MenuShowDescription
                    eaDiagram.SetDiagramOption("ShowNotes", AppState.Project.ShowReqDescription)
                Case My.Resources.MenuAutoLayout
                    eaDiagram.AutoLayout(True)
                Case My.Resources.MenuMergeDiagram
                    eaDiagram.MergeDiagram()
                Case My.Resources.MenuExportXml
                    Dim oExporter As New MellanexExporter
                    ' When BeginExport returns False, nothing is exported and no document is
                    ' saved.
                    If Not oExporter.BeginExport() Then Return
                    oExporter.ExportDiagram(eaDiagram)
                    oExporter.SaveDocument()
                Case My.Resources.MenuUpdateProperties
                    ' Property updates need at least one selected diagram object; otherwise a
                    ' warning is shown and nothing opens.
                    If Not eaDiagram.HasSelectedObjects() Then
                        Dialogs.ShowWarning(My.Resources.ErrorNotSelectInDiagram)
                        Return
                    End If
                    Dim oDialog As New UpdateMultiPropertiesDialog
                    oDialog.ShowDialog(New ProcessWindow)
            End Select
            ' This Return keeps normal execution from falling into the error handler below.
            Return

' Reached only through On Error.
ErrorHandler:
            Dialogs.ShowWarning(My.Resources.ErrorInternalError2 & vbNewLine & Err.Description)
        End If
    End Sub
    ''' <summary>
    ''' AddWindow hosts the COM control "MELLANEX.ReviewView" under the resource title and returns
    ''' it, cast to ReviewView. Later calls reuse it and only refresh its status.
    ''' </summary>
    Private Sub ShowReviewWindow()
        If oView Is Nothing Then
            oView = CType(AppState.Repository.AddWindow(My.Resources.TitleReviewView, "MELLANEX.ReviewView"), ReviewView)
        End If
        UpdateReviewWindowStatus()
    End Sub
    ''' <summary>
    ''' Does nothing without a view. When the add-in is disabled, the view is disabled whatever
    ''' AddinStatus says; otherwise UpdateStatus receives AddinStatus.
    ''' </summary>
    Private Sub UpdateReviewWindowStatus(Optional ByVal AddinStatus As Boolean = True)
        If oView IsNot Nothing Then
            If bAddinDisabled Then
                oView.ChangeEnableStatus(False)
            Else
                oView.UpdateStatus(AddinStatus)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returning True marks the double-click as handled by the add-in; False leaves it to EA. The
    ''' connector or element is dispatched by its exact Stereotype string.
    ''' </summary>
    Function EA_OnContextItemDoubleClicked(ByRef Repository As EA.Repository, ByVal GUID As String, ByVal ot As EA.ObjectType) As Boolean
        If bAddinDisabled Then Return False

        AppState.Repository = Repository
        AppState.ElementsById.Clear()

        On Error GoTo ErrorHandler
        If ot = EA.ObjectType.otConnector Then 'Check if Double-Click at Connector
            Dim oLink As ConnectorWrapper
            oLink = New ConnectorWrapper(GUID)

            Select Case oLink.Stereotype
                Case "Interaction", "FFI", "GroupPair", "RequirementPair"
                    Dim oSimpleDialog As New SimpleDialog
                    oSimpleDialog.SetConnector(oLink)
                    oSimpleDialog.ShowDialog(New ProcessWindow)
                    ' NotifyChange runs whatever the dialog result was.
                    oLink.NotifyChange()
                    Return True
                Case "Leading"
                    Dim oDecompositionDialog As New DecompositionDialog
                    oDecompositionDialog.LoadNfsr(oLink)
                    oDecompositionDialog.ShowDialog(New ProcessWindow)
                    Return True
                Case "Participation", "OTLink", "LogicalLink"
                    ' True without any action still claims the double-click for these stereotypes.
                    Return True 'Do nothing
            End Select
        ElseIf ot = EA.ObjectType.otElement Then
            Dim oElement As EA.Element
            oElement = Repository.GetElementByGuid(GUID)

            Select Case oElement.Stereotype
                Case "SR", "SRInstance"
                    CreateRequirement(oElement)
                    Return True
                Case "NFSR", "NFSRInstance"
                    CreateRequirement(oElement)
                    Return True
                Case "Element", "ElementInstance"
                    Dim oElementEditor As New ElementEditor(oElement)
                    oElementEditor.OpenEditDialog()
                    Return True
                Case "DecisionPoint"
                    Dim oElementEditor As New ElementEditor(oElement)
                    oElementEditor.OpenEditDialog()
                    Return True
                Case "RequirementGroup", "ConnectorPoint", "ExternalRequirement", "ExternalPlant"
                    Dim oSimpleDialog As New SimpleDialog
                    oSimpleDialog.SetElement(oElement)
                    oSimpleDialog.ShowDialog(New ProcessWindow)
                    Return True
                Case "DividedPoint"
                    Dim oDividedPointDialog As New DividedPointDialog
                    oDividedPointDialog.Bind(New ElementEditor(oElement))
                    If oDividedPointDialog.ShowDialog(New ProcessWindow) = DialogResult.OK Then
                        ' The cached state of the element is invalidated only when the dialog
                        ' closes with OK.
                        AppState.InvalidateElement(oElement.ElementID)
                    End If
                    Return True
                Case "FFIEndpoint"
                    Return True 'Do nothing
            End Select

            ' Fallback for elements that carry the MELLANEX::SR stereotype but whose Stereotype string
            ' matched none of the cases above.
            If oElement.HasStereotype("MELLANEX::SR") Then
                CreateRequirement(oElement)
                Return True
            End If

        End If
        ' Unmatched connectors and elements, and any other object type, are left to EA.
        Return False

ErrorHandler:
        Dialogs.ShowWarning(String.Format("{0}{1}{2}", My.Resources.ErrorInternalError1, vbNewLine, Err.Description))
        Return False

    End Function

    ''' <summary>
    ''' When BindElement fails, only a warning is shown. The traversal over the element runs only
    ''' after the dialog closes with OK.
    ''' </summary>
    Private Sub CreateRequirement(ByRef oElement As EA.Element)
        Dim oRequirementDialog As New RequirementDialog
        If Not oRequirementDialog.BindElement(oElement) Then
            Dialogs.ShowWarning(My.Resources.ErrorNoDefinition)
            Return
        End If

        If oRequirementDialog.ShowDialog(New ProcessWindow) <> DialogResult.OK Then Return

        Dim oTraverser As New ElementTraverser
        oTraverser.Run(oElement)

    End Sub

    Function EA_OnPostNewElement(ByRef Repository As EA.Repository, ByVal Info As EA.EventProperties) As Boolean
        ' Cleared before anything else, so a disabled add-in or a non-requirement element leaves
        ' nothing for EA_OnPostNewDiagramObject.
        currentElement = Nothing
        If bAddinDisabled Then Return False

        Dim oDiagram As MellanexDiagram = MellanexDiagram.FromCurrentDiagram()
        If Not oDiagram.IsMellanexDiagram() Then
            Return False
        End If

        On Error GoTo ErrorHandler
        Dim oElement As EA.Element

        ' The first event property holds the new element's ID.
        oElement = Repository.GetElementByID(CInt(Info.Get(0).Value))
        Select Case oElement.Type

            Case "Decision" 'Activity Diagramm Decission Point
                Select Case oElement.Stereotype
                    Case "ConnectorPoint", "ExternalRequirement"
                        ' A name that is already empty needs no update, so False reports that
                        ' nothing changed. Otherwise the name is cleared and saved, and True is
                        ' returned.
                        If oElement.Name = "" Then
                            Return False
                        Else
                            oElement.Name = ""
                        End If
                        oElement.Update()

                        Return True
                    Case "DividedPoint"
                        'Nur beim Anlegen des DP: Type ändern, sofern passende Farbe eingestellt.
                        If AppState.Project.DividedPointType <> "black" Then
                            ElementTagHelper.SetTaggedValue(oElement, "type", "volatile", False)
                        End If

                        oElement.Name = ""
                        oElement.Update()
                        Return True
                    Case Else
                        Return False
                End Select
            Case "Class" 'Element Neu angelegt?
                'Stereotype setzen, wenn == ""
                If oElement.Stereotype <> "" Then Return False
                oElement.StereotypeEx = "MELLANEX::Element"
                oElement.Name = "Element"
                oElement.Update()
                Return True
            Case "Requirement"
                If Not AppState.IsRequirementElement(oElement, True) Then Return False

                Dim oIdGenerator As New RequirementIdGenerator
                ' The requirement is numbered and then kept in currentElement for the following
                ' diagram-object event.
                oIdGenerator.TryAssignNumber(oElement)

                currentElement = oElement

                Return True
        End Select
' The label is also reached when an element type matches no case, which gives False for those
' types.
ErrorHandler:
        Return False
    End Function
#End Region

#Region "EA-Tree Interface"
    ''' <summary>
    ''' Layout runs only for a diagram notification when CalculateAsil is on, no ignore flag is
    ''' pending, the diagram is MELLANEX but not RTD, and at least a second has passed since the
    ''' last change.
    ''' </summary>
    Public Sub EA_OnNotifyContextItemModified(ByRef Repository As EA.Repository, ByVal GUID As String, ByVal ot As EA.ObjectType)

        If bAddinDisabled Then Return
        If ot <> EA.ObjectType.otDiagram Then Return 'Not a Diagram

        If Not AppState.Project.CalculateAsil Then Return

        ' One notification is consumed and ignored while IgnoreNextUpdate is set, and the flag is
        ' cleared, so only the next one is skipped.
        If AppState.IgnoreNextUpdate Then
            AppState.IgnoreNextUpdate = False
            Return
        End If

        Dim oDiagram As MellanexDiagram
        oDiagram = New MellanexDiagram(GUID)
        If Not oDiagram.IsMellanexDiagram() Or oDiagram.DiagramKind = "RTD" Then Return

        ' Duration makes the difference absolute. If the last change was 0.4 s ago, 0.4 < 1 and
        ' the layout is skipped; after 2 s it runs.
        Dim elapsed As TimeSpan = lastModificationTime.Subtract(Date.Now).Duration
        If elapsed.TotalSeconds < 1 Then Return 'Diagram already updated.

        AppState.ElementsById.Clear()
        oDiagram.LayoutObjects()
        ' Restamping after the layout means that notifications caused by the layout itself within
        ' the next second are skipped.
        lastModificationTime = Date.Now
    End Sub
#End Region

#Region "EA-Project Interface"
    ''' <summary>
    ''' The first repository notification while no file is marked open runs the check and the
    ''' project configuration. Later notifications only maintain the checker-mode selection.
    ''' </summary>
    Public Sub EA_OnContextItemChanged(ByVal Repository As EA.Repository, ByVal GUID As String, ByVal ot As EA.ObjectType)
        AppState.Repository = Repository

        If Not bIsFileOpen And ot = EA.ObjectType.otRepository Then
            CheckDatabaseConnection(Repository)
            If bAddinDisabled Then Return
            ' When EnsureConfigured returns False, the add-in is disabled for this file; it is
            ' re-enabled only by a later check.
            bAddinDisabled = Not AppState.Project.EnsureConfigured()
            UpdateReviewWindowStatus()
            ' Not reached when the check disabled the add-in, so the next file open or repository
            ' notification checks again.
            bIsFileOpen = True
        Else

            If bAddinDisabled Then Return

            If AppState.CheckerMode Then
                ' In checker mode, every context change resets the filter, even for objects that
                ' are not elements.
                AppState.Selection.ResetFilter()
            End If

            If ot <> EA.ObjectType.otElement Then Return
            If Not AppState.CheckerMode Then Return

            ' Only element selections are mirrored into the checker selection.
            AppState.Selection.SelectElementByGuid(GUID)
        End If
    End Sub

#End Region

#Region "EA-Diagramm Interface"
    ''' <summary>
    ''' True lets the drop proceed; False cancels it. Only events whose Type property is "4" are
    ''' examined, and only on MELLANEX diagrams.
    ''' </summary>
    Function EA_OnPreDropFromTree(ByRef Repository As EA.Repository, ByVal info As EA.EventProperties) As Boolean
        If bAddinDisabled Then Return True
        If info.Get("Type").Value <> "4" Then Return True

        Dim oCurrentDiagram As MellanexDiagram = New MellanexDiagram(info.Get("DiagramID").Value.ToString())
        If Not oCurrentDiagram.IsMellanexDiagram() Then
            Return True
        End If

        Dim oCurrentElement As EA.Element = AppState.GetCachedElement(CInt(info.Get("ID").Value))

        ' The drop handler decides: True from OnElementDropped means it handled the drop, so EA's
        ' own placement is cancelled.
        If oDropHandler.OnElementDropped(info, oCurrentElement, oCurrentDiagram) Then Return False

        Return True 'Nicht abgebrochen; Grafische Darstellung darf hinzugefügt werden
    End Function
    Sub EA_OnPostOpenDiagram(ByRef Repository As EA.Repository, ByVal DiagramID As Integer)
        If bAddinDisabled Then Return
        Dim oCurrentDiagram As MellanexDiagram = New MellanexDiagram(DiagramID)
        If Not oCurrentDiagram.IsMellanexDiagram() Then Return
        ' The cache is cleared only for MELLANEX diagrams, just before they are refreshed.
        AppState.ElementsById.Clear()

        oCurrentDiagram.RefreshByType()
    End Sub

    ''' <summary>
    ''' Checks apply only when CheckRule is on and the connector is an Association whose stereotype
    ''' contains "Interaction" as a substring. True allows the connector; False refuses it.
    ''' </summary>
    Public Function EA_OnPreNewConnector(ByRef Repository As EA.Repository, ByVal Info As EA.EventProperties) As Boolean
        If bAddinDisabled Then Return True
        If Not AppState.Project.CheckRule Then Return True
        If Info.Get("Type").Value <> "Association" Then Return True
        If Not (Info.Get("Stereotype").Value.Contains("Interaction")) Then Return True
        AppState.ElementsById.Clear()
        ' Client and supplier IDs are compared as event values; a connector from an element to
        ' itself is refused.
        If Info.Get("ClientID").Value = Info.Get("SupplierID").Value Then
            Dialogs.ShowWarning(My.Resources.ErrorSelfInteraction)
            Return False
        End If

        ' A second outgoing Interaction from the same client is refused.
        If oDropHandler.HasInteractionConnector(Info) Then
            Dialogs.ShowWarning(My.Resources.ErrorDuplicateInteraction)
            Return False
        End If

        Return True 'Nicht abgebrochen; Grafische Darstellung darf hinzugefügt werden
    End Function

    ''' <summary>
    ''' Always returns False. Only unstereotyped Nesting connectors on a MELLANEX diagram are
    ''' processed: with UseParentIds, the client element is numbered; with InheritAsil, the
    ''' supplier's nested elements are synchronized with its rating.
    ''' </summary>
    Public Function EA_OnPostNewConnector(ByRef Repository As EA.Repository, ByVal Info As EA.EventProperties) As Boolean
        If bAddinDisabled Then Return False
        Dim oDiagram As MellanexDiagram

        oDiagram = MellanexDiagram.FromCurrentDiagram()
        If Not oDiagram.IsMellanexDiagram() Then Return False

        Dim link As New ConnectorWrapper(Info.Get("ConnectorID").Value.ToString)
        If link.ConnectorType <> "Nesting" Then
            Return False
        End If

        If link.Stereotype <> "" Then
            Return False
        End If

        currentElement = Nothing
        If AppState.Project.UseParentIds Then
            If currentElement Is Nothing Then
                currentElement = Repository.GetElementByID(link.ClientId)
                If Not AppState.IsRequirementElement(currentElement, False) Then Return False
                If currentElement Is Nothing Then Return False
            ElseIf link.ClientId <> currentElement.ElementID Then
                Return False
            End If

            Dim oIdGenerator As New RequirementIdGenerator
            oIdGenerator.TryAssignNumber(currentElement)

        End If
        If AppState.Project.InheritAsil Then
            Dim oDiagramLayout As New DiagramLayout
            Dim supplierElement As EA.Element = Repository.GetElementByID(link.SupplierId)
            oDiagramLayout.SyncNestedElements(supplierElement, New AsilRating(supplierElement, Nothing), False)
        End If

        ' Cleared so that the following diagram-object event does not treat the connector's client
        ' as a new requirement.
        currentElement = Nothing
        Return False

    End Function

    ''' <summary>
    ''' On close, layout runs only when CalculateAsil is off, the opposite of the condition in
    ''' EA_OnNotifyContextItemModified.
    ''' </summary>
    Sub EA_OnPostCloseDiagram(ByRef Repository As EA.Repository, ByVal DiagramID As Integer)
        If bAddinDisabled Then Return
        If AppState.Selection IsNot Nothing Then AppState.Selection.ResetFilter()

        If Not AppState.Project.CalculateAsil Then
            Dim oDiagram As New MellanexDiagram(DiagramID)
            oDiagram.LayoutObjects()
        End If
    End Sub

    Function EA_OnPreNewElement(ByRef Repository As EA.Repository, ByVal Info As EA.EventProperties) As Boolean
        If bAddinDisabled Then Return True

        ' The timestamp is taken before the IsInstanceModel check, so any new element suppresses
        ' layout for the next second.
        lastModificationTime = Date.Now

        ' Outside an instance model, and for types other than Requirement, creation is always
        ' allowed.
        If Not AppState.Project.IsInstanceModel Then Return True

        '要求のノードが追加されたならば
        If Info.Get("Type").Value <> "Requirement" Then Return True

        Dim iDiaID As Integer = CInt(Info.Get("DiagramID").Value)
        ' A DiagramID of 0 is allowed without any further check.
        If iDiaID = 0 Then Return True
        Dim oCurrentDiagram As MellanexDiagram = New MellanexDiagram(iDiaID)

        ' Same rule as in EA_OnPostNewDiagramObject. The restriction list is checked only on MELLANEX
        ' diagrams whose kind is neither RTD nor MELLANEX, and every other case is allowed.
        If Not (oCurrentDiagram.IsMellanexDiagram() AndAlso oCurrentDiagram.DiagramKind <> "RTD") OrElse oCurrentDiagram.DiagramKind = "MELLANEX" Then Return True

        ' For example, a requirement on a diagram of another kind whose stereotype is in the
        ' restriction list is refused with a warning; on an RTD or MELLANEX diagram it is allowed.
        If AppState.Project.SrTypes.GetNewElementRestrictionsList().Contains(CStr(Info.Get("Stereotype").Value)) Then
            Dialogs.ShowWarning(My.Resources.ErrorDragDropReq)
            Return False
        End If

        Return True 'Nicht abgebrochen; Grafische Darstellung darf hinzugefügt werden
    End Function
#End Region

#Region "Output tab"
    'Menu command from Output/MELLANEX context tree
    Sub EA_OnOutputItemDoubleClicked(ByRef Repository As EA.Repository, ByVal TabName As String, ByVal LineText As String, ByVal ID As Integer)
        ' Reacts only to lines on the MELLANEX tab that have text and a non-zero ID, and only
        ' while a MELLANEX diagram is current.
        If bAddinDisabled Then Return
        If TabName <> "MELLANEX" Then Return

        If LineText = "" Or ID = 0 Then
            Return
        End If

        Dim cDiagram As MellanexDiagram
        cDiagram = MellanexDiagram.FromCurrentDiagram()

        If Not cDiagram.IsMellanexDiagram() Then Return
        cDiagram.RemoveSelectionAndFind(ID)

    End Sub
#End Region

    ''' <summary>
    ''' The delete handlers only stamp the time, without any disabled check, and True always lets
    ''' the deletion proceed.
    ''' </summary>
    Public Function EA_OnPreDeleteDiagramObject(ByRef Repository As EA.Repository, ByVal Info As EA.EventProperties) As Boolean
        lastModificationTime = Date.Now
        Return True
    End Function

    Public Function EA_OnPreDeleteConnector(ByRef Repository As EA.Repository, ByVal Info As EA.EventProperties) As Boolean
        lastModificationTime = Date.Now
        Return True
    End Function

    ''' <summary>
    ''' No disabled check is needed here, because EA_OnPostNewElement clears currentElement before
    ''' its own disabled test. Only an NFSR requirement in an instance model on a MELLANEX diagram
    ''' of another kind produces an instance, and the result of CreateNfsrInstance is returned.
    ''' </summary>
    Public Function EA_OnPostNewDiagramObject(ByVal Repository As EA.Repository, ByVal Info As EA.EventProperties) As Boolean
        If currentElement Is Nothing Then Return False
        If Not AppState.Project.IsInstanceModel Then Return False
        If currentElement.Stereotype <> "NFSR" Then Return False

        Dim oDiagram As MellanexDiagram = MellanexDiagram.FromCurrentDiagram()
        ' Passes only for MELLANEX diagrams whose kind is neither RTD nor MELLANEX. For example, kind
        ' "MELLANEX" returns False here, and a non-MELLANEX diagram returns False too.
        If Not (oDiagram.IsMellanexDiagram() AndAlso oDiagram.DiagramKind <> "RTD") OrElse oDiagram.DiagramKind = "MELLANEX" Then Return False

        Dim oDiagramLayout As New DiagramLayout
        Return oDiagramLayout.CreateNfsrInstance(currentElement, oDiagram)
    End Function

End Class
End Namespace
