Imports System.Collections.Generic

Namespace DiagramTools
''' <summary>
''' Requirement group reached from its element through a single Leading connector to a
''' ProxyConnector. The connector's client end is the first side and its supplier end the second.
''' </summary>
Friend Class RequirementGroup
    Inherits ElementWrapper

    ' The leading connector of this group
    Private _leadingConnector As ConnectorWrapper = Nothing

    ' Collections of ancestors and decendants
    Private ReadOnly _firstGroup As Dictionary(Of Integer, String)
    Private ReadOnly _secondGroup As Dictionary(Of Integer, String)

    ' The owner of this interaction
    Private _groupElementId As Integer = 0

    ' Collections of ancestors and descendants
    Private ReadOnly _firstLabels As UniqueStringList
    Private ReadOnly _secondLabels As UniqueStringList

    ' Mark a special object
    Private ReadOnly _firstParentId As Integer
    Private ReadOnly _secondParentId As Integer

    ''' <summary>
    ''' Each side is comma-joined, so an empty side leaves a bare comma, such as ",b".
    ''' </summary>
    Public ReadOnly Property LabelSummary() As String
        Get

            Return String.Format("{0},{1}", _firstLabels, _secondLabels)
        End Get
    End Property

    ' Constructors

    Public Sub New(ByVal pack As EA.Element)
        ' Without a leading connector both dictionaries stay Nothing, and the Get methods then
        ' return empty sets.
        MyBase.New(pack)

        _firstLabels = New UniqueStringList()
        _secondLabels = New UniqueStringList()
        ' Check it we can create a valid list of objects here
        LoadLeadingConnectors()
        If Not HasGroup() Then Exit Sub

        ' We have a good package
        _firstGroup = LoadGroup(_leadingConnector.ClientId, _firstLabels, _firstParentId)
        _secondGroup = LoadGroup(_leadingConnector.SupplierId, _secondLabels, _secondParentId)

    End Sub

    ''' <summary>
    ''' A second valid leading connector clears the result and stops the loop. A plain-link result
    ''' is also cleared, but the loop continues, so a later connector can still be taken.
    ''' </summary>
    Public Sub LoadLeadingConnectors()
        Dim connector As EA.Connector
        For Each connector In _element.Connectors
            'We only care about leading connections
            If Not connector.Stereotype.Contains("Leading") Then Continue For

            Dim id As Integer
            If connector.ClientID = _element.ElementID Then
                id = connector.SupplierID
            Else
                id = connector.ClientID
            End If

            'Get the proxy from this connection
            Dim proxy As EA.Element = AppState.GetCachedElement(id)

            If proxy Is Nothing Then
                'We don't have a valid connector, so we continue
                Continue For
            End If

            If proxy.Type <> "ProxyConnector" Then
                'Since this is not a proxy, we can go on
                Continue For

            End If

            'Else, we do have a proxy, now see if we have an ancestor or descendant
            Dim newId As Integer = AppState.GetConnectorIdForObject(proxy.ElementID)
            ' 0 means the proxy maps to no connector, so it is skipped.
            If newId = 0 Then
                'We have a reference to the same package, and not to the ownwer
                Continue For
            End If

            'Ok, so newID is the owner of this reference
            If _leadingConnector IsNot Nothing Then
                ' A plain-link candidate is no valid second reference and leaves the first one.
                If New ConnectorWrapper(newId).IsPlainLink() Then Continue For
                ' We have an conflicting reference.
                ' There is either a descendant of ancestor with the same name!
                ' We ignore both (Because we cannot sort it out)
                ' Erase all
                _leadingConnector = Nothing
                _groupElementId = 0

                '...and leave
                Exit For

            End If

            ' Add our ancestor
            _leadingConnector = New ConnectorWrapper(newId)
            _groupElementId = proxy.ElementID

            ' Get all relations of this ancestors
            If _leadingConnector.IsPlainLink() Then

                ' Upper class has another reversed ancestral relation.
                ' We have a conflict, So again, erase all
                _leadingConnector = Nothing
                _groupElementId = 0

            End If
        Next connector

    End Sub

    ' Sub to check of we have a good nfr object

    Public Function HasGroup() As Boolean
        If _leadingConnector Is Nothing Then
            Return False
        End If
        Return True
    End Function

    Public Function IsGroupPair() As Boolean
        If Not HasGroup() Then
            Return False
        End If
        If Not _leadingConnector.Stereotype.Contains("GroupPair") Then
            Return False

        End If
        Return True
    End Function

    ' Functions to create a list of ancestors and descendants

    Public Function GetFirstGroupIds(Optional excludeParents As Boolean = False) As IdSet
        If _firstGroup Is Nothing Then
            Return New IdSet
        End If

        ' Keys are converted to strings here. Parent ids are dropped only when excludeParents is
        ' True.
        Return New IdSet(FilterValues(_firstGroup.Keys, excludeParents))
    End Function

    Public Function GetSecondGroupIds(Optional excludeParents As Boolean = False) As IdSet
        If _secondGroup Is Nothing Then
            Return New IdSet
        End If

        Return New IdSet(FilterValues(_secondGroup.Keys, excludeParents))
    End Function

    Public Function GetFirstGroupLabels() As UniqueStringList
        If _firstGroup Is Nothing Then
            Return New UniqueStringList
        End If

        Return FilterValues(_firstGroup.Values, False)
    End Function

    Public Function GetSecondGroupLabels() As UniqueStringList
        If _secondGroup Is Nothing Then
            Return New UniqueStringList
        End If

        Return FilterValues(_secondGroup.Values, False)
    End Function

    ''' <summary>
    ''' "0" is skipped, and duplicates collapse through UniqueStringList. The parent check converts
    ''' values with CDbl, so excludeParents may be True only for id collections, never for labels.
    ''' </summary>
    Private Function FilterValues(ByVal collection As ICollection, ByVal excludeParents As Boolean) As UniqueStringList
        'Our temporary list
        Dim tempList As UniqueStringList = New UniqueStringList

        Dim value As String
        For Each value In collection

            If value = "0" Then Continue For

            If excludeParents Then
                If CDbl(value) = _firstParentId Then Continue For
                If CDbl(value) = _secondParentId Then Continue For
            End If

            tempList.Add(value)
        Next

        Return tempList
    End Function

    ' Get the ancestor and descendant
    Public Function GetGroupElementId() As Integer
        Return _groupElementId
    End Function

    Public Function GetGroupTypeCaption() As String
        If _leadingConnector Is Nothing Then
            Return My.Resources.StringIndependent
        End If
        ' With no leading connector the caption is the independent text. Unknown MetaTypes give
        ' "".
        Select Case _leadingConnector.MetaType
            Case "GroupPair"
                Return My.Resources.TypeGroupConstraint
            Case "FFI"
                Return My.Resources.TypeFfi
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Builds only when the element's stereotype is exactly RequirementGroup or the leading
    ''' connector is a RequirementPair. Otherwise an empty dictionary is returned and the parent id
    ''' stays 0.
    ''' </summary>
    Private Function LoadGroup(ByVal id As Integer, ByRef list As UniqueStringList, ByRef elementID As Integer) As Dictionary(Of Integer, String)
        Dim relatedElement As EA.Element = AppState.GetCachedElement(id)

        If relatedElement.Stereotype = "RequirementGroup" OrElse
            _leadingConnector.Stereotype.Contains("RequirementPair") Then
            Return BuildGroup(relatedElement, list, elementID)
        Else
            Return New Dictionary(Of Integer, String)
        End If

    End Function

    ''' <summary>
    ''' An element joined by several Participation connectors is listed once.
    ''' </summary>
    Private Function BuildGroup(ByVal rootpack As EA.Element, ByRef list As UniqueStringList, ByRef parentId As Integer) As Dictionary(Of Integer, String)
        Dim localDictionary As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)

        If _leadingConnector.Stereotype.Contains("RequirementPair") Then
            'This is a special objects with two sides
            'So we deal with a pair here

            Dim sidePair As New AsilRating(rootpack, Nothing)

            ' Labels start with two spaces, then "Name: " and the rating text.
            localDictionary.Add(rootpack.ElementID, String.Format("  {0}: {1}", rootpack.Name, sidePair))

            Dim name As String = rootpack.Name
            Dim item As String = ElementTagHelper.GetTaggedValue(rootpack, "ID", "")
            If item <> "" Then
                ' The ID tag is appended as "Name (ID)" only when it is non-empty.
                name += String.Format(" ({0})", item)
            End If
            list.Add(name)

            'Our reference object has no parent
            Return localDictionary
        End If

        Dim subType As String = ElementTagHelper.GetTaggedValue(rootpack, "subtype", "")
        list.Add(String.Format("{0} : {1}", rootpack.Name, subType))

        parentId = rootpack.ElementID

        ' The list is fresh for each side, so this is just "Name : subtype".
        localDictionary.Add(parentId, list.ToString())

        Dim connector As EA.Connector
        'This means that there is no further object in this pair, so we dig deeper
        For Each connector In rootpack.Connectors
            If connector.Stereotype <> "Participation" Then
                Continue For
            End If

            Dim requirementID As Integer
            ' Either end of the connector may be the root, so the other end is taken.
            If connector.ClientID = rootpack.ElementID Then
                requirementID = connector.SupplierID
            Else
                requirementID = connector.ClientID
            End If

            Dim element As EA.Element = AppState.GetCachedElement(requirementID)
            Dim name As String = element.Name
            ' An unnamed instance falls back to its classifier's name.
            If name = "" And element.ClassifierID <> 0 Then
                name = AppState.GetCachedElement(element.ClassifierID).Name
            End If

            Dim requirement As New AsilRating(element, Nothing)

            If localDictionary.ContainsKey(element.ElementID) Then Continue For
            localDictionary.Add(element.ElementID, String.Format("  {0}: {1}", name, requirement))
        Next connector

        Return localDictionary

    End Function

End Class
End Namespace
