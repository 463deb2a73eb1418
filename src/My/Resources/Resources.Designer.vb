Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property CachedResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("MELLANEX.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property DataVersion() As String
            Get
                Return CachedResourceManager.GetString("DATA_VERSION", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorAlphabetOnly() As String
            Get
                Return CachedResourceManager.GetString("ERROR_ALPHABETONLY", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorCantBreakdown() As String
            Get
                Return CachedResourceManager.GetString("ERROR_CANT_BREAKDOWN", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorCantFindToplevelElement() As String
            Get
                Return CachedResourceManager.GetString("ERROR_CANTFIND_TOPLEVELELEMENT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorCantSpecifyParent() As String
            Get
                Return CachedResourceManager.GetString("ERROR_CANTSPECIFY_PARENT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorDisabled() As String
            Get
                Return CachedResourceManager.GetString("ERROR_DISABLED", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorDragDropReq() As String
            Get
                Return CachedResourceManager.GetString("ERROR_DRAGDROP_REQ", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorDuplicateElement() As String
            Get
                Return CachedResourceManager.GetString("ERROR_DUPLICATE_ELEMENT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorDuplicateGroupName() As String
            Get
                Return CachedResourceManager.GetString("ERROR_DUPLICATE_GROUPNAME", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorDuplicateInteraction() As String
            Get
                Return CachedResourceManager.GetString("ERROR_DUPLICATE_INTERACTION", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorDuplicateItem() As String
            Get
                Return CachedResourceManager.GetString("ERROR_DUPLICATE_ITEM", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorDuplicateTypeName() As String
            Get
                Return CachedResourceManager.GetString("ERROR_DUPLICATE_TYPENAME", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorElementLocked() As String
            Get
                Return CachedResourceManager.GetString("ERROR_ELEMENT_LOCKED", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorEmptyName() As String
            Get
                Return CachedResourceManager.GetString("ERROR_EMPTY_NAME", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorEmptyNameAndId() As String
            Get
                Return CachedResourceManager.GetString("ERROR_EMPTY_NAMEANDID", resourceCulture)
            End Get

        End Property

        Friend ReadOnly Property ErrorExcelFailBadValue() As String
            Get
                Return CachedResourceManager.GetString("ERROR_EXCEL_FAIL_BADVALUE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorFailedExcel() As String
            Get
                Return CachedResourceManager.GetString("ERROR_FAILED_EXCEL", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorIdInvalidChar() As String
            Get
                Return CachedResourceManager.GetString("ERROR_ID_INVALIDCHAR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorInternalError1() As String
            Get
                Return CachedResourceManager.GetString("ERROR_INTERNALERROR1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorInternalError2() As String
            Get
                Return CachedResourceManager.GetString("ERROR_INTERNALERROR2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorInvalidCharDefault() As String
            Get
                Return CachedResourceManager.GetString("ERROR_INVALID_CHAR_DEFAULT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorInvalidCharName() As String
            Get
                Return CachedResourceManager.GetString("ERROR_INVALID_CHAR_NAME", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorInvalidCharOptions() As String
            Get
                Return CachedResourceManager.GetString("ERROR_INVALID_CHAR_OPTIONS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorInvalidElement() As String
            Get
                Return CachedResourceManager.GetString("ERROR_INVALID_ELEMENT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorInvalidInstance() As String
            Get
                Return CachedResourceManager.GetString("ERROR_INVALID_INSTANCE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorInvalidLeading() As String
            Get
                Return CachedResourceManager.GetString("ERROR_INVALID_LEADING", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorInvalidModelMode() As String
            Get
                Return CachedResourceManager.GetString("ERROR_INVALID_MODEL_MODE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorInvalidName() As String
            Get
                Return CachedResourceManager.GetString("ERROR_INVALID_NAME", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorInvalidPackage() As String
            Get
                Return CachedResourceManager.GetString("ERROR_INVALID_PACKAGE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorInvalidRequirementTypes() As String
            Get
                Return CachedResourceManager.GetString("ERROR_INVALID_REQUIREMENT_TYPES", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorInvalidToplevelElement() As String
            Get
                Return CachedResourceManager.GetString("ERROR_INVALID_TOPLEVELELEMENT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorInvalidVersion() As String
            Get
                Return CachedResourceManager.GetString("ERROR_INVALID_VERSION", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorInvalidXml() As String
            Get
                Return CachedResourceManager.GetString("ERROR_INVALID_XML", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorInvalidCharDisplayName() As String
            Get
                Return CachedResourceManager.GetString("ERROR_INVALIDCHAR_DISPLAYNAME", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorInvalidCharGroupName() As String
            Get
                Return CachedResourceManager.GetString("ERROR_INVALIDCHAR_GROUPNAME", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorInvalidTypeDiagram() As String
            Get
                Return CachedResourceManager.GetString("ERROR_INVALIDTYPE_DIAGRAM", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorInvalidTypeExecute() As String
            Get
                Return CachedResourceManager.GetString("ERROR_INVALIDTYPE_EXECUTE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorLayoutFailed() As String
            Get
                Return CachedResourceManager.GetString("ERROR_LAYOUT_FAILED", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorMultipleToplevelElement() As String
            Get
                Return CachedResourceManager.GetString("ERROR_MULTIPLE_TOPLEVELELEMENT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorNoElement() As String
            Get
                Return CachedResourceManager.GetString("ERROR_NO_ELEMENT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorNoIdSetting() As String
            Get
                Return CachedResourceManager.GetString("ERROR_NO_IDSETTING", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorNoSeparator() As String
            Get
                Return CachedResourceManager.GetString("ERROR_NO_SEPARATOR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorNoDefinition() As String
            Get
                Return CachedResourceManager.GetString("ERROR_NODEFINITION", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorNoTargetDiagram() As String
            Get
                Return CachedResourceManager.GetString("ERROR_NOTARGET_DIAGRAM", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorNotFoundBaseElement() As String
            Get
                Return CachedResourceManager.GetString("ERROR_NOTFOUND_BASEELEMENT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorNotFoundRelatedItem() As String
            Get
                Return CachedResourceManager.GetString("ERROR_NOTFOUND_RELATEDITEM", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorNotFoundReq() As String
            Get
                Return CachedResourceManager.GetString("ERROR_NOTFOUND_REQ", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorNotMatchRule() As String
            Get
                Return CachedResourceManager.GetString("ERROR_NOTMATCH_RULE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorNotOpenReqDiagram() As String
            Get
                Return CachedResourceManager.GetString("ERROR_NOTOPEN_REQDIAGRAM", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorNotSelectInDiagram() As String
            Get
                Return CachedResourceManager.GetString("ERROR_NOTSELECT_INDIAGRAM", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorNotSelectPackage() As String
            Get
                Return CachedResourceManager.GetString("ERROR_NOTSELECT_PACKAGE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorNotSpecifiedCondition() As String
            Get
                Return CachedResourceManager.GetString("ERROR_NOTSPECIFIED_CONDITION", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorNotSpecifiedDiagram() As String
            Get
                Return CachedResourceManager.GetString("ERROR_NOTSPECIFIED_DIAGRAM", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorNotSpecifiedGroupName() As String
            Get
                Return CachedResourceManager.GetString("ERROR_NOTSPECIFIED_GROUPNAME", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorNotSpecifiedName() As String
            Get
                Return CachedResourceManager.GetString("ERROR_NOTSPECIFIED_NAME", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorNotSpecifiedType() As String
            Get
                Return CachedResourceManager.GetString("ERROR_NOTSPECIFIED_TYPE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorReservedName() As String
            Get
                Return CachedResourceManager.GetString("ERROR_RESERVED_NAME", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorSelfInteraction() As String
            Get
                Return CachedResourceManager.GetString("ERROR_SELF_INTERACTION", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorSeparatorInvalidChar() As String
            Get
                Return CachedResourceManager.GetString("ERROR_SEPARATOR_INVALIDCHAR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorSpecifyTarget() As String
            Get
                Return CachedResourceManager.GetString("ERROR_SPECIFY_TARGET", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorSpecifyType() As String
            Get
                Return CachedResourceManager.GetString("ERROR_SPECIFY_TYPE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorUnsupportedDiagram() As String
            Get
                Return CachedResourceManager.GetString("ERROR_UNSUPPORTED_DIAGRAM", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorUnsupportedPackage() As String
            Get
                Return CachedResourceManager.GetString("ERROR_UNSUPPORTED_PACKAGE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorUpdateInternalData() As String
            Get
                Return CachedResourceManager.GetString("ERROR_UPDATE_INTERNALDATA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property HeaderBelongElement() As String
            Get
                Return CachedResourceManager.GetString("HEADER_BELONGELEMENT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property HeaderBelongElementId() As String
            Get
                Return CachedResourceManager.GetString("HEADER_BELONGELEMENTID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property HeaderBelongGroup() As String
            Get
                Return CachedResourceManager.GetString("HEADER_BELONGGROUP", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property HeaderBelongReq() As String
            Get
                Return CachedResourceManager.GetString("HEADER_BELONGREQ", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property HeaderDescription() As String
            Get
                Return CachedResourceManager.GetString("HEADER_DESCRIPTION", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property HeaderInput() As String
            Get
                Return CachedResourceManager.GetString("HEADER_INPUT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property HeaderName() As String
            Get
                Return CachedResourceManager.GetString("HEADER_NAME", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property HeaderOfId() As String
            Get
                Return CachedResourceManager.GetString("HEADER_OFID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property HeaderOfName() As String
            Get
                Return CachedResourceManager.GetString("HEADER_OFNAME", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property HeaderOutput() As String
            Get
                Return CachedResourceManager.GetString("HEADER_OUTPUT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property HeaderPair() As String
            Get
                Return CachedResourceManager.GetString("HEADER_PAIR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property HeaderRelatedItem() As String
            Get
                Return CachedResourceManager.GetString("HEADER_RELATEDITEM", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property HeaderType() As String
            Get
                Return CachedResourceManager.GetString("HEADER_TYPE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelModeDrawing() As String
            Get
                Return CachedResourceManager.GetString("LABEL_MODE_DRAWING", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelModeModeling() As String
            Get
                Return CachedResourceManager.GetString("LABEL_MODE_MODELING", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelProjectVersion() As String
            Get
                Return CachedResourceManager.GetString("LABEL_PROJECT_VERSION", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelMellanexAddin() As String
            Get
                Return CachedResourceManager.GetString("LABEL_SCDLADDIN", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelUnknownVersion() As String
            Get
                Return CachedResourceManager.GetString("LABEL_UNKNOWN_VERSION", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelUnsupportedType() As String
            Get
                Return CachedResourceManager.GetString("LABEL_UNSUPPORTEDTYPE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelVersion() As String
            Get
                Return CachedResourceManager.GetString("LABEL_VERSION", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MenuAbout() As String
            Get
                Return CachedResourceManager.GetString("MENU_ABOUT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MenuAutoLayout() As String
            Get
                Return CachedResourceManager.GetString("MENU_AUTOLAYOUT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MenuCopyPackage() As String
            Get
                Return CachedResourceManager.GetString("MENU_COPY_PACKAGE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MenuEdit() As String
            Get
                Return CachedResourceManager.GetString("MENU_EDIT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MenuEditAttribute() As String
            Get
                Return CachedResourceManager.GetString("MENU_EDIT_ATTRIBUTE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MenuEditGroupType() As String
            Get
                Return CachedResourceManager.GetString("MENU_EDIT_GROUPTYPE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MenuEditReqType() As String
            Get
                Return CachedResourceManager.GetString("MENU_EDIT_REQTYPE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MenuExportList() As String
            Get
                Return CachedResourceManager.GetString("MENU_EXPORT_LIST", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MenuExportXml() As String
            Get
                Return CachedResourceManager.GetString("MENU_EXPORT_XML", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MenuImportXml() As String
            Get
                Return CachedResourceManager.GetString("MENU_IMPORT_XML", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MenuMergeDiagram() As String
            Get
                Return CachedResourceManager.GetString("MENU_MERGE_DIAGRAM", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MenuOptions() As String
            Get
                Return CachedResourceManager.GetString("MENU_OPTIONS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MenuSelectElements() As String
            Get
                Return CachedResourceManager.GetString("MENU_SELECT_ELEMENTS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MenuShowDescription() As String
            Get
                Return CachedResourceManager.GetString("MENU_SHOW_DESCRIPTION", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MenuShowId() As String
            Get
                Return CachedResourceManager.GetString("MENU_SHOW_ID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MenuShowReviewView() As String
            Get
                Return CachedResourceManager.GetString("MENU_SHOW_REVIEWVIEW", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MenuShowType() As String
            Get
                Return CachedResourceManager.GetString("MENU_SHOW_TYPE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MenuSwitch() As String
            Get
                Return CachedResourceManager.GetString("MENU_SWITCH", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MenuUpdateProperties() As String
            Get
                Return CachedResourceManager.GetString("MENU_UPDATE_PROPERTIES", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgAddElements() As String
            Get
                Return CachedResourceManager.GetString("MSG_ADD_ELEMENTS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgAddRelatedItems() As String
            Get
                Return CachedResourceManager.GetString("MSG_ADD_RELATEDITEMS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgAddReq() As String
            Get
                Return CachedResourceManager.GetString("MSG_ADD_REQ", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgAutoId() As String
            Get
                Return CachedResourceManager.GetString("MSG_AUTO_ID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgCompleteCopyPackage() As String
            Get
                Return CachedResourceManager.GetString("MSG_COMPLETE_COPY_PACKAGE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgCompleteCreate() As String
            Get
                Return CachedResourceManager.GetString("MSG_COMPLETE_CREATE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgCompleteExecute() As String
            Get
                Return CachedResourceManager.GetString("MSG_COMPLETE_EXECUTE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgCompleteLayout() As String
            Get
                Return CachedResourceManager.GetString("MSG_COMPLETE_LAYOUT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgCompleteUpdate() As String
            Get
                Return CachedResourceManager.GetString("MSG_COMPLETE_UPDATE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgConfirmCantUndo() As String
            Get
                Return CachedResourceManager.GetString("MSG_CONFIRM_CANTUNDO", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgConfirmCopyPackage() As String
            Get
                Return CachedResourceManager.GetString("MSG_CONFIRM_COPY_PACKAGE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgConnectInteraction() As String
            Get
                Return CachedResourceManager.GetString("MSG_CONNECT_INTERACTION", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgCopyPosition() As String
            Get
                Return CachedResourceManager.GetString("MSG_COPY_POSITION", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgExportExtraTags() As String
            Get
                Return CachedResourceManager.GetString("MSG_EXPORT_EXTRATAGS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgExportFinished() As String
            Get
                Return CachedResourceManager.GetString("MSG_EXPORT_FINISHED", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgHighAsil() As String
            Get
                Return CachedResourceManager.GetString("MSG_HIGH_ASIL", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgIgnoreElement() As String
            Get
                Return CachedResourceManager.GetString("MSG_IGNORE_ELEMNET", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgInsertDividedPoint() As String
            Get
                Return CachedResourceManager.GetString("MSG_INSERT_DIVIDEDPOINT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgOpenTargetDiagram() As String
            Get
                Return CachedResourceManager.GetString("MSG_OPEN_TARGETDIAGRAM", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgReloadDiagram() As String
            Get
                Return CachedResourceManager.GetString("MSG_RELOAD_DIAGRAM", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgRestartEa() As String
            Get
                Return CachedResourceManager.GetString("MSG_RESTART_EA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgSelectPackage() As String
            Get
                Return CachedResourceManager.GetString("MSG_SELECT_PACKAGE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgSelectRequirement() As String
            Get
                Return CachedResourceManager.GetString("MSG_SELECT_REQUIREMENT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgSpecifyId() As String
            Get
                Return CachedResourceManager.GetString("MSG_SPECIFY_ID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgSpecifySrad() As String
            Get
                Return CachedResourceManager.GetString("MSG_SPECIFY_SRAD", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgUpdateRelatedId() As String
            Get
                Return CachedResourceManager.GetString("MSG_UPDATE_RELATEDID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgUpdateSyncProfile() As String
            Get
                Return CachedResourceManager.GetString("MSG_UPDATE_SYNCPROFILE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProfileFsr() As String
            Get
                Return CachedResourceManager.GetString("Profile_FSR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProfileHwsr() As String
            Get
                Return CachedResourceManager.GetString("Profile_HWSR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProfileSg() As String
            Get
                Return CachedResourceManager.GetString("Profile_SG", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProfileSwsr() As String
            Get
                Return CachedResourceManager.GetString("Profile_SWSR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProfileTsr() As String
            Get
                Return CachedResourceManager.GetString("Profile_TSR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Query2Req() As String
            Get
                Return CachedResourceManager.GetString("QUERY_2REQ", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QueryDiagramDrawing() As String
            Get
                Return CachedResourceManager.GetString("QUERY_DIAGRAM_DRAWING", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QueryDiagramModeling() As String
            Get
                Return CachedResourceManager.GetString("QUERY_DIAGRAM_MODELING", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QueryNfsrDrawing() As String
            Get
                Return CachedResourceManager.GetString("QUERY_NFSR_DRAWING", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QueryNfsrModeling() As String
            Get
                Return CachedResourceManager.GetString("QUERY_NFSR_MODELING", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QueryReq() As String
            Get
                Return CachedResourceManager.GetString("QUERY_REQ", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QueryNameAllReq() As String
            Get
                Return CachedResourceManager.GetString("QUERYNAME_ALLREQ", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QueryNameElement() As String
            Get
                Return CachedResourceManager.GetString("QUERYNAME_ELEMENT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QueryNameReqList() As String
            Get
                Return CachedResourceManager.GetString("QUERYNAME_REQLIST", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QueryNameReqListElement() As String
            Get
                Return CachedResourceManager.GetString("QUERYNAME_REQLIST_ELEMENT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QueryNameReqTable() As String
            Get
                Return CachedResourceManager.GetString("QUERYNAME_REQTABLE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QueryNameSpecifyTypeReq() As String
            Get
                Return CachedResourceManager.GetString("QUERYNAME_SPECIFYTYPE_REQ", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MellanexTechnology() As String
            Get
                Return CachedResourceManager.GetString("MELLANEXTechnology", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MellanexTechnologySr() As String
            Get
                Return CachedResourceManager.GetString("MELLANEXTechnology_SR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MellanexTechnology2() As String
            Get
                Return CachedResourceManager.GetString("MELLANEXTechnology2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringAfterDecomp() As String
            Get
                Return CachedResourceManager.GetString("STRING_AFTER_DECOMP", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringAsilNotDefined() As String
            Get
                Return CachedResourceManager.GetString("STRING_ASIL_NOTDEFINED", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringAsilList() As String
            Get
                Return CachedResourceManager.GetString("STRING_ASILLIST", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringBlack() As String
            Get
                Return CachedResourceManager.GetString("STRING_BLACK", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringCheck() As String
            Get
                Return CachedResourceManager.GetString("STRING_CHECK", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringCopy() As String
            Get
                Return CachedResourceManager.GetString("STRING_COPY", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringCross() As String
            Get
                Return CachedResourceManager.GetString("STRING_CROSS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringDefaultReqGroup() As String
            Get
                Return CachedResourceManager.GetString("STRING_DEFAULT_REQGROUP", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringDefaultReqType() As String
            Get
                Return CachedResourceManager.GetString("STRING_DEFAULT_REQTYPE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringDescription() As String
            Get
                Return CachedResourceManager.GetString("STRING_DESCRIPTION", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringEnum() As String
            Get
                Return CachedResourceManager.GetString("STRING_ENUM", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringFilterXmlFile() As String
            Get
                Return CachedResourceManager.GetString("STRING_FILTER_XMLFILE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringIndependent() As String
            Get
                Return CachedResourceManager.GetString("STRING_INDEPENDENT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringMark() As String
            Get
                Return CachedResourceManager.GetString("STRING_MARK", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringMergeConnector() As String
            Get
                Return CachedResourceManager.GetString("STRING_MERGE_CONNECTOR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringMergeInfoDiagram() As String
            Get
                Return CachedResourceManager.GetString("STRING_MERGE_INFO_DIAGRAM", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringMergeInfoElement() As String
            Get
                Return CachedResourceManager.GetString("STRING_MERGE_INFO_ELEMENT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringNoBelongGroup() As String
            Get
                Return CachedResourceManager.GetString("STRING_NO_BELONG_GROUP", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringNoName() As String
            Get
                Return CachedResourceManager.GetString("STRING_NONAME", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringNone() As String
            Get
                Return CachedResourceManager.GetString("STRING_NONE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringNoneBracket() As String
            Get
                Return CachedResourceManager.GetString("STRING_NONE_BRACKET", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringNotAllocated() As String
            Get
                Return CachedResourceManager.GetString("STRING_NOTALLOCATED", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringNotSpecified() As String
            Get
                Return CachedResourceManager.GetString("STRING_NOTSPECIFIED", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringSearchTerm() As String
            Get
                Return CachedResourceManager.GetString("STRING_SEARCHTERM", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringSearchTerm2() As String
            Get
                Return CachedResourceManager.GetString("STRING_SEARCHTERM2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringShowDescription() As String
            Get
                Return CachedResourceManager.GetString("STRING_SHOWDESCRIPTION", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringShowId() As String
            Get
                Return CachedResourceManager.GetString("STRING_SHOWID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringShowType() As String
            Get
                Return CachedResourceManager.GetString("STRING_SHOWTYPE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringValue() As String
            Get
                Return CachedResourceManager.GetString("STRING_STRING", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringType() As String
            Get
                Return CachedResourceManager.GetString("STRING_TYPE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringUnchange() As String
            Get
                Return CachedResourceManager.GetString("STRING_UNCHANGE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringUnknown() As String
            Get
                Return CachedResourceManager.GetString("STRING_UNKNOWN", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringWhite() As String
            Get
                Return CachedResourceManager.GetString("STRING_WHITE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TitleReviewView() As String
            Get
                Return CachedResourceManager.GetString("TITLE_REVIEWVIEW", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TitleMellanexAddin() As String
            Get
                Return CachedResourceManager.GetString("TITLE_MELLANEX_ADDIN", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TypeAnd() As String
            Get
                Return CachedResourceManager.GetString("TYPE_AND", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TypeAndOrConnector() As String
            Get
                Return CachedResourceManager.GetString("TYPE_ANDORCONNECTOR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TypeConnector() As String
            Get
                Return CachedResourceManager.GetString("TYPE_CONNECTOR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TypeConstraint() As String
            Get
                Return CachedResourceManager.GetString("TYPE_CONSTRAINT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TypeDecisionPoint() As String
            Get
                Return CachedResourceManager.GetString("TYPE_DECISIONPOINT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TypeDividedPoint() As String
            Get
                Return CachedResourceManager.GetString("TYPE_DIVIDEDPOINT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TypeElement() As String
            Get
                Return CachedResourceManager.GetString("TYPE_ELEMENT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TypeElementInstance() As String
            Get
                Return CachedResourceManager.GetString("TYPE_ELEMENTINSTANCE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TypeExternalPlant() As String
            Get
                Return CachedResourceManager.GetString("TYPE_EXTERNALPLANT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TypeExternalReq() As String
            Get
                Return CachedResourceManager.GetString("TYPE_EXTERNALREQ", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TypeFfi() As String
            Get
                Return CachedResourceManager.GetString("TYPE_FFI", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TypeFfiEndpoint() As String
            Get
                Return CachedResourceManager.GetString("TYPE_FFIENDPOINT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TypeGroupConstraint() As String
            Get
                Return CachedResourceManager.GetString("TYPE_GROUPCONSTRAINT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TypeGroupPair() As String
            Get
                Return CachedResourceManager.GetString("TYPE_GROUPPAIR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TypeInteraction() As String
            Get
                Return CachedResourceManager.GetString("TYPE_INTERACTION", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TypeLeading() As String
            Get
                Return CachedResourceManager.GetString("TYPE_LEADING", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TypeNfsr() As String
            Get
                Return CachedResourceManager.GetString("TYPE_NFSR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TypeOr() As String
            Get
                Return CachedResourceManager.GetString("TYPE_OR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TypeOtLink() As String
            Get
                Return CachedResourceManager.GetString("TYPE_OTLINK", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TypeParticipation() As String
            Get
                Return CachedResourceManager.GetString("TYPE_PATICIPATION", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TypeReqGroup() As String
            Get
                Return CachedResourceManager.GetString("TYPE_REQGROUP", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TypeReqInstance() As String
            Get
                Return CachedResourceManager.GetString("TYPE_REQINSTANCE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TypeRequirement() As String
            Get
                Return CachedResourceManager.GetString("TYPE_REQUIREMENT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TypeRequirementPair() As String
            Get
                Return CachedResourceManager.GetString("TYPE_REQUIREMENTPAIR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TypeSm() As String
            Get
                Return CachedResourceManager.GetString("TYPE_SM", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property XmlNs() As String
            Get
                Return CachedResourceManager.GetString("XMLNS", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
