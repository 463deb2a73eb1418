' Wraps one EA connector so the rest of the program reads and edits it through properties and
' helpers that forward to the repository object. Each constructor either looks up an existing
' connector or adds a new one to an element. Edits are written by CommitChanges, while
' NotifyChange separately tells the repository that the connector changed. The tagged-value
' helpers hide the memo convention, and SetClassifier writes a connector GUID into an object row
' through SQL.
Namespace DiagramTools
Friend Class ConnectorWrapper

	Private ReadOnly eaConnector As EA.Connector

	Public Sub New(connector As EA.Connector)
		eaConnector = connector
	End Sub

	Public Sub New(id As Integer)
		eaConnector = AppState.Repository.GetConnectorByID(id)
	End Sub

	''' <summary>
	''' A string that parses as an integer, such as "42", is looked up as a connector ID; any other
	''' text, such as a braced GUID, goes to the GUID lookup.
	''' </summary>
	Public Sub New(id As String)
		Dim idval As Integer
		If Integer.TryParse(id, idval) Then
			eaConnector = AppState.Repository.GetConnectorByID(idval)
		Else
			eaConnector = AppState.Repository.GetConnectorByGuid(id)
		End If
	End Sub

	Public Sub New(element As EA.Element, connectorType As String)
		' With no element given, the first value of AppState.ElementsById becomes the owner, and
		' First throws if that collection is empty.
		If element Is Nothing Then element = AppState.ElementsById.Values.First()
		' The connector is added with an empty name and is written to the repository when
		' CommitChanges calls Update.
		eaConnector = element.Connectors.AddNew("", connectorType)
	End Sub

	Public ReadOnly Property ConnectorType As String
		Get
			Return eaConnector.Type
		End Get
	End Property

	Public ReadOnly Property MetaType As String
		Get
			Return eaConnector.MetaType
		End Get
	End Property

	Public ReadOnly Property ConnectorId As Integer
		Get
			Return eaConnector.ConnectorID
		End Get
	End Property

	Public ReadOnly Property ConnectorGuid As String
		Get
			Return eaConnector.ConnectorGUID
		End Get
	End Property

	Public Property Stereotype As String
		Get
			Return eaConnector.Stereotype
		End Get
		Set(value As String)
			eaConnector.Stereotype = value
		End Set
	End Property

	Public Property Name As String
		Get
			Return eaConnector.Name
		End Get
		Set(value As String)
			eaConnector.Name = value
		End Set
	End Property

	Public Property [Alias] As String
		Get
			Return eaConnector.Alias
		End Get
		Set(value As String)
			eaConnector.Alias = value
		End Set
	End Property

	Public Property Notes As String
		Get
			Return eaConnector.Notes
		End Get
		Set(value As String)
			eaConnector.Notes = value
		End Set
	End Property

	Public Property ClientId As Integer
		Get
			Return eaConnector.ClientID
		End Get
		Set(value As Integer)
			eaConnector.ClientID = value
		End Set
	End Property

	Public Property SupplierId As Integer
		Get
			Return eaConnector.SupplierID
		End Get
		Set(value As Integer)
			eaConnector.SupplierID = value
		End Set
	End Property

	Public Property Direction As String
		Get
			Return eaConnector.Direction
		End Get
		Set(value As String)
			eaConnector.Direction = value
		End Set
	End Property

	''' <summary>
	''' Every other member dereferences the field directly, so this is the only check for a field
	''' left as Nothing.
	''' </summary>
	Public Function HasConnector() As Boolean
		Return eaConnector IsNot Nothing
	End Function

	Public Sub NotifyChange()
		AppState.Repository.AdviseConnectorChange(eaConnector.ConnectorID)
	End Sub

	Public Sub CommitChanges()
		eaConnector.Update()
	End Sub

	Public Function IsInteraction() As Boolean
		' A connector whose client and supplier are the same element returns False even with the
		' "Interaction" stereotype.
		Return Stereotype = "Interaction" And ClientId <> SupplierId
	End Function

	Public Function IsPlainLink() As Boolean
		' This is a substring test, so any stereotype containing either text, such as
		' "XGroupPair", is not a plain link.
		Return Not (Stereotype.Contains("GroupPair") OrElse Stereotype.Contains("RequirementPair"))
	End Function

	Public Function GetTaggedValue(tagName As String) As String
		' A missing tag or any error during the lookup returns an empty string.
		On Error GoTo exi
		Dim tagbuff As EA.ConnectorTag = eaConnector.TaggedValues.GetByName(tagName)
		If tagbuff Is Nothing Then Return ""
		' A value of "<memo>" marks a tag whose real text is kept in Notes.
		If tagbuff.Value = "<memo>" Then
			Return tagbuff.Notes
		End If
		Return tagbuff.Value

exi:
		Return ""
	End Function

	''' <summary>
	''' Returns True only when something was written. It returns False when the value is unchanged,
	''' when the tag is missing and create is off, or when any error occurs.
	''' </summary>
	Public Function SetTaggedValue(tagName As String, value As String, Optional create As Boolean = False) As Boolean
		On Error GoTo exi
		Dim tagbuff As EA.ConnectorTag = eaConnector.TaggedValues.GetByName(tagName)
		If tagbuff Is Nothing Then
			If Not create Then Return False
			' Written at once, so that a new tag with an empty value is kept too.
			tagbuff = eaConnector.TaggedValues.AddNew(tagName, "")
			tagbuff.Update()
		End If
		' For a memo tag, the comparison and the write use Notes, and the "<memo>" marker stays in
		' Value.
		If tagbuff.Value = "<memo>" Then
			If tagbuff.Notes = value Then
				Return False
			End If
			tagbuff.Notes = value
			tagbuff.Update()
			Return True
		End If

		' For example, if the tag holds "A" and value is "A", the method returns False without
		' calling Update.
		If tagbuff.Value = value Then Return False
		tagbuff.Value = value
		tagbuff.Update()
		Return True

exi:
		Return False
	End Function

	''' <summary>
	''' The iterator is lazy, so the collection is walked only while the caller enumerates it.
	''' </summary>
	Public Iterator Function GetTaggedValues() As IEnumerable(Of EA.ConnectorTag)
		For Each buff As EA.ConnectorTag In eaConnector.TaggedValues
			Yield buff
		Next
	End Function

	Public Shared Sub SetClassifier(objectId As Integer, connectorId As Integer, Optional classifierGuid As String = "")
		' With no GUID given, the connector's own GUID is fetched by its ID and stored as the
		' object's classifier.
		If classifierGuid = "" Then
			Dim connector As New ConnectorWrapper(connectorId)
			classifierGuid = connector.ConnectorGuid
		End If
		' Single quotes are doubled so that the GUID fits inside the SQL string literal.
		Database.ExecuteSql($"UPDATE t_object SET Classifier_guid = '{Replace(classifierGuid, "'", "''")}' WHERE t_object.Object_ID = {objectId}")
	End Sub

End Class
End Namespace
