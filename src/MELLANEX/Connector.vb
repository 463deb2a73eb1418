' Wraps one EA connector and forwards its properties to the object held in _eaConnector.
' Constructors either look the connector up through g_repository or create a new one on an
' element, and IsValid reports whether a connector is held. Setters change only the wrapped object
' until Update is called, while tagged values are saved per tag. SetLeadingLineInfo skips the
' object model and writes to the database with SQL.
Namespace MELLANEX
Class Connector
    Private ReadOnly _eaConnector As EA.Connector

    Sub New(conn As EA.Connector)
        _eaConnector = conn
    End Sub

    Sub New(id As Integer)
        _eaConnector = g_repository.GetConnectorByID(id)
    End Sub

    ''' <summary>
    ''' A string that parses as an integer is taken as a connector ID, anything else as a GUID: "42"
    ''' calls GetConnectorByID(42), a GUID string calls GetConnectorByGuid.
    ''' </summary>
    Sub New(guid As String)
        Dim connectorID As Integer
        If Integer.TryParse(guid, connectorID) Then
            _eaConnector = g_repository.GetConnectorByID(connectorID)
        Else
            _eaConnector = g_repository.GetConnectorByGuid(guid)
        End If
    End Sub

    Sub New(eaElement As EA.Element, type As String)
        ' A missing element falls back to the first element the cache enumerates; with an empty
        ' cache First throws.
        If (eaElement Is Nothing) Then
            ' set to first element in model.
            eaElement = g_elementCache.Values.First()
        End If
        _eaConnector = eaElement.Connectors.AddNew("", type)
    End Sub

    ReadOnly Property Type As String
        Get
            Return _eaConnector.Type
        End Get
    End Property

    ReadOnly Property MetaType As String
        Get
            Return _eaConnector.MetaType
        End Get
    End Property

    ReadOnly Property ID As Integer
        Get
            Return _eaConnector.ConnectorID
        End Get
    End Property

    ReadOnly Property GUID As String
        Get
            Return _eaConnector.ConnectorGUID
        End Get
    End Property

    Property Stereotype As String
        Get
            Return _eaConnector.Stereotype
        End Get
        Set(value As String)
            _eaConnector.Stereotype = value
        End Set
    End Property

    Property Name As String
        Get
            Return _eaConnector.Name
        End Get
        Set(value As String)
            _eaConnector.Name = value
        End Set
    End Property

    Property [Alias] As String
        Get
            Return _eaConnector.Alias
        End Get
        Set(value As String)
            _eaConnector.Alias = value
        End Set
    End Property

    Property Notes As String
        Get
            Return _eaConnector.Notes
        End Get
        Set(value As String)
            _eaConnector.Notes = value
        End Set
    End Property

    Property ClientID As Integer
        Get
            Return _eaConnector.ClientID
        End Get
        Set(v As Integer)
            _eaConnector.ClientID = v
        End Set
    End Property

    Property SupplierID As Integer
        Get
            Return _eaConnector.SupplierID
        End Get
        Set(v As Integer)
            _eaConnector.SupplierID = v
        End Set
    End Property

    Property Direction As String
        Get
            Return _eaConnector.Direction
        End Get
        Set(value As String)
            _eaConnector.Direction = value
        End Set
    End Property

    Function IsValid() As Boolean
        Return _eaConnector IsNot Nothing
    End Function

    Sub Reload()
        ' Only signals the repository that this connector ID changed; the wrapped object is not
        ' re-fetched.
        g_repository.AdviseConnectorChange(_eaConnector.ConnectorID)
    End Sub

    Sub Update()
        _eaConnector.Update()
    End Sub

    Public Function CanHaveDividedPoint() As Boolean
        ' True only for the exact stereotype Interaction with differing ends, so a self-loop with
        ' ClientID 5 and SupplierID 5 gives False; And evaluates both sides.
        Return Stereotype = "Interaction" And Not ClientID = SupplierID
    End Function

    Public Function IsLineToFFI() As Boolean
        Return Not Stereotype.Contains("GroupPair") AndAlso Not Stereotype.Contains("RequirementPair")
    End Function

    ''' <summary>
    ''' Returns an empty string both for a missing tag and for any error; a Value of &lt;memo&gt;
    ''' means the text is kept in Notes.
    ''' </summary>
    Function GetTaggedValue(name As String) As String
        On Error GoTo Error_Handler
        Dim tag As EA.ConnectorTag = _eaConnector.TaggedValues.GetByName(name)
        If tag Is Nothing Then Return ""
        If tag.Value = "<memo>" Then Return tag.Notes
        Return tag.Value
Error_Handler:
        Return ""
    End Function

    ''' <summary>
    ''' Returns True only when something was written; Exit Function leaves the default False for a
    ''' missing tag without forceUpdate and for an unchanged value, and errors also give False.
    ''' Example: a tag holding a, set to a, returns False without saving; set to b, it saves and
    ''' returns True.
    ''' </summary>
    Function SetTaggedValue(name As String, value As String, Optional forceUpdate As Boolean = False) As Boolean
        On Error GoTo Error_Handler
        Dim tag As EA.ConnectorTag = _eaConnector.TaggedValues.GetByName(name)
        If tag Is Nothing Then
            ' This tagged value does not exist, exit if we shouldn't create it
            If Not forceUpdate Then Exit Function
            ' Create the tag
            tag = _eaConnector.TaggedValues.AddNew(name, "")
        End If
        If tag.Value = "<memo>" Then
            If tag.Notes = value Then Exit Function
            tag.Notes = value
            tag.Update()
        Else
            If tag.Value = value Then Exit Function
            tag.Value = value
            tag.Update()
        End If
        Return True
Error_Handler:
        Return False
    End Function

    ''' <summary>
    ''' Stores the pairing connector's GUID in the proxy element's Classifier_guid by direct SQL,
    ''' looking the GUID up from groupPairingID when none is passed; single quotes are doubled to
    ''' keep the literal intact.
    ''' </summary>
    Shared Sub SetLeadingLineInfo(proxyElemID As Integer, groupPairingID As Integer, Optional groupPairingGUID As String = "")
        If groupPairingGUID = "" Then
            Dim line As New Connector(groupPairingID)
            groupPairingGUID = line.GUID
        End If
        Dim sql As String = String.Format("UPDATE t_object SET Classifier_guid = '{0}' WHERE t_object.Object_ID = {1}", Replace(groupPairingGUID, "'", "''"), proxyElemID)
        SQLExecute.Run(sql)
    End Sub

    ''' <summary>
    ''' Yields tags lazily from the connector's collection as the caller enumerates.
    ''' </summary>
    Iterator Function TaggedValues() As IEnumerable(Of EA.ConnectorTag)
        For Each tag As EA.ConnectorTag In _eaConnector.TaggedValues
            Yield tag
        Next
    End Function

End Class
End Namespace
