' Holds the add-in's settings in two stores: per-user values in My.Settings, and per-project
' values kept as one semicolon-separated string in the Description of the t_xref row named
' 'MELLANEX_Options'. Load reads user settings first and then project settings. Project loading
' always begins by resetting the project fields to defaults, so any field that is missing or
' unreadable keeps its default. Save writes user settings and then the project row, and
' _foundProjectOptions decides whether that row is inserted or updated.
Namespace MELLANEX
Friend Class Options
    Property IDPrefix As String

    Property AutoID As Boolean
    Property AutoID_AddParentID As Boolean
    Property AutoID_InheritFromRoot As Boolean
    Property AutoID_SeparatorOfMe As String
    Property AutoID_SeparatorOfParent As String
    Property AutoID_Length As Integer

    Property UseInstance As Boolean
    Property ApplyColorToInstance As Boolean

    Property AutoUpdateASIL As Boolean

    Property CheckRule As Boolean

    Property ShowUserFriendlyName As Boolean

    Property DividedPointType As String

    Property AutoInheritASIL As Boolean

    Property ShowReviewView As Boolean

    Property LayoutByType As Boolean

    Property ShowOutputWindow As Boolean

    Property RequirementTypes As RequirementTypes
    Property RequirementTypesInProject As String
    Property RequirementGroupTypes As RequirementGroupTypes
    Property RequirementGroupTypesInProject As String

    Property DataVersion As String

    Property ShowReqID As Boolean
    Property ShowReqType As Boolean
    Property ShowReqDescription As Boolean

    ''' <summary>
    ''' True once the project row has been read or written; it chooses between UPDATE and INSERT in
    ''' SaveProjectOptions.
    ''' </summary>
    Dim _foundProjectOptions As Boolean

    Public Sub Load()
        _foundProjectOptions = False
        LoadUserOptions()
        LoadProjectOptions()
    End Sub

    ''' <summary>
    ''' Returns True when the project already has options or the user confirms the mode dialog. On
    ''' confirmation the current project values are written, so later calls find the row. Cancelling
    ''' returns False and writes nothing.
    ''' </summary>
    Public Function CheckMode() As Boolean
        LoadProjectOptions()
        If _foundProjectOptions Then Return True
        ' プロジェクト単位のオプションがない場合はモードの指定を求める
        Dim dlg As New ModeSpeficyDialog
        Dim parent As New ParentWindow()
        If dlg.ShowDialog(parent) <> DialogResult.OK Then Return False
        SaveProjectOptions()
        Return True
    End Function

    Private Sub LoadUserOptions()
        With My.Settings
            ' User settings of a previous application version are carried over once, before
            ' they are read.
            If .UpgradeRequired Then
                .Upgrade()
                .UpgradeRequired = False
                .Save()
            End If
            AutoUpdateASIL = .CalcurateASIL
            CheckRule = .CheckRule
            ShowUserFriendlyName = .ShowDisplayName
            DividedPointType = .DividedPointType
            ShowReviewView = .ShowReviewView
            LayoutByType = .LayoutByType
            ShowReqID = .ShowReqID
            ShowReqType = .ShowReqType
            ShowReqDescription = .ShowReqDescription
            ShowOutputWindow = .ShowOutputWindow
        End With
    End Sub

    ''' <summary>
    ''' Fields are read by position from the string that ConnectOptions builds, and positions 3 and
    ''' 13 are skipped. RequirementTypes is not taken from the project: its text goes to
    ''' RequirementTypesInProject, while RequirementTypes keeps the value built from user settings.
    ''' </summary>
    Private Sub LoadProjectOptions()
        ResetProjectOptions()

        ' 現在のプロジェクトに記録されているオプションを取得する
        Dim sql = New SQLQuery("SELECT Description FROM t_xref WHERE Name = 'MELLANEX_Options'")
        If sql.IsEmpty() Then
            _foundProjectOptions = False
        Else
            _foundProjectOptions = True
            ' Any failure, such as too few fields or a value that does not convert to Boolean or
            ' Integer, jumps to L0. Fields assigned before the failure keep their loaded values,
            ' and the rest keep their defaults. For example, a 13-field string stops at
            ' options(14), so the attribute list stays empty and DataVersion stays at the resource
            ' value.
            On Error GoTo L0
            Dim options() As String = Split(sql.ToString, ";")
            IDPrefix = options(0)
            UseInstance = options(1)
            RequirementTypesInProject = options(2)
            AutoID = options(4)
            AutoID_AddParentID = options(5)
            AutoID_SeparatorOfParent = options(6)
            AutoID_Length = options(7)
            ApplyColorToInstance = options(8)
            AutoInheritASIL = options(9)
            AutoID_InheritFromRoot = options(10)
            RequirementGroupTypesInProject = options(11)
            AutoID_SeparatorOfMe = options(12)
            g_myAttributesList = New AttributesList(options(14))
            DataVersion = options(15)
L0:
        End If
    End Sub

    Public Sub Save()
        With My.Settings
            .CalcurateASIL = AutoUpdateASIL
            .CheckRule = CheckRule
            .ShowDisplayName = ShowUserFriendlyName
            .SRTypes = RequirementTypes.ToString()
            .GroupTypes = RequirementGroupTypes.ToString
            .DividedPointType = DividedPointType
            .ShowReviewView = ShowReviewView
            .LayoutByType = LayoutByType
            .ShowReqID = ShowReqID
            .ShowReqType = ShowReqType
            .ShowReqDescription = ShowReqDescription
            .ShowOutputWindow = ShowOutputWindow
            .Save()
        End With

        SaveProjectOptions()
    End Sub

    Private Sub SaveProjectOptions()
        ' After the first save the row exists, so later saves update it instead of inserting a
        ' second 'MELLANEX_Options' row.
        If _foundProjectOptions Then
            ' Single quotes are doubled because the text is placed inside a quoted SQL literal.
            SQLExecute.Run(String.Format("UPDATE t_xref SET Description = '{0}' WHERE Name = 'MELLANEX_Options'", ConnectOptions.Replace("'", "''")))
        Else
            ' The new row gets a fresh GUID as its XrefID; the doubled braces in the format string
            ' emit literal braces around it.
            SQLExecute.Run(String.Format("INSERT INTO t_xref (Name, Description, Type, XrefID, Client, Supplier) Values ('MELLANEX_Options', '{0}', 'Settings', '{{{1}}}', '<none>', '<none>')", ConnectOptions.Replace("'", "''"), Guid.NewGuid().ToString))
        End If
        _foundProjectOptions = True
    End Sub

    Private Function ConnectOptions() As String
        ' Field order must match the indices that LoadProjectOptions reads. For example, AutoID is
        ' argument 3 but lands at position 4, because the literal FALSE fills position 3; likewise
        ' the attribute list lands at 14, after the literal False at 13.
        Return String.Format("{0};{1};{2};FALSE;{3};{4};{5};{6};{7};{8};{9};{10};{11};False;{12};{13};;",
                             IDPrefix, UseInstance, RequirementTypes, AutoID, AutoID_AddParentID, AutoID_SeparatorOfParent, AutoID_Length, ApplyColorToInstance, AutoInheritASIL, AutoID_InheritFromRoot, RequirementGroupTypes, AutoID_SeparatorOfMe, g_myAttributesList, DataVersion)
    End Function

    ''' <summary>
    ''' The type lists come from user settings, so a project without its own row uses the user's
    ''' type definitions.
    ''' </summary>
    Private Sub ResetProjectOptions()
        IDPrefix = ""
        UseInstance = True
        ApplyColorToInstance = False
        RequirementTypes = New RequirementTypes(My.Settings.SRTypes)
        RequirementGroupTypes = New RequirementGroupTypes(My.Settings.GroupTypes)

        AutoID = False
        AutoID_AddParentID = False
        AutoID_InheritFromRoot = False
        AutoID_Length = 0
        AutoID_SeparatorOfParent = "-"
        AutoID_SeparatorOfMe = "-"

        AutoInheritASIL = False

        DataVersion = My.Resources.DATA_VERSION
        g_myAttributesList = New AttributesList("")
    End Sub
End Class
End Namespace
