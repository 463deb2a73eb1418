Namespace MELLANEX
''' <summary>
''' Liste d'ID
''' </summary>
Friend Class IDList
    Implements IEnumerable

#Region "Propriétés privées"
    ''' <summary>
    ''' Liste d'IDs
    ''' </summary>
    Private ReadOnly _list As List(Of Integer)
#End Region


#Region "Constructeur"
    ''' <summary>
    ''' Constructeur de base
    ''' </summary>
    Public Sub New()
        ' Starts empty; IDs only enter through Add, so zero and duplicates are always filtered.
        _list = New List(Of Integer)
    End Sub

    ''' <summary>
    ''' Constructeur selon une liste de chaînes de caractères
    ''' </summary>
    ''' <param name="list">Liste source</param>
    Public Sub New(list As StringList)
        _list = New List(Of Integer)
        For Each idString As String In list
            Dim id As Integer
            ' Entries that are not whole integers, such as blank or comma-separated ones, are
            ' skipped, and a parsed zero is then dropped by Add.
            If Not Integer.TryParse(idString, id) Then
                'ID non valide : la chaîne ne représente pas un nombre
                Continue For
            End If
            Add(id)
        Next
    End Sub
#End Region


#Region "Méthodes"
    ''' <summary>
    ''' Ajoute un ID à la liste
    ''' </summary>
    ''' <param name="id">Identifiant à ajouter</param>
    Public Sub Add(id As Integer)
        ' Zero means "no ID" and is never stored.
        If id = 0 Then
            'ID invalide
            Exit Sub
        End If
        ' Each ID is kept once, in first-insertion order; Contains scans the list, so adding n IDs
        ' costs about n² comparisons.
        If Contains(id) Then
            'ID existant => Ignorer
            Exit Sub
        End If
        'Enregistre l'ID
        _list.Add(id)
    End Sub

    ''' <summary>
    ''' Ajoute un ID à la liste
    ''' </summary>
    ''' <param name="idString">Chaine de caractères représentant l'ID à ajouter</param>
    Public Sub Add(idString As String)
        If idString = "" Then
            'ID vide
            Exit Sub
        End If
        ' Integer.TryParse accepts surrounding spaces, so " 12 " is stored as 12.
        If Not idString.Contains(",") Then
            'Un seul ID
            Dim id As Integer
            If Not Integer.TryParse(idString, id) Then
                'chaine invalide
                Exit Sub
            End If
            'Enregistre l'ID
            Add(id)
            Exit Sub
        End If
        'Plusieurs ID : Sépare les ID
        Dim IDs() As String = idString.Split(","c)
        For Each myID As String In IDs
            If myID.Trim = "" Then
                'ID vide : Ignorer
                Continue For
            End If
            'Ajoute l'ID
            Add(myID)
        Next
    End Sub

    ''' <summary>
    ''' Ajoute une autre liste
    ''' </summary>
    ''' <param name="anotherList">Autre liste à ajouter</param>
    Public Sub Add(anotherList As IDList)
        For Each objID As Integer In anotherList
            'Ajoute l'ID à la liste
            Add(objID)
        Next
    End Sub

    ''' <summary>
    ''' Indique si un ID est présent dans la liste
    ''' </summary>
    ''' <param name="id">ID à vérifier</param>
    ''' <returns>Booléen indiquant la présence</returns>
    Public Function Contains(id As Integer) As Boolean
        Return _list.Contains(id)
    End Function

    ''' <summary>
    ''' Indique si la liste est vide
    ''' </summary>
    Public Function IsEmpty() As Boolean
        Return If(_list.Count = 0, True, False)
    End Function

    ''' <summary>
    ''' Vide la liste
    ''' </summary>
    Public Sub Clear()
        _list.Clear()
    End Sub

    ''' <summary>
    ''' Convertit la liste en une chaîne de caractères,
    ''' chaque entrée est séparée par une virgule
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim writeString = ""
        For Each myID As Integer In _list
            writeString += String.Format("{0},", myID)
        Next
        ' Removes the trailing comma, so {3,5} gives "3,5" and an empty list gives "", which
        ' Add(String) reads back into the same IDs.
        Return writeString.Trim(","c)
    End Function

    ''' <summary>
    ''' Permet de parcourir la liste
    ''' </summary>
    ''' <returns>Enumérable</returns>
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _list.GetEnumerator
    End Function
#End Region


End Class
End Namespace
