' Assigns automatic requirement IDs when the AutoID option is on. The public entry points store
' the element and its type's ID prefix in fields. GetNextID then queries the ID property of every
' other element with that stereotype, reduces each match to prefix plus number, and takes the
' highest number plus one. With AutoID_AddParentID set, the ID of the requirement the element is
' nested in is put in front.
Namespace MELLANEX
Friend Class IDCreator

    Public Sub New()

    End Sub

    ''' <summary>
    ''' The entry points and GetNextID set these fields, and the private helpers read them instead
    ''' of taking parameters.
    ''' </summary>
    Private _elem As EA.Element, _idPrefix As String, _parentPrefix As String

    Public Function SetNextID(ByRef elem As EA.Element) As Boolean
        Dim req As MyRequirement, newID As String, reqType As RequirementType

        If g_option.AutoID = False Then Return False

        _elem = elem
        reqType = g_option.RequirementTypes(_elem.Stereotype)
        If reqType Is Nothing Then Return False
        _idPrefix = reqType.ID & g_option.AutoID_SeparatorOfMe
        If _idPrefix = "" Then Return False

        req = New MyRequirement(elem)
        newID = GetNextID(GetParentPrefix())
        req.ID = newID
        Return req.Update(True)
    End Function

    Private Function GetNextID(ByVal parentPrefix As String) As String
        Dim query As SQLQuery, text As String = ""
        Dim ids As ArrayList, sID As String, index As Integer

        _parentPrefix = parentPrefix
        text = String.Format("SELECT op.Value FROM t_object o, t_objectproperties op " &
                                "WHERE o.Object_ID = op.Object_ID AND o.Stereotype = '{0}' AND op.Property = 'ID' AND NOT o.Object_ID = {1}", EscapeSql(_elem.Stereotype), _elem.ElementID)
        ' When the parent prefix already carries this type's prefix, only IDs under that parent
        ' count; otherwise any ID containing the type prefix counts.
        If _parentPrefix.Contains(_idPrefix) Then
            text = text & String.Format(" AND op.Value LIKE '%{0}%'", EscapeSql(_parentPrefix))
        Else
            text = text & String.Format(" AND op.Value LIKE '%{0}%'", EscapeSql(_idPrefix))
        End If
        query = New SQLQuery(text)
        If query.IsEmpty Then
            ' With no match, a parent prefix ending in the type prefix gets the number from an
            ' unscoped search appended, with the type prefix removed from that number. Any other
            ' parent prefix, or none, starts at 1 through CreateNewID.
            If _parentPrefix <> "" Then
                If Not (_parentPrefix.EndsWith(_idPrefix)) Then Return CreateNewID()
                Return _parentPrefix & GetNextID("").Replace(_idPrefix, "")
            Else
                Return CreateNewID()
            End If
        End If

        'Find the MAX existing id
        ids = New ArrayList
        For Each node As Xml.XmlNode In query
            ids.Add(GetTargetIDFromIDString(node.InnerText))
        Next
        ids.Sort(New IDComparer)
        ' IDComparer decides the order, and the last entry is taken as the maximum. For example,
        ' FSR-12 with prefix FSR- parses as 12 and gives index 13, while a non-numeric remainder
        ' leaves index at 1.
        sID = ids(ids.Count - 1)
        If sID = "" Then sID = "0"
        index = 1
        If Integer.TryParse(sID.Replace(_idPrefix, ""), 0) Then index = CInt(sID.Replace(_idPrefix, "")) + 1

        If _parentPrefix <> "" Then
            If Not _parentPrefix.Contains(_idPrefix) Then _parentPrefix &= _idPrefix
            Return FormatID(_parentPrefix, index)
        End If
        Return FormatID(_idPrefix, index)
    End Function

    Private Shared Function EscapeSql(ByVal value As String) As String
        If value Is Nothing Then Return ""
        Return value.Replace("'", "''")
    End Function

    Private Function FormatID(ByVal prefix As String, ByVal number As Integer) As String
        ' With AutoID_Length 3, prefix FSR- and number 7 the result is FSR-007; length 0 gives
        ' FSR-7.
        If g_option.AutoID_Length = 0 Then Return prefix & number
        Return prefix & number.ToString(New String("0"c, g_option.AutoID_Length))
    End Function

    Private Function CreateNewID() As String
        ' With parent prefix SG-1. and type prefix FSR-, the first ID becomes SG-1.FSR-1 before
        ' padding.
        If Not (g_option.AutoID_AddParentID) Or _parentPrefix = "" Then Return FormatID(_idPrefix, 1)
        If Not (_parentPrefix.Contains(_idPrefix)) Then _parentPrefix &= _idPrefix
        Return FormatID(_parentPrefix, 1)
    End Function

    Private Function GetParentPrefix() As String
        Dim result As SQLQuery, resultText As String

        If Not (g_option.AutoID_AddParentID) Then Return ""
        result = New SQLQuery(String.Format("SELECT op.Value FROM t_objectproperties op, t_connector c, t_object o " &
                                            "WHERE op.Property = 'ID' AND op.Object_ID = c.End_Object_ID AND " &
                                            "c.Connector_Type = 'Nesting' AND o.Object_Type = 'Requirement' AND o.Object_ID = op.Object_ID AND c.Start_Object_ID = {0}", _elem.ElementID))
        If result.IsEmpty Then Return ""
        If result.ToString = "" Then Return ""
        ' GetValue("Row") reads the first returned row only. For example, parent ID SG-1 with
        ' parent separator . gives SG-1.
        resultText = String.Format("{0}{1}", result.GetValue("Row"), g_option.AutoID_SeparatorOfParent)
        If Not (g_option.AutoID_InheritFromRoot) Then resultText = RemoveGrandParentsID(resultText)

        Return resultText
    End Function

    ''' <summary>
    ''' Reduces a stored ID to type prefix plus number. Text before the first case-insensitive
    ''' prefix match is dropped, and text from the parent separator on is cut. The prefix comes back
    ''' in _idPrefix's case, so with prefix FSR- and separator . the value SG-1.fsr-3 becomes FSR-3.
    ''' </summary>
    Private Function GetTargetIDFromIDString(ByVal text As String) As String
        'The ID of parent
        If _parentPrefix.Contains(_idPrefix) Then text = text.Replace(_parentPrefix, _idPrefix)
        ' The prefix is found in any letter case, as the LIKE in GetNextID matches it.
        text = Replace(text.Substring(text.IndexOf(_idPrefix, StringComparison.OrdinalIgnoreCase)), _idPrefix, "REQID", Compare:=CompareMethod.Text)

        If Not text.Contains(g_option.AutoID_SeparatorOfParent) Then Return text.Replace("REQID", _idPrefix)
        Return Split(text, g_option.AutoID_SeparatorOfParent, -1)(0).Replace("REQID", _idPrefix)
    End Function

    Private Function RemoveGrandParentsID(ByVal currentPrefix As String) As String
        Dim index As Integer, parent As String, parts As String()

        ' Splits on the first character of the parent separator and walks back from the trailing
        ' empty part. Numeric parts and parts equal to the hyphen-free type prefix are kept, and
        ' the walk stops at the first other part. For example, SG-1.FSR-2. for type prefix TSR-
        ' returns FSR-2.
        parts = currentPrefix.Split(CChar(g_option.AutoID_SeparatorOfParent))
        parent = parts(parts.Length - 1)
        For index = parts.Length - 2 To 0 Step -1
            parent = parts(index) & g_option.AutoID_SeparatorOfParent & parent
            Dim id As Integer
            If Integer.TryParse(parts(index), id) Then Continue For
            If parts(index) <> _idPrefix.Replace("-", "") Then Return parent
        Next
        Return parent
    End Function

    ''' <summary>
    ''' Group IDs use the group type's ID, no parent prefix and the same numbering as requirements.
    ''' </summary>
    Public Function GetNextGroupID(ByRef elem As EA.Element, ByVal type As String) As String
        _elem = elem
        _idPrefix = g_option.RequirementGroupTypes(type).ID
        If _idPrefix = "" Then Return ""
        _idPrefix &= g_option.AutoID_SeparatorOfMe
        Return GetNextID("")
    End Function

End Class
End Namespace
