Imports System.Xml
Namespace DiagramTools
''' <summary>
''' Memorize Id of elements for optimize research
''' </summary>
Class ElementGuidMap

#Region "Variables"

    Private ReadOnly _ids As Dictionary(Of String, String)

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Initialize the data with blocks and links of diagrams
    ''' </summary>

    Public Sub New()
        _ids = New Dictionary(Of String, String)

        'read the blocks
        Dim docX As New QueryResult("SELECT DISTINCT t_object.ea_guid, t_objectproperties.Value AS ID FROM t_object, t_objectproperties WHERE t_objectproperties.Property = 'ID' AND t_objectproperties.Object_ID = t_object.Object_ID")

        ' Key is the element GUID and value is the text of its 'ID' property. Since AddMapping
        ' keeps the first value, a GUID with several 'ID' rows keeps the first row returned. With
        ' no block carrying an ID property, the connectors are still read.
        If Not docX.IsEmpty() Then
            For Each XMLelem As XmlNode In docX
                Dim guid As String = XMLelem("ea_guid").InnerText
                AddMapping(guid, XMLelem("ID").InnerText)
            Next
        End If

        'read the connectors
        docX = New QueryResult("SELECT DISTINCT t_connector.ea_guid, t_connectortag.Value AS ID FROM t_connector, t_connectortag WHERE t_connectortag.Property = 'ID' AND t_connectortag.ElementID = t_connector.Connector_ID")

        ' Block mappings are already loaded here, so an empty connector result only skips the
        ' connectors.
        If docX.IsEmpty() Then
            Return
        End If

        For Each XMLelem As XmlNode In docX
            Dim guid As String = XMLelem("ea_guid").InnerText
            AddMapping(guid, XMLelem("ID").InnerText)

        Next

    End Sub

#End Region

#Region "Function"

#Region "1) Public Functions"

    ''' <summary>
    ''' Add a connection between guid and id in dictionary
    ''' </summary>
    ''' <param name="as_this">GUID of element in EA</param>
    ''' <param name="as_value">ID of element in EA</param>

    Public Sub AddMapping(ByVal as_this As String, ByVal as_value As String)
        ' The first ID stored for a GUID wins, and later calls are ignored.
        If _ids.ContainsKey(as_this) Then  ' The value already exist
            Return
        End If

        _ids.Add(as_this, as_value)

    End Sub

    ''' <summary>
    ''' return the ID of element from its guid
    ''' </summary>
    ''' <param name="as_this">GUID of element in EA</param>

    Default Public ReadOnly Property Item(ByVal as_this As String) As String
        Get
            ' Empty or unknown GUIDs give "" instead of throwing.
            If as_this = "" Then  'no element
                Return ""
            End If

            If _ids.ContainsKey(as_this) Then
                Return _ids(as_this)
            Else
                Return ""
            End If
        End Get
    End Property

#End Region

#End Region

End Class
End Namespace
