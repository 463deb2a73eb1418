Namespace MELLANEX
''' <summary>
''' Liste de correspondance entre les ID et GUID des éléments et connecteurs
''' </summary>
Friend Class ElementIDAndGuidPair

#Region "Objets privés"
    ''' <summary>
    ''' Liste des correspondances
    ''' </summary>
    Private ReadOnly _idList As Dictionary(Of String, String)
#End Region


#Region "Constructeur"
    ''' <summary>
    ''' Constructeur par défaut
    ''' </summary>
    Public Sub New()
        'Initialise l'objet
        _idList = New Dictionary(Of String, String)

        'Récupère la liste des éléments
        Dim myRequest As New SQLQuery("SELECT DISTINCT t_object.ea_guid, t_objectproperties.Value AS ID " &
                                      "FROM t_object, t_objectproperties " &
                                      "WHERE t_objectproperties.Property = 'ID' " &
                                      "AND t_objectproperties.Object_ID = t_object.Object_ID")
        ' Elements are loaded before connectors and Add keeps the first value per GUID; if an
        ' object has several distinct ID tag values, whichever row comes first is kept. With no
        ' element row, the connectors are still loaded.
        If Not myRequest.IsEmpty Then
            'Liste n'est pas vide
            For Each myNode As Xml.XmlNode In myRequest
                'Récupère les infos de l'élément
                Dim myGUID As String = myNode.Item("ea_guid").InnerText
                'Ajoute l'entrée dans le dictionaire
                Add(myGUID, myNode.Item("ID").InnerText)
            Next
        End If

        'Récupère la liste des connecteurs
        myRequest = New SQLQuery("SELECT DISTINCT t_connector.ea_guid, t_connectortag.Value AS ID " &
                                 "FROM t_connector, t_connectortag " &
                                 "WHERE t_connectortag.Property = 'ID' " &
                                 "AND t_connectortag.ElementID = t_connector.Connector_ID")
        If myRequest.IsEmpty Then
            'Requête vide
            Exit Sub
        End If
        'Liste n'est pas vide
        For Each myNode As Xml.XmlNode In myRequest
            'Récupère les infos de l'élément
            Dim myGUID As String = myNode.Item("ea_guid").InnerText
            'Ajoute l'entrée dans le dictionaire
            Add(myGUID, myNode.Item("ID").InnerText)
        Next
    End Sub
#End Region


#Region "Indexeurs"
    ''' <summary>
    ''' ID
    ''' </summary>
    ''' <param name="uuid">GUID associé</param>
    ''' <returns>ID lié à l'objet ou chaine vide</returns>
    Default Public ReadOnly Property ID(uuid As String) As String
        Get
            'Ignore les chaines vides ou inexistantes
            If uuid = "" Then Return ""
            ' An unknown or empty GUID gives "" rather than an error, and a stored empty tag value
            ' also gives "", so callers cannot tell these cases apart.
            If _idList.ContainsKey(uuid) Then Return _idList(uuid)
            Return ""
        End Get
    End Property
#End Region


#Region "Méthodes"
    ''' <summary>
    ''' Ajoute un couple
    ''' </summary>
    ''' <param name="uuid">GUID d'un objet</param>
    ''' <param name="id">ID associé dans la même BdD</param>
    Public Sub Add(uuid As String, id As String)
        'Vérifie l'existence de la clef
        If _idList.ContainsKey(uuid) Then
            'Entrée déjà présente dans le dictionnaire
            Exit Sub
        End If

        'Enregistre l'entrée
        _idList.Add(uuid, id)
    End Sub
#End Region

End Class
End Namespace
