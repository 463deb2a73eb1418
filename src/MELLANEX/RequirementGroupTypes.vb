' Keeps requirement group types in a dictionary keyed by display name, built from and written back
' to a '#'-separated definition string. The constructor falls back to a resource default for blank
' text. The editing methods silently ignore names that are absent or already present.
Namespace MELLANEX
''' <summary>
''' Serialized form is "name=colour=ID#" per group. ToString and UpdateDefinition must keep the same
''' layout.
''' </summary>
Friend Class RequirementGroupTypes
    Sub New(ByVal definitionText As String)
        If definitionText.Trim = "" Then definitionText = My.Resources.STRING_DEFAULT_REQGROUP
        UpdateDefinition(definitionText)
    End Sub

    Public Overrides Function ToString() As String
        Dim res As String = ""
        For Each groupdef As RequirementGroupType In _groups.Values
            res += String.Format("{0}={1}={2}#", groupdef.DisplayName, groupdef.Color, groupdef.ID)
        Next
        Return res
    End Function

    ''' <summary>
    ''' Replaces all groups. Each non-blank entry containing '=' is split into name, colour and ID;
    ''' for example, 'Hw=&lt;colour&gt;=H1' gives key 'Hw' with ID 'H1'. An entry with only one '='
    ''' has no third part and raises an error, and a repeated name makes Add throw.
    ''' </summary>
    Public Sub UpdateDefinition(ByVal definitionText As String)
        _groups.Clear()
        Dim definitions As String() = definitionText.Split("#"c)
        For Each defstr In definitions
            If defstr.Trim = "" Or Not defstr.Contains("=") Then Continue For
            Dim def As String() = defstr.Trim.Split("="c)
            Dim name = def(0)
            Dim groupType As New RequirementGroupType(name)

            groupType.Color.SetFromString(def(1))
            groupType.ID = def(2)

            _groups.Add(name, groupType)
        Next
    End Sub

    ''' <summary>
    ''' Each name is followed by ';', for example 'A;B;'. The result is empty when there are no
    ''' groups.
    ''' </summary>
    Public Function GetDisplayNames() As String
        Dim res As String = ""
        For Each group In _groups.Keys
            res += String.Format("{0};", group)
        Next
        Return res
    End Function
    Public Function ContainsKey(ByVal name As String) As Boolean
        Return _groups.ContainsKey(name)
    End Function
    Public Sub AddItem(ByVal name As String)
        If _groups.ContainsKey(name) Then Return
        Dim groupType As New RequirementGroupType(name)
        _groups.Add(name, groupType)
    End Sub
    Public Sub DeleteItem(ByVal name As String)
        If Not _groups.ContainsKey(name) Then Return
        _groups.Remove(name)
    End Sub
    Public Sub UpdateItem(ByVal name As String, ByVal color As Color, ByVal id As String)
        If Not _groups.ContainsKey(name) Then Return
        Dim groupType = _groups.Item(name)
        groupType.Color = color
        groupType.ID = id
    End Sub

    Private ReadOnly _groups As New Dictionary(Of String, RequirementGroupType)
    ''' <summary>
    ''' An empty index reads Nothing and ignores writes. For any other key, a missing key throws on
    ''' read, while a write adds or replaces the entry.
    ''' </summary>
    Default Public Property Item(ByVal index As String) As RequirementGroupType
        Get
            If index = "" Then Return Nothing
            Return _groups.Item(index)
        End Get
        Set(ByVal value As RequirementGroupType)
            If index = "" Then Return
            _groups.Item(index) = value
        End Set
    End Property
End Class
End Namespace
