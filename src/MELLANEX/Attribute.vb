Imports System.Text.RegularExpressions


Namespace MELLANEX
''' <summary>
''' Représente un attribut qui peut-être attaché à un élément ou un connecteur
''' </summary>
Friend Class Attribute

#Region "Propriétés privées"
    Private _name As String
    Private _defaultValue As String
    Private _options As String
#End Region


#Region "Propriétés publiques"
    ''' <summary>
    ''' Détermine la cible de l'attribut : Element, Connecteur
    ''' </summary>
    Public Property AttributeTarget As String

    ''' <summary>
    ''' Nom de l'attribut
    ''' </summary>
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            If value.Trim.Length = 0 Then
                Throw New Exception(My.Resources.ERROR_EMPTY_NAME)
            End If
            ' ":" and "#" are the field and record separators of ToString, so they must not appear
            ' in a value; ";" is rejected as well.
            If Regex.IsMatch(value, "[:;#]") Then
                Throw New Exception(My.Resources.ERROR_INVALID_CHAR_NAME)
            End If
            _name = value
        End Set
    End Property

    ''' <summary>
    ''' Valeur par défaut de l'attribut
    ''' </summary>
    Public Property DefaultValue() As String
        Get
            Return _defaultValue
        End Get
        Set(ByVal value As String)
            If Regex.IsMatch(value, "[:;#]") Then
                Throw New Exception(My.Resources.ERROR_INVALID_CHAR_DEFAULT)
            End If
            _defaultValue = value
        End Set
    End Property

    ''' <summary>
    ''' Options de l'attribut
    ''' </summary>
    Public Property Options() As String
        Get
            Return _options
        End Get
        Set(ByVal value As String)
            If Regex.IsMatch(value, "[:;#]") Then
                Throw New Exception(My.Resources.ERROR_INVALID_CHAR_OPTIONS)
            End If
            _options = value
        End Set
    End Property
#End Region


#Region "Constructeurs"
    ''' <summary>
    ''' Constructeur à partir de chaines de caractères
    ''' </summary>
    ''' <param name="infos">Informations sur l'attribut sous le type : Nom:Cible:Défaut:Options#...#</param>
    Public Sub New(ByVal infos As String)
        'Boucle de validation
        If infos.Length = 0 Then Exit Sub
        ' A bare name leaves target, default and options as Nothing; ToString then writes
        ' "Name:::#".
        If Not infos.Contains(":") Then
            'Attributs sans infos, juste avec le nom
            Name = infos
            Exit Sub
        End If
        Dim myInfos = infos.Split(CChar(":"))
        'Attribut de 4 valeurs inclue le nom
        If myInfos.Length <> 4 Then Exit Sub
        ' An empty name stops here, but a name of only spaces reaches the Name setter and throws.
        If myInfos(0).Length = 0 Then Exit Sub
        'Enregistre les informations
        Name = myInfos(0)
        ' The target is the only field that is not checked for separator characters.
        AttributeTarget = myInfos(1)
        DefaultValue = myInfos(2)
        Options = myInfos(3)
    End Sub
#End Region


#Region "Méthodes"
    ''' <summary>
    ''' Converti l'attribut en chaine de caractères
    ''' </summary>
    ''' <returns>Cahine avec infos</returns>
    ''' <remarks>format : Nom:Cible:ValeurParDéfaut:Options#</remarks>
    Public Overrides Function ToString() As String
        ' Same layout the constructor parses, so an attribute read from text is written back
        ' unchanged.
        Return String.Format("{0}:{1}:{2}:{3}#", Name, AttributeTarget, DefaultValue, Options)
    End Function

#End Region

End Class
End Namespace
