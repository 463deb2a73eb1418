' Holds the add-in options in memory and moves them between two stores: per-user values in
' My.Settings and project values packed into one t_xref row. Initialize reads the user settings
' first. LoadSetting then resets every project field to its default and overlays whatever the row
' holds. EnsureConfigured prompts only when the row is absent and then creates it, and
' PersistSettings writes both stores back.
Namespace DiagramTools
''' <summary>
''' Options are split between user settings (My.Settings) and one model row in t_xref named
''' 'MELLANEX_Options', whose Description holds the remaining fields as a semicolon-separated string.
''' </summary>
Class MellanexOptions
	Public Property IdPrefix As String

	Public Property AutoNumber As Boolean

	Public Property UseParentIds As Boolean

	Public Property KeepAllParents As Boolean

	Public Property PrefixSeparator As String

	Public Property ParentSeparator As String

	Public Property NumberDigits As Integer

	Public Property IsInstanceModel As Boolean

	Public Property ColorizeInstances As Boolean

	Public Property CalculateAsil As Boolean

	Public Property CheckRule As Boolean

	Public Property ShowDisplayName As Boolean

	Public Property DividedPointType As String

	Public Property InheritAsil As Boolean

	Public Property ShowReviewView As Boolean

	Public Property LayoutByType As Boolean

	Public Property ShowOutputWindow As Boolean

	Public Property SrTypes As ColorScheme

	Public Property SrTypesInProject As String

	Public Property GroupTypes As TagRegistry

	Public Property GroupTypesInProject As String

	Public Property DataVersion As String

	Public Property ShowReqId As Boolean

	Public Property ShowReqType As Boolean

	Public Property ShowReqDescription As Boolean

	''' <summary>
	''' Records whether the t_xref row was found, and decides whether SaveXref issues an UPDATE or
	''' an INSERT.
	''' </summary>
	Private _XrefExist As Boolean

	Public Sub Initialize()
		_XrefExist = False
		ReadUserSettings()
		LoadSetting()
	End Sub

	Public Function EnsureConfigured() As Boolean
		LoadSetting()
		If _XrefExist Then
			Return True
		End If

		'追加した場合で、まだ設定に手を加えていない場合に実行する
		Using modeDialog As New ModeSpeficyDialog()

			' Any result other than OK leaves the row absent and returns False, so the dialog is
			' shown again on the next call.
			If modeDialog.ShowDialog(New ProcessWindow()) <> DialogResult.OK Then
				Return False
			End If
		End Using

		' The new row is built from the defaults that LoadSetting has just set.
		SaveXref()
		Return True
	End Function

	Private Sub ReadUserSettings()
		'ユーザー設定の読み込み
		With My.Settings
			' Values saved under a previous application version are brought over once, before
			' they are read.
			.UpgradeOnce()

			CalculateAsil = .CalcurateASIL
			CheckRule = .CheckRule
			ShowDisplayName = .ShowDisplayName
			DividedPointType = .DividedPointType
			ShowReviewView = .ShowReviewView
			LayoutByType = .LayoutByType
			ShowReqId = .ShowReqID
			ShowReqType = .ShowReqType
			ShowReqDescription = .ShowReqDescription
			ShowOutputWindow = .ShowOutputWindow
		End With
	End Sub

	Private Sub LoadSetting()
		' Defaults are set first, so any field that the row lacks or fails to parse keeps its
		' default.
		ClearSetting()

		'EA管理情報から読み込む
		Dim xref As New QueryResult("SELECT Description FROM t_xref WHERE Name = 'MELLANEX_Options'")
		If xref.IsEmpty Then
			_XrefExist = False
		Else
			_XrefExist = True
			' - EAのバージョンによっては動かないことも多い
			On Error GoTo done
			' Fields follow the order in BuildSettingString. Indexes 3 and 13 are never read back,
			' and indexes 2 and 11 go to the InProject strings rather than SrTypes and GroupTypes.
			' A short row stops at the first missing index; for example, 8 fields set indexes 0 to
			' 7 and leave ColorizeInstances False.
			Dim Settings() As String = Split(xref.ToString(), ";")
			IdPrefix = Settings(0)
			IsInstanceModel = CBool(Settings(1))
			SrTypesInProject = Settings(2)
			AutoNumber = CBool(Settings(4))
			UseParentIds = CBool(Settings(5))
			ParentSeparator = Settings(6)
			NumberDigits = CInt(Settings(7))
			ColorizeInstances = CBool(Settings(8))
			InheritAsil = CBool(Settings(9))
			KeepAllParents = CBool(Settings(10))
			GroupTypesInProject = Settings(11)
			PrefixSeparator = Settings(12)
			AppState.Attributes = New KeyedEntryList(Settings(14))
			DataVersion = Settings(15)
done:
		End If
	End Sub

	Public Sub PersistSettings()
		'ユーザー設定の保存
		With My.Settings
			.CalcurateASIL = CalculateAsil
			.CheckRule = CheckRule
			.ShowDisplayName = ShowDisplayName
			' These strings are what ClearSetting later reads back when it rebuilds the color
			' scheme and the group types.
			.SRTypes = SrTypes.ToString()
			.GroupTypes = GroupTypes.ToString()
			.DividedPointType = DividedPointType
			.ShowReviewView = ShowReviewView
			.LayoutByType = LayoutByType
			.ShowReqID = ShowReqId
			.ShowReqType = ShowReqType
			.ShowReqDescription = ShowReqDescription
			.ShowOutputWindow = ShowOutputWindow
			.Save()

		End With
		' The project row is written after the user settings and carries the same SrTypes and
		' GroupTypes text at indexes 2 and 11.
		SaveXref()
	End Sub

	Private Sub SaveXref()
		' Quotes are doubled so that the whole setting string fits inside one SQL literal.
		Dim description As String = Replace(BuildSettingString(), "'", "''")
		If _XrefExist Then
			Database.ExecuteSql($"UPDATE t_xref SET Description = '{description}' WHERE Name = 'MELLANEX_Options'")
		Else
			Database.ExecuteSql($"INSERT INTO t_xref (Name, Description, Type, XrefID, Client, Supplier) " _
			& $"Values ('MELLANEX_Options', '{description}', 'Settings', '{ "{" & Guid.NewGuid.ToString + "}"}', '<none>', '<none>')")
		End If
		' Later saves in the same session then update the row instead of inserting a second one.
		_XrefExist = True
	End Sub

	Private Function BuildSettingString() As String
		' Sixteen fields are followed by ";;", so Split on load yields 18 items, with indexes 16
		' and 17 empty.
		Return $"{IdPrefix};{IsInstanceModel};{SrTypes};FALSE;{AutoNumber};{UseParentIds};{ParentSeparator};{NumberDigits};{ColorizeInstances};{InheritAsil};{KeepAllParents};{GroupTypes};{PrefixSeparator};False;{AppState.Attributes};{DataVersion};;"
	End Function

	Private Sub ClearSetting()
		'ユーザー設定を初期値に
		IdPrefix = ""
		IsInstanceModel = True
		ColorizeInstances = False
		' Both are rebuilt from the user-setting strings, not from the t_xref row.
		SrTypes = New ColorScheme(My.Settings.SRTypes)
		GroupTypes = New TagRegistry(My.Settings.GroupTypes)
		AutoNumber = False
		UseParentIds = False
		KeepAllParents = False
		NumberDigits = 0
		ParentSeparator = "-"
		PrefixSeparator = "-"
		InheritAsil = False
		' A row that has no index 15 leaves DataVersion at the resource value.
		DataVersion = My.Resources.DataVersion
		AppState.Attributes = New KeyedEntryList("")
	End Sub
End Class
End Namespace
