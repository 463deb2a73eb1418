Namespace MELLANEX
''' <summary>
''' Liste d'attributs
''' </summary>
Friend Class AttributesList
    Implements IEnumerable


#Region "Objets privés"
    ''' <summary>
    ''' Liste des attributs
    ''' </summary>
    Private ReadOnly _list As List(Of Attribute)
#End Region


#Region "Constructeurs"
    ''' <summary>
    ''' Constructeur spécifique
    ''' </summary>
    ''' <param name="data">Infos sous forme : Nom:Cible:Défaut:Options#...#</param>
    Public Sub New(data As String)
        'Initialise l'objet
        _list = New List(Of Attribute)
        ' Text without any "#" gives an empty list, even a single well-formed
        ' "Name:Target:Default:Options" with no terminator.
        If data.Length = 0 OrElse Not data.Contains("#") Then Exit Sub
        'Parse les attributs
        Dim allAttributes() As String = data.Split("#"c)
        ' The trailing "#" leaves a last empty piece, so "A:E:1:x#" yields two entries, the second
        ' with no name.
        For Each infos As String In allAttributes
            'Ajoute l'attribut
            _list.Add(New Attribute(infos))
        Next
    End Sub
#End Region


#Region "Méthodes"
    ''' <summary>
    ''' Converti l'objet en une chaine de caractères
    ''' </summary>
    ''' <returns>Chaine représentant l'objet</returns>
    Public Overrides Function ToString() As String
        Dim writeString = ""
        For Each myAttribute In _list
            ' Nameless entries stay in the list but are never written back; in Visual Basic a
            ' Nothing string equals "".
            If myAttribute.Name = "" Then Continue For
            'Ajoute l'attribut à la chaine
            writeString += myAttribute.ToString
        Next
        Return writeString
    End Function

    ''' <summary>
    ''' Retourne un attribut à partir de son nom
    ''' </summary>
    ''' <param name="name">Nom de l'attribut à trouver</param>
    ''' <returns>Attribut correspondant au nom, sinon nothing</returns>
    Public Function GetByName(name As String) As Attribute
        For Each myAttribute In _list
            ' Only the first attribute with this name is returned; Add does not stop duplicate
            ' names.
            If myAttribute.Name = name Then
                'RETOUR : Attribut trouvé
                Return myAttribute
            End If
        Next
        'RETOUR : Aucun attribut trouvé
        Return Nothing
    End Function

    ''' <summary>
    ''' Supprime un attribut selon son nom
    ''' </summary>
    ''' <param name="name">Nom de l'attribut</param>
    Public Sub DeleteByName(name As String)
        Dim fin As Integer = _list.Count - 1
        For i = 0 To fin
            Dim myAttribute = _list(i)
            If myAttribute.Name <> name Then
                'Mauvais attribut : Continue
                Continue For
            End If
            'Supprime l'attribut
            _list.RemoveAt(i)
            ' Only the first match is removed; leaving the loop also avoids indexing past the
            ' shortened list, since fin is not updated.
            Exit For
        Next
    End Sub

    ''' <summary>
    ''' Compte le nombre d'attributs présents selon la cible
    ''' </summary>
    ''' <param name="target">Cible des attributs à compter</param>
    ''' <returns>Nombre d'attributs</returns>
    Public Function Count(Optional target As String = "") As Integer
        'Retour rapide si pas de nom spécifié
        If target = "" Then
            'RETOUR : Toutes les cibles
            Return _list.Count
        End If
        ' Nameless entries have no target, so they count only when no target is given.
        Dim number As Integer = 0
        For Each myAttribute In _list
            If myAttribute.AttributeTarget = target Then
                'Cible trouvée
                number += 1
            End If
        Next
        'RETOUR : Compte des attributs portants la cible spécifiée
        Return number
    End Function

    ''' <summary>
    ''' Retourne un énumérable permettant de parcourir la liste
    ''' </summary>
    ''' <returns>IEnumerable</returns>
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _list.GetEnumerator
    End Function
#End Region

End Class
End Namespace
