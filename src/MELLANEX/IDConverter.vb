Namespace MELLANEX
''' <summary>
''' Convertisseur d'ID d'un projet à l'autre
''' </summary>
Friend Class IDConverter

#Region "Propriétés privées"
    ''' <summary>
    ''' Dictionnaire d'ID
    ''' </summary>
    Private ReadOnly _dic As Dictionary(Of Integer, Integer)
#End Region


#Region "Constructeur"
    ''' <summary>
    ''' Constructeur
    ''' </summary>
    Public Sub New()
        _dic = New Dictionary(Of Integer, Integer)
    End Sub
#End Region


#Region "Indexeur"
    ''' <summary>
    ''' Valeur associé à une clef
    ''' </summary>
    ''' <param name="key">Clef associée</param>
    ''' <value>Valeur à associer à la clef</value>
    ''' <returns>Retourne la valeur associé si elle existe, sinon la clef</returns>
    Default Public Property value(key As Integer) As Integer
        Get
            ' Unknown keys map to themselves: with {5→12}, value(5) is 12 and value(7) is 7.
            If Not ContainsKey(key) Then
                'Clef inexistante
                Return key
            End If
            Return _dic(key)
        End Get
        Set(ByVal value As Integer)
            'Ajoute la nouvelle entrée
            Add(key, value)
        End Set
    End Property
#End Region


#Region "Méthodes"
    ''' <summary>
    ''' Liste des clefs
    ''' </summary>
    Public ReadOnly Property Keys As Dictionary(Of Integer, Integer).KeyCollection
        Get
            ' Returns the dictionary's live key view, which reflects later additions.
            Return _dic.Keys
        End Get
    End Property

    ''' <summary>
    ''' Ajoute une entrée de conversion
    ''' </summary>
    ''' <param name="key">ID d'origine</param>
    ''' <param name="value">ID de destination</param>
    Public Sub Add(key As Integer, value As Integer)
        ' The first mapping for a key wins; later Add calls or indexer sets for it are silently
        ' ignored, so a mapping can never be overwritten.
        If _dic.ContainsKey(key) Then
            'Entrée déjà présente dans le dictionnaire
            Exit Sub
        End If

        _dic.Add(key, value)
    End Sub

    ''' <summary>
    ''' Clef existante
    ''' </summary>
    Public Function ContainsKey(key As Integer) As Boolean
        Return _dic.ContainsKey(key)
    End Function
#End Region

End Class
End Namespace
