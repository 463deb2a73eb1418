' Holds the program's shared global state and the helpers that read it directly. The repository,
' options and an element cache live in module-level fields, so ConvertTypeName and GetSearchSQL
' depend on g_option being assigned, and element lookups go through g_elementCache.
' MyGetElementByID fills that cache from g_repository, and AdviseElementChange notifies the
' repository and then evicts the entry, so a later lookup reloads the changed element. The other
' functions classify EA elements by stereotype and type, or map between internal keywords and
' localized resource strings.
Imports MELLANEX.Options
#Disable Warning BC42016
#Disable Warning BC42016


Namespace MELLANEX
Module Common

    Public g_ignoreNextUpdate As Boolean

    Public g_repository As EA.Repository
    Public g_option As Options
    Public g_colorChanger As ColorChanger
    Public g_myAttributesList As AttributesList

    ''' <summary>
    ''' Created when the module loads, unlike the reference fields above, which stay Nothing until
    ''' something assigns them.
    ''' </summary>
    Public g_dialogPositionManager As New DialogPositionManager

    Public g_uuidList As UUIDList

    Public g_idList As ElementIDAndGuidPair

    Public g_realTimeCheckMode As Boolean = False

    ''' <summary>
    ''' Element ID to element. MyGetElementByID fills it and AdviseElementChange removes entries, so
    ''' nothing else here ever refreshes a cached element.
    ''' </summary>
    Public g_elementCache As New Dictionary(Of Integer, EA.Element)

    ''' <summary>
    ''' Maps internal type keywords to localized display names. "SRInstance" and "NFSRInstance"
    ''' share one name, and "OTLink" and "OtherTechnologyLink" are aliases. An empty name returns ""
    ''' without reaching the lookup.
    ''' </summary>
    Public Function ConvertTypeName(originalName As String, Optional checkRequirementDefinitions As Boolean = True) As String
        If originalName = "" Then
            Return ""
        End If

        Select Case originalName
            Case "Element"
                Return My.Resources.TYPE_ELEMENT
            Case "ConnectorPoint"
                Return My.Resources.TYPE_CONNECTOR
            Case "DecisionPoint"
                Return My.Resources.TYPE_DECISIONPOINT
            Case "Participation"
                Return My.Resources.TYPE_PATICIPATION
            Case "Interaction"
                Return My.Resources.TYPE_INTERACTION
            Case "FFI"
                Return My.Resources.TYPE_FFI
            Case "GroupPair"
                Return My.Resources.TYPE_GROUPPAIR
            Case "RequirementPair"
                Return My.Resources.TYPE_REQUIREMENTPAIR
            Case "NFSR"
                Return My.Resources.TYPE_CONSTRAINT
            Case "RequirementGroup"
                Return My.Resources.TYPE_REQGROUP
            Case "FFIEndpoint"
                Return My.Resources.TYPE_FFIENDPOINT
            Case "DividedPoint"
                Return My.Resources.TYPE_DIVIDEDPOINT
            Case "ElementInstance"
                Return My.Resources.TYPE_ELEMENTINSTANCE
            Case "SRInstance"
                Return My.Resources.TYPE_REQINSTANCE
            Case "NFSRInstance"
                Return My.Resources.TYPE_REQINSTANCE
            Case "ExternalRequirement"
                Return My.Resources.TYPE_EXTERNALREQ
            Case "OTLink", "OtherTechnologyLink"
                Return My.Resources.TYPE_OTLINK
            Case "ExternalPlant"
                Return My.Resources.TYPE_EXTERNALPLANT
            Case "LogicalLink"
                Return My.Resources.TYPE_ANDORCONNECTOR
            Case "Leading"
                Return My.Resources.TYPE_LEADING
            Case Else
                ' With the flag off, an unknown name such as "Foo" comes back unchanged and
                ' g_option is never touched.
                If checkRequirementDefinitions = False Then
                    Return originalName
                End If

                ' g_option must be assigned by this point. An empty display name falls back to the
                ' original, so an undefined type still returns "Foo".
                Dim displayName = g_option.RequirementTypes.GetDisplayName(originalName)
                Return If(displayName = "", originalName, displayName)
        End Select
    End Function

    ''' <summary>
    ''' Returns the SQL for a search rule, or "" for any rule not listed. The diagram and NFSR
    ''' queries switch between modeling and drawing variants on g_option.UseInstance.
    ''' </summary>
    Public Function GetSearchSQL(ByVal rule As String) As String
        Select Case rule
            Case "MELLANEX-Requirement"
                Return My.Resources.QUERY_REQ
            Case "MELLANEX-2Requirements"
                Return My.Resources.QUERY_2REQ
            Case "Diagram", "Diagram-ByElement"

                Dim sqlString As String
                If g_option.UseInstance Then
                    sqlString = My.Resources.QUERY_DIAGRAM_MODELING
                Else
                    sqlString = My.Resources.QUERY_DIAGRAM_DRAWING
                End If

                ' Both rules share one query and differ only in sort priority: "Diagram" sorts by
                ' to1 and o1 first, and "Diagram-ByElement" puts to4 and o2 first. The appended
                ' clause relies on the resource query exposing those aliases.
                If rule = "Diagram" Then
                    sqlString = sqlString & " ORDER BY to1.[Value], o1.Name, to4.[Value], o2.Name;"
                Else
                    sqlString = sqlString & " ORDER BY to4.[Value], o2.Name, to1.[Value], o1.Name;"
                End If

                Return sqlString
            Case "NFSR"
                If g_option.UseInstance Then
                    Return My.Resources.QUERY_NFSR_MODELING
                End If

                Return My.Resources.QUERY_NFSR_DRAWING
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Definitions carry the SR or NFSR stereotype. An element with an empty stereotype is rejected
    ''' before any HasStereotype call is made.
    ''' </summary>
    Public Function IsMELLANEXRequirement(ByRef elem As EA.Element, Optional ByVal definitionOnly As Boolean = False) As Boolean
        If elem.Stereotype = "" Then
            Return False
        Else
            If elem.HasStereotype("MELLANEX::SR") Then
                Return True
            ElseIf elem.HasStereotype("MELLANEX::NFSR") Then
                Return True
            Else
                If definitionOnly Then
                    Return False
                End If

                ' This is a substring test, so "SRInstance" also matches "NFSRInstance". Setting
                ' definitionOnly skips it, which limits the result to the two definition
                ' stereotypes.
                If elem.Stereotype.Contains("SRInstance") Then
                    Return True
                End If

                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' A class counts only with the Element stereotype, and an object counts only when its
    ''' stereotype text contains "ElementInstance". Any other element type returns False.
    ''' </summary>
    Public Function IsMELLANEXElement(ByRef elem As EA.Element) As Boolean
        If elem.Stereotype = "" Then
            Return False
        Else
            If elem.Type = "Class" And elem.HasStereotype("MELLANEX::Element") Then
                Return True
            ElseIf elem.Type = "Object" And elem.Stereotype.Contains("ElementInstance") Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Calls IsMELLANEXRequirement with definitionOnly left False, so requirement instances count
    ''' as well as definitions.
    ''' </summary>
    Public Function IsASILObject(ByRef elem As EA.Element) As Boolean
        If IsMELLANEXRequirement(elem) Then
            Return True
        ElseIf elem.HasStereotype("MELLANEX::DecisionPoint") Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Most checks go by stereotype, but notes and proxy connectors are matched by element Type
    ''' alone, so they qualify with no stereotype.
    ''' </summary>
    Public Function IsCopyableType(ByRef elem As EA.Element) As Boolean
        If IsMELLANEXRequirement(elem) Then
            Return True
        ElseIf IsMELLANEXElement(elem) Then
            Return True
        ElseIf elem.HasStereotype("MELLANEX::DecisionPoint") Then
            Return True
        ElseIf elem.HasStereotype("MELLANEX::RequirementGroup") Then
            Return True
        ElseIf elem.HasStereotype("MELLANEX::FFIEndpoint") Then
            Return True
        ElseIf elem.HasStereotype("MELLANEX::DividedPoint") Then
            Return True
        ElseIf elem.HasStereotype("MELLANEX::ConnectorPoint") Then
            Return True
        ElseIf elem.HasStereotype("MELLANEX::ExternalPlant") Then
            Return True
        ElseIf elem.HasStereotype("MELLANEX::ExternalRequirement") Then
            Return True
        ElseIf elem.Type = "Note" Then
            Return True
        ElseIf elem.Type = "ProxyConnector" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Doubles both quote kinds for embedding in SQL, so a"b'c becomes a""b''c.
    ''' </summary>
    Public Function EscapeDoubleQuote(ByVal target As String) As String
        EscapeDoubleQuote = target.Replace("""", """" & """").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Translates in both directions between internal keywords and resource strings. The first
    ''' matching Case wins, so the order matters if a resource string ever equals a keyword.
    ''' </summary>
    Public Function ConvertInternalStringAndDisplayString(ByVal fromText As String) As String
        Select Case fromText
            Case My.Resources.STRING_NONE
                Return "none"
            Case "none"
                Return My.Resources.STRING_NONE
            Case My.Resources.STRING_CHECK
                Return "checked"
            Case "checked"
                Return My.Resources.STRING_CHECK
            Case My.Resources.STRING_CROSS
                Return "cross"
            Case "cross"
                Return My.Resources.STRING_CROSS
            Case "white"
                Return My.Resources.STRING_WHITE
            Case "black"
                Return My.Resources.STRING_BLACK
            Case My.Resources.STRING_WHITE
                Return "white"
            Case My.Resources.STRING_BLACK
                Return "black"
            Case My.Resources.TYPE_REQUIREMENT
                Return "Requirement"
            Case My.Resources.TYPE_ELEMENT
                Return "Element"
            Case "Requirement"
                Return My.Resources.TYPE_REQUIREMENT
            Case "Element"
                Return My.Resources.TYPE_ELEMENT
            ' Any text that is not recognised, including "", maps to the localized "none" rather
            ' than being passed through.
            Case Else
                Return My.Resources.STRING_NONE
        End Select
    End Function

    ''' <summary>
    ''' Rebuilds a semicolon-separated style string without blank items or SOID, EOID and DUID
    ''' entries. For example, "SOID=1;A=2;;EOID=3" gives "A=2;". Each kept item ends with ";", and
    ''' an empty source gives "".
    ''' </summary>
    Public Function RemoveDOIDfromStyle(source As String) As String
        Dim sResult As String = ""
        Dim items As String() = source.Split(";")

        ' The prefix test runs on the untrimmed item, so " SOID=1" is kept.
        For Each item As String In items
            If item.Trim = "" Then
                'Do Nothing
            ElseIf item.StartsWith("SOID=") Or item.StartsWith("EOID=") Or item.StartsWith("DUID=") Then
                'Do Nothing
            Else
                sResult = sResult & $"{item};"
            End If
        Next

        Return sResult
    End Function

    ''' <summary>
    ''' An ID of 0 returns Nothing without a repository call. A cache hit skips the repository
    ''' entirely.
    ''' </summary>
    Public Function MyGetElementByID(elementID As Integer) As EA.Element
        If elementID = 0 Then
            Return Nothing
        End If

        Dim result As EA.Element

        If g_elementCache.ContainsKey(elementID) Then
            result = g_elementCache(elementID)
        Else
            ' If GetElementByID raises an error, control jumps to L0 and Nothing is returned, with
            ' nothing added to the cache.
            On Error GoTo L0
            result = g_repository.GetElementByID(elementID)
            g_elementCache.Add(elementID, result)
        End If

        Return result

L0:
        Return Nothing
    End Function

    ''' <summary>
    ''' Call this after changing an element. It tells the repository about the change and drops the
    ''' cached copy, so the next MyGetElementByID fetches it again.
    ''' </summary>
    Public Sub AdviseElementChange(elementID As Integer)
        g_repository.AdviseElementChange(elementID)
        If g_elementCache.ContainsKey(elementID) = False Then
            Exit Sub
        End If

        g_elementCache.Remove(elementID)
    End Sub

    ''' <summary>
    ''' Finds the connector whose GUID equals the given object's classifier_guid, and returns 0 when
    ''' no row matches.
    ''' </summary>
    Public Function GetConnectorIDOfProxyConnectorByFromGUID(elementID As Integer) As Integer
        Dim query As New SQLQuery(String.Format("SELECT c.Connector_ID FROM t_connector c, t_object o WHERE c.ea_guid = o.classifier_guid AND o.Object_ID = {0}", elementID))
        If query.IsEmpty Then
            Return 0
        End If
        ' The query's text form is converted with CInt.
        Return CInt(query.ToString)
    End Function


End Module
#Enable Warning BC42016
End Namespace
