' Wraps a requirement element and looks among its "Leading" connectors for a ProxyConnector that
' maps to a pairing connector. From that connector's client and supplier ends it collects element
' IDs and labels. The constructor runs SetPairingLine first, because GetGroupItems reads the
' pairing connector's stereotype. Without a pairing, the element dictionaries stay Nothing and
' every getter returns an empty list. A RequirementPair side holds one requirement; any other
' group side holds the group plus each element linked to it by a Participation connector, and the
' group's ID is kept so callers can exclude it. ConcatCollectionItems turns either keys or labels
' into a StringList.
Namespace MELLANEX
Friend Class MyNFSR
    Inherits MyRequirement

    ''' <summary>
    ''' The connector chosen by SetPairingLine; Nothing means the requirement stands alone and no
    ''' member lists are built.
    ''' </summary>
    Private _connPairing As Connector = Nothing
    ''' <summary>
    ''' Maps element ID to display label for the client end; the keys feed the ID getters and the
    ''' values feed the label getters.
    ''' </summary>
    Private ReadOnly _clientElements As Dictionary(Of Integer, String)
    Private ReadOnly _supplierElements As Dictionary(Of Integer, String)
    ''' <summary>
    ''' Element ID of the ProxyConnector through which the pairing was found, or 0 when no pairing
    ''' is held.
    ''' </summary>
    Private _proxyConnectorElementID As Integer = 0
    Private ReadOnly _clientGroupName As StringList = New StringList
    Private ReadOnly _supplierGroupName As StringList = New StringList
    ''' <summary>
    ''' Set ByRef by GetGroupItemsFromRequirementGroup only for a group side; it stays 0 for a
    ''' RequirementPair side, and "0" entries are dropped anyway.
    ''' </summary>
    Private ReadOnly _clientGroupID As Integer
    Private ReadOnly _supplierGroupID As Integer

    Public ReadOnly Property RelatedGroupsName As String
        Get
            ' Each StringList formats as a comma-joined list, so one group per side gives "GroupA
            ' : x,GroupB : y"; with both lists empty the result is ",".
            Return String.Format("{0},{1}", _clientGroupName, _supplierGroupName)
        End Get
    End Property


    Public Sub New(elem As EA.Element)
        MyBase.New(elem)

        ' Must run before GetGroupItems, which reads _connPairing.Stereotype.
        SetPairingLine()


        ' Leaving here keeps both dictionaries Nothing, which the getters below check for.
        If Not HasPairing() Then
            Return
        End If

        _clientElements = GetGroupItems(_connPairing.ClientID, _clientGroupName, _clientGroupID)
        _supplierElements = GetGroupItems(_connPairing.SupplierID, _supplierGroupName, _supplierGroupID)
    End Sub

    ''' <summary>
    ''' Looks for a "Leading" connector whose far end is a ProxyConnector that maps to a connector.
    ''' Candidates whose line goes to an FFI are dropped and the scan goes on, also while one is
    ''' held. Any other second candidate found while one is held clears both and ends the scan.
    ''' </summary>
    Public Sub SetPairingLine()
        For Each conn As EA.Connector In _eaElem.Connectors

            If Not conn.Stereotype.Contains("Leading") Then
                Continue For
            End If
            ' The partner is whichever end is not this element, so the direction of the Leading
            ' connector does not matter.
            Dim pairingElementID = If(conn.ClientID = _eaElem.ElementID, conn.SupplierID, conn.ClientID)
            Dim pairElement As EA.Element = MyGetElementByID(pairingElementID)
            If pairElement Is Nothing Then
                Continue For
            End If

            If pairElement.Type <> "ProxyConnector" Then
                Continue For
            End If

            ' A result of 0 means the proxy maps to no connector, so the candidate is ignored.
            Dim primaryConnID As Integer = GetConnectorIDOfProxyConnectorByFromGUID(pairElement.ElementID)
            If (primaryConnID = 0) Then
                Continue For
            End If

            ' Example: candidates A, B and C in that order, with B leading to an FFI: A is held, B
            ' is skipped, and C clears A and ends the scan, leaving no pairing.
            If _connPairing IsNot Nothing Then
                If New Connector(primaryConnID).IsLineToFFI() Then Continue For
                _connPairing = Nothing
                _proxyConnectorElementID = 0
                Exit For
            End If

            _connPairing = New Connector(primaryConnID)
            _proxyConnectorElementID = pairElement.ElementID
            If _connPairing.IsLineToFFI() Then
                _connPairing = Nothing
                _proxyConnectorElementID = 0
            End If
        Next
    End Sub


    Public Function HasPairing() As Boolean
        If _connPairing Is Nothing Then
            Return False
        End If

        Return True
    End Function

    Public Function HasGroupPairing() As Boolean
        If Not HasPairing() Then
            Return False
        End If

        ' This tests the connector's stereotype, while GetPairingType tests its MetaType instead.
        If Not _connPairing.Stereotype.Contains("GroupPair") Then
            Return False
        End If

        Return True
    End Function

    Public Function GetClientElementIDs(Optional excludeGroupID As Boolean = False) As IDList
        If _clientElements Is Nothing Then
            Return New IDList()
        End If

        ' With excludeGroupID set, the group elements' own IDs are left out; keys 12 (group), 40
        ' and 41 with a client group ID of 12 give 40,41.
        Return New IDList(ConcatCollectionItems(_clientElements.Keys, excludeGroupID))
    End Function

    Public Function GetSupplierElementIDs(Optional excludeGroupID As Boolean = False) As IDList
        If _supplierElements Is Nothing Then
            Return New IDList()
        End If

        Return New IDList(ConcatCollectionItems(_supplierElements.Keys, excludeGroupID))
    End Function

    Public Function GetClientLabels() As StringList
        If _clientElements Is Nothing Then
            Return New StringList()
        End If

        Return ConcatCollectionItems(_clientElements.Values, False)
    End Function

    Public Function GetSupplierLabels() As StringList
        If _supplierElements Is Nothing Then
            Return New StringList()
        End If

        Return ConcatCollectionItems(_supplierElements.Values, False)
    End Function

    Private Function ConcatCollectionItems(collection As ICollection, excludeGroupID As Boolean) As StringList
        Dim list As StringList = New StringList
        ' Integer keys are converted to strings by the As String loop variable, so the same
        ' routine serves both Keys and Values.
        For Each value As String In collection
            ' Entries of "0" never reach the list, and StringList.Add also drops empty strings and
            ' duplicates.
            If value = "0" Then
                Continue For
            End If

            If excludeGroupID Then
                ' The string value is compared with the Integer group IDs, so "12" matches a group
                ' ID of 12; both sides' group IDs are excluded.
                If value = _clientGroupID Then
                    Continue For

                ElseIf value = _supplierGroupID Then
                    Continue For
                End If
            End If
            list.Add(value)
        Next
        Return list
    End Function

    Public Function GetProxyConnectorElementID() As Integer
        Return _proxyConnectorElementID
    End Function

    Public Function GetPairingType() As String
        If _connPairing Is Nothing Then
            ' No pairing means the requirement is independent, whatever its stereotype.
            Return My.Resources.STRING_INDEPENDENT
        End If

        Select Case _connPairing.MetaType
            Case "GroupPair"
                Return My.Resources.TYPE_GROUPCONSTRAINT
            Case "FFI"
                Return My.Resources.TYPE_FFI
            Case Else
                ' Any other MetaType gives an empty string, not the independent label.
                Return ""
        End Select
    End Function

    Private Function GetGroupItems(groupOrElementID As Integer, ByRef groupNames As StringList, ByRef groupID As Integer) As Dictionary(Of Integer, String)
        Dim elem As EA.Element = MyGetElementByID(groupOrElementID)
        ' A RequirementPair stereotype on the pairing sends both ends on, even when neither end is
        ' a RequirementGroup; any other end yields an empty dictionary.
        If elem.Stereotype = "RequirementGroup" OrElse _connPairing.Stereotype.Contains("RequirementPair") Then
            Return GetGroupItemsFromRequirementGroup(elem, groupNames, groupID)
        End If

        Return New Dictionary(Of Integer, String)

    End Function

    Private Function GetGroupItemsFromRequirementGroup(elem As EA.Element, ByRef groupNames As StringList, ByRef groupID As Integer) As Dictionary(Of Integer, String)
        Dim items As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)

        ' For a RequirementPair, the end is one requirement: one entry keyed by its ID and
        ' labelled with name and ASIL. Its name, with its "ID" tag if set, becomes the side's
        ' group name, so "Brake" with ID "R1" gives "Brake (R1)"; groupID is left as it was.
        If _connPairing.Stereotype.Contains("RequirementPair") Then
            Dim elemAsil As ASIL = New ASIL(elem, Nothing)
            items.Add(elem.ElementID, String.Format("  {0}: {1}", elem.Name, elemAsil))

            Dim supplierName As String = elem.Name
            Dim id As String = TaggedValues.GetTaggedValue(elem, "ID", "")
            If id <> "" Then
                supplierName += String.Format(" ({0})", id)
            End If

            groupNames.Add(supplierName)
            Return items
        End If

        Dim subtype As String = TaggedValues.GetTaggedValue(elem, "subtype", "")
        groupNames.Add(String.Format("{0} : {1}", elem.Name, subtype))
        groupID = elem.ElementID
        ' The group's own entry is labelled with groupNames.ToString(), so it carries every name
        ' added to this list so far, joined by commas.
        items.Add(groupID, groupNames.ToString())

        For Each conn As EA.Connector In elem.Connectors
            If conn.Stereotype <> "Participation" Then
                Continue For
            End If

            ' The partner is whichever end of the Participation connector is not the group.
            Dim pairElementId As Integer = If(conn.ClientID = elem.ElementID, conn.SupplierID, conn.ClientID)

            Dim pairElement As EA.Element = MyGetElementByID(pairElementId)
            Dim pairName As String = pairElement.Name
            ' An unnamed partner that has a classifier takes the classifier's name, so an instance
            ' is listed under its definition's name.
            If pairName = "" And pairElement.ClassifierID <> 0 Then
                pairName = MyGetElementByID(pairElement.ClassifierID).Name
            End If
            Dim pairAsil As ASIL = New ASIL(pairElement, Nothing)
            ' A member linked by two Participation connectors is listed once.
            If items.ContainsKey(pairElement.ElementID) Then Continue For
            items.Add(pairElement.ElementID, String.Format("  {0}: {1}", pairName, pairAsil))
        Next

        Return items
    End Function

End Class
End Namespace
