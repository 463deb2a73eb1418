' Holds the add-in's shared state: the EA repository, the project options, the current selection
' and an element cache keyed by ID. Around that state are helpers that classify EA elements by
' stereotype and type, map stereotype names and stored option words to localized resource text,
' build report SQL, escape text for SQL and strip ID entries from tagged-value strings. Repository
' must be set before GetCachedElement or InvalidateElement is called. Project must be set before
' LocalizeTypeName reaches its config lookup or BuildReportQuery handles a diagram or NFSR query.
Imports EA

Namespace DiagramTools
Module AppState

    Public IgnoreNextUpdate As Boolean
    Public Repository As EA.Repository
    Public Project As MellanexOptions
    Public Selection As DiagramSelection
    Public Attributes As KeyedEntryList
    Public Uuids As GuidCache
    Public IdsByGuid As ElementGuidMap
    Public CheckerMode As Boolean = False
    Public WindowLayouts As New WindowLayoutStore
    ''' <summary>
    ''' Element cache shared by GetCachedElement and InvalidateElement; an entry is returned as
    ''' stored until InvalidateElement removes it.
    ''' </summary>
    Public ElementsById As New Dictionary(Of Integer, Element)

    ''' <summary>
    ''' Fixed stereotype names are matched first and win even when ab_changeText is False, and an
    ''' empty name yields an empty string. SRInstance and NFSRInstance share one resource text, as
    ''' do OTLink and OtherTechnologyLink.
    ''' </summary>
    Public Function LocalizeTypeName(ac_value As String, Optional ab_changeText As Boolean = True) As String
        If ac_value = "" Then Return ""
        Dim ls_value As String = ac_value
        ' try to get text by stereotype
        Select Case ls_value
            Case "Element" : Return My.Resources.Resources.TypeElement
            Case "ConnectorPoint" : Return My.Resources.Resources.TypeConnector
            Case "DecisionPoint" : Return My.Resources.Resources.TypeDecisionPoint
            Case "Participation" : Return My.Resources.Resources.TypeParticipation
            Case "Interaction" : Return My.Resources.Resources.TypeInteraction
            Case "FFI" : Return My.Resources.Resources.TypeFfi
            Case "GroupPair" : Return My.Resources.Resources.TypeGroupPair
            Case "RequirementPair" : Return My.Resources.Resources.TypeRequirementPair
            Case "NFSR" : Return My.Resources.Resources.TypeConstraint
            Case "RequirementGroup" : Return My.Resources.Resources.TypeReqGroup
            Case "FFIEndpoint" : Return My.Resources.Resources.TypeFfiEndpoint
            Case "DividedPoint" : Return My.Resources.Resources.TypeDividedPoint
            Case "ElementInstance" : Return My.Resources.Resources.TypeElementInstance
            Case "SRInstance" : Return My.Resources.Resources.TypeReqInstance
            Case "NFSRInstance" : Return My.Resources.Resources.TypeReqInstance
            Case "ExternalRequirement" : Return My.Resources.Resources.TypeExternalReq
            Case "OTLink", "OtherTechnologyLink" : Return My.Resources.Resources.TypeOtLink
            Case "ExternalPlant" : Return My.Resources.Resources.TypeExternalPlant
            Case "LogicalLink" : Return My.Resources.Resources.TypeAndOrConnector
            Case "Leading" : Return My.Resources.Resources.TypeLeading
        End Select

        ' With ab_changeText False, an unmatched name comes back unchanged and Project is never
        ' read.
        If Not ab_changeText Then Return ls_value

        ' otherwise search for domain text in config
        ls_value = Project.SrTypes.ToDisplayValue(ac_value)
        If ls_value <> "" Then Return ls_value

        Return ac_value
    End Function


    ''' <summary>
    ''' Unknown review types give an empty string.
    ''' </summary>
    Public Function BuildReportQuery(ac_Reviewtype As String) As String

        Select Case ac_Reviewtype
            Case "MELLANEX-Requirement" : Return My.Resources.Resources.QueryReq
            Case "MELLANEX-2Requirements" : Return My.Resources.Resources.Query2Req
            Case "Diagram", "Diagram-ByElement"

                ' Diagram and NFSR queries each have two base forms, chosen by whether the project
                ' is an instance model.
                Dim ls_query As String

                ' get type of diagram-query
                If Project.IsInstanceModel Then
                    ls_query = My.Resources.Resources.QueryDiagramModeling
                Else
                    ls_query = My.Resources.Resources.QueryDiagramDrawing
                End If
                ' add order by
                If ac_Reviewtype = "Diagram" Then
                    ' The appended ORDER BY needs the base query to define the aliases to1, o1,
                    ' to4 and o2. Diagram sorts by the to1 value and o1 name first, and
                    ' Diagram-ByElement swaps the pairs so that rows group by to4 and o2.
                    ls_query = ls_query & " ORDER BY to1.[Value], o1.Name, to4.[Value], o2.Name;"
                Else
                    ls_query = ls_query & " ORDER BY to4.[Value], o2.Name, to1.[Value], o1.Name;"
                End If
                Return ls_query

            Case "NFSR"
                If Project.IsInstanceModel Then
                    Return My.Resources.Resources.QueryNfsrModeling
                Else
                    Return My.Resources.Resources.QueryNfsrDrawing
                End If

            Case Else
                Return ""

        End Select
    End Function



    ''' <summary>
    ''' With ab_ditchNewSRs True, only the fully qualified SR and NFSR stereotypes count. Otherwise
    ''' any stereotype text containing SRInstance also counts, and that includes NFSRInstance.
    ''' </summary>
    Public Function IsRequirementElement(ByRef ac_Element As EA.Element, Optional ByVal ab_ditchNewSRs As Boolean = False) As Boolean

        If ac_Element.Stereotype = "" Then Return False
        If ac_Element.HasStereotype("MELLANEX::SR") Then Return True
        If ac_Element.HasStereotype("MELLANEX::NFSR") Then Return True

        If ab_ditchNewSRs Then Return False
        If ac_Element.Stereotype.Contains("SRInstance") Then Return True

        Return False
    End Function

    Public Function IsElementClass(ByRef ac_Element As Element) As Boolean

        If ac_Element.Stereotype = "" Then Return False
        ' A Class needs the fully qualified Element stereotype, while an Object only needs
        ' ElementInstance somewhere in its stereotype text.
        If ac_Element.Type = "Class" And ac_Element.HasStereotype("MELLANEX::Element") Then Return True
        If ac_Element.Type = "Object" And ac_Element.Stereotype.Contains("ElementInstance") Then Return True

        Return False
    End Function

    Public Function IsRequirementOrDecisionPoint(ByRef ac_Element As Element) As Boolean

        ' The DecisionPoint test still runs when the requirement test returns False because the
        ' stereotype is empty.
        If IsRequirementElement(ac_Element, False) Then Return True
        If ac_Element.HasStereotype("MELLANEX::DecisionPoint") Then Return True

        Return False
    End Function

    Public Function IsDiagramNode(ByRef ac_Element As Element) As Boolean
        If IsRequirementElement(ac_Element, False) Then Return True
        If IsElementClass(ac_Element) Then Return True
        If ac_Element.HasStereotype("MELLANEX::DecisionPoint") Then Return True
        If ac_Element.HasStereotype("MELLANEX::RequirementGroup") Then Return True

        If ac_Element.HasStereotype("MELLANEX::FFIEndpoint") Then Return True
        If ac_Element.HasStereotype("MELLANEX::DividedPoint") Then Return True
        If ac_Element.HasStereotype("MELLANEX::ConnectorPoint") Then Return True
        If ac_Element.HasStereotype("MELLANEX::ExternalPlant") Then Return True
        If ac_Element.HasStereotype("MELLANEX::ExternalRequirement") Then Return True

        ' Notes and ProxyConnectors count as nodes by type alone, with no stereotype needed.
        If ac_Element.Type = "Note" Then Return True
        If ac_Element.Type = "ProxyConnector" Then Return True

        Return False

    End Function

    ''' <summary>
    ''' ' sql apostrophe, single apostrophe should be switched to double apostrophe for addition into sql
    ''' </summary>
    ''' <param name="as_text"></param>
    ''' <returns></returns>
    Public Function EscapeQuotes(as_text As String) As String

        ' Doubles both double and single quotes, so it's becomes it''s.
        Return as_text.Replace("""", """""").Replace("'", "''")

    End Function

    Public Function MapDisplayText(ac_value As String) As String
        ' Translates both ways between the stored words and their resource texts, and the first
        ' matching Case wins. Any other input returns the localized none text.
        Select Case ac_value
            Case My.Resources.Resources.StringNone : Return "none"
            Case "none" : Return My.Resources.Resources.StringNone

            Case My.Resources.Resources.StringCheck : Return "checked"
            Case "checked" : Return My.Resources.Resources.StringCheck

            Case My.Resources.Resources.StringCross : Return "cross"
            Case "cross" : Return My.Resources.Resources.StringCross

            Case "white" : Return My.Resources.Resources.StringWhite
            Case "black" : Return My.Resources.Resources.StringBlack

            Case My.Resources.Resources.StringWhite : Return "white"
            Case My.Resources.Resources.StringBlack : Return "black"

                'additional things for parse, option for display only
            Case My.Resources.Resources.TypeRequirement : Return "Requirement"
            Case My.Resources.Resources.TypeElement : Return "Element"

            Case "Requirement" : Return My.Resources.Resources.TypeRequirement
            Case "Element" : Return My.Resources.Resources.TypeElement

            Case Else : Return My.Resources.Resources.StringNone
        End Select
    End Function


    Public Function StripIdentifiers(as_TVString As String) As String

        Dim ls_result As String = ""

        ' Drops blank parts and parts starting with SOID=, EOID= or DUID=, and each kept part gets
        ' a trailing semicolon. For example, A=1;SOID=5;;B=2 gives A=1;B=2;. The prefix test is
        ' case-sensitive and runs on the untrimmed part.
        For Each ls_part As String In as_TVString.Split(";"c)
            If ls_part.Trim = "" Then
                Continue For

            ElseIf ls_part.StartsWith("SOID=") Or ls_part.StartsWith("EOID=") Or ls_part.StartsWith("DUID=") Then
                Continue For

            Else
                ls_result &= String.Format("{0};", ls_part)
            End If
        Next

        Return ls_result
    End Function

    ''' <summary>
    ''' Returns element with given ID
    ''' </summary>
    ''' <param name="ai_ID"></param>
    ''' <returns></returns>
    Public Function GetCachedElement(ai_ID As Integer) As Element
        ' ID 0 returns Nothing without touching the cache or the repository.
        If ai_ID = 0 Then Return Nothing
        Dim lo_element As Element

        If ElementsById.ContainsKey(ai_ID) Then
            lo_element = ElementsById(ai_ID)
        Else
            ' From here an error in the lookup jumps to errHandling, so a failed lookup returns
            ' Nothing and adds no cache entry.
            On Error GoTo errHandling
            lo_element = Repository.GetElementByID(ai_ID)

            ElementsById.Add(ai_ID, lo_element)
        End If

        Return lo_element

errHandling:
        Return Nothing
    End Function

    Public Sub InvalidateElement(ai_ID As Integer)
        ' The repository is advised whether or not the element is cached. Dropping the entry makes
        ' the next GetCachedElement reload it.
        Repository.AdviseElementChange(ai_ID)
        If Not ElementsById.ContainsKey(ai_ID) Then Return
        ElementsById.Remove(ai_ID)
    End Sub

#Region "query results"
    Public Function GetConnectorIdForObject(ai_objectID As Integer) As Integer

        ' Looks for the connector whose GUID equals the object's classifier GUID.
        Dim lv_query As New QueryResult(String.Format("SELECT c.Connector_ID FROM t_connector c, t_object o WHERE c.ea_guid = o.classifier_guid AND o.Object_ID = {0}", ai_objectID))

        ' No row gives 0. Otherwise the result text goes through CInt, which throws if that text
        ' is not an integer.
        If lv_query.IsEmpty() Then Return 0
        Return CInt(lv_query.ToString())
    End Function

#End Region


End Module
End Namespace
