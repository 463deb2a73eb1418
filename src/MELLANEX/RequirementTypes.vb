' Keeps two lookup tables for the model code. RequirementTypes parses a '#'-separated definition
' string into RequirementType entries keyed by stereotype. It maps between stereotypes and display
' names and writes the table back out with ToString, using the same stereotype:name=color=id#
' layout that UpdateDefinition reads. UUIDList caches element-ID-to-GUID answers from the EA model
' so repeated lookups skip the model. It answers reverse lookups only from what is already cached,
' so GetUUID must have run for an element before GetElementIDFromUUID can find it.
Imports MELLANEX
Imports VB = Microsoft.VisualBasic
Imports System.Drawing

Namespace MELLANEX

#Region "RequirementType"

Friend Class RequirementTypes
    ' Requirement type will be defined in Symbolgy definition file, so the definition is
    ' flexible. One project, there could be two or more requirement types.
    Private ReadOnly _requirementTypes As Dictionary(Of String, RequirementType)

    Default Public Property Item(index As String) As RequirementType
        Get
            ' An unknown stereotype gives Nothing rather than an exception, while the setter below
            ' adds or replaces without any such check.
            If _requirementTypes.ContainsKey(index) = False Then Return Nothing
            Return _requirementTypes.Item(index)
        End Get
        Set(value As RequirementType)
            _requirementTypes.Item(index) = value
        End Set
    End Property

    Public Sub New(definitionText As String)
        _requirementTypes = New Dictionary(Of String, RequirementType)

        ' Nothing leaves the table empty, while a blank or whitespace string loads the built-in
        ' default definition from resources instead.
        If definitionText Is Nothing Then Exit Sub
        If definitionText.Trim() = "" Then
            definitionText = My.Resources.STRING_DEFAULT_REQTYPE
        End If
        UpdateDefinition(definitionText)
    End Sub

    Public Overrides Function ToString() As String
        Dim definitionText = ""
        For Each stereotype As String In _requirementTypes.Keys
            Dim reqType = _requirementTypes(stereotype)
            definitionText += $"{stereotype}:{reqType.DisplayName}={reqType.Color}={reqType.ID}#"
        Next
        Return definitionText
    End Function

    Public Sub UpdateDefinition(definitionText As String)
        ' Each call replaces the whole table, so types missing from the new text are dropped.
        _requirementTypes.Clear()
        Dim converter As New ColorConverter
        For Each typeDefinition As String In definitionText.Split("#"c)
            ' Entries lacking '=' or ':' are skipped, which also drops the empty piece left after
            ' the trailing '#'.
            If typeDefinition.Trim() = "" Or typeDefinition.Contains("=") = False Or typeDefinition.Contains(":") = False Then Continue For
            ' Example: 'SR:Safety Req=255,0,0=SR-' splits into SR:Safety Req, 255,0,0 and SR-,
            ' giving stereotype SR, display name Safety Req, color 255,0,0 and ID SR-; only the
            ' text between the first and second ':' becomes the display name.
            Dim settings As String() = typeDefinition.Trim().Split("="c)
            Dim stereotype As String = settings(0).Split(":"c)(0)
            Dim reqType As RequirementType = New RequirementType(stereotype)
            reqType.DisplayName = settings(0).Split(":"c)(1)
            ' An empty color field, as in 'SR:Req==X', falls back to the color the default
            ' definition gives that stereotype.
            If settings(1).Trim().Length = 0 Then
                reqType.Color.SetFromString(GetDefaultColor(stereotype))
            Else
                reqType.Color.SetFromString(settings(1))
            End If
            If settings.Length > 2 Then reqType.ID = settings(2)
            ' Add throws if the same stereotype appears twice in one definition text.
            _requirementTypes.Add(stereotype, reqType)
        Next
    End Sub

    Private Function GetDefaultColor(typeName As String) As String
        ' Looks the stereotype up in the resource default definition; a stereotype absent there
        ' gets white, 255,255,255.
        Dim defValues = My.Resources.STRING_DEFAULT_REQTYPE.Split("#"c)
        For Each line As String In defValues
            Dim settings As String() = line.Trim().Split("="c)
            Dim stereotype = settings(0).Split(":"c)(0)
            If stereotype <> typeName Then Continue For
            Return settings(1)
        Next
        Return "255,255,255"
    End Function

    ''' <summary>
    ''' The result ends with a separator, so two types give 'A;B;'.
    ''' </summary>
    Public Function GetDisplayTypeNames() As String
        Dim typeNames As String = ""
        For Each key As String In _requirementTypes.Keys
            typeNames &= $"{_requirementTypes(key).DisplayName};"
        Next
        Return typeNames
    End Function

    Public Function GetStereotypes() As String
        Dim typeNames As String = ""
        For Each stereotype As String In _requirementTypes.Keys
            typeNames &= $"{stereotype};"
        Next
        Return typeNames
    End Function

    Public Function GetDisplayName(name As String) As String
        ' NFSR is always shown with the resource constraint label, even when it has its own entry;
        ' unknown names pass through unchanged.
        If name = "NFSR" Then Return My.Resources.TYPE_CONSTRAINT
        If _requirementTypes.ContainsKey(name) = False Then Return name
        Return _requirementTypes(name).DisplayName
    End Function

    Public Function GetStereotype(displayName As String) As String
        ' Inverse of GetDisplayName: returns the first stereotype whose display name matches, or
        ' the input itself when none does.
        If displayName = My.Resources.TYPE_CONSTRAINT Then Return "NFSR"
        For Each key As String In _requirementTypes.Keys
            If _requirementTypes(key).DisplayName = displayName Then Return key
        Next
        Return displayName
    End Function

    Public Function ContainsKey(name As String) As Boolean
        Return _requirementTypes.ContainsKey(name)
    End Function

    Public Sub AddItem(name As String)
        ' Existing names are left untouched, so adding never resets a configured type.
        If _requirementTypes.ContainsKey(name) Then Exit Sub
        Dim reqType As RequirementType = New RequirementType(name)
        _requirementTypes.Add(name, reqType)
    End Sub

    Public Sub DeleteItem(name As String)
        If _requirementTypes.ContainsKey(name) = False Then Exit Sub
        _requirementTypes.Remove(name)
    End Sub

    Public Sub UpdateItem(name As String, displayName As String, color As System.Drawing.Color, id As String)
        ' Unknown names are ignored; AddItem must create the entry first.
        If _requirementTypes.ContainsKey(name) = False Then Exit Sub
        Dim reqType As RequirementType = _requirementTypes(name)
        reqType.DisplayName = displayName
        reqType.Color = color
        reqType.ID = id
    End Sub

End Class

#End Region

Friend Class UUIDList

    ''' <summary>
    ''' Element ID to GUID cache; an empty string is cached for elements that have no usable GUID,
    ''' so the model is asked only once for them.
    ''' </summary>
    Private ReadOnly _uuidList As Dictionary(Of Integer, String)

    Public Sub New()
        _uuidList = New Dictionary(Of Integer, String)
    End Sub

    Public Sub Add(elementID As Integer, uuid As String)
        If _uuidList.ContainsKey(elementID) Then Exit Sub
        _uuidList.Add(elementID, uuid)
    End Sub

    Public Function GetUUID(elementID As Integer) As String
        ' An Integer compared with Nothing tests for 0, so element ID 0 returns an empty string
        ' without touching the model.
        If elementID = Nothing Then Return ""
        If _uuidList.ContainsKey(elementID) Then Return _uuidList.Item(elementID)

        Dim element As EA.Element = MyGetElementByID(elementID)
        If element.Type <> "Object" Then
            ' FFIEndpoint elements take their parent's UUID, and the result is cached under the
            ' parent ID, not this one.
            If element.Stereotype = "FFIEndpoint" Then
                Return GetUUID(element.ParentID)
            Else
                _uuidList.Add(elementID, element.ElementGUID)
                Return element.ElementGUID
            End If
        Else
            ' Object elements other than SRInstance and ElementInstance map to an empty string.
            If element.Stereotype <> "SRInstance" And element.Stereotype <> "ElementInstance" Then
                _uuidList.Add(elementID, "")
                Return ""
            Else
                If element.ClassifierID = Nothing Then
                    _uuidList.Add(elementID, "")
                    Return ""
                End If

                ' Instances report their classifier's GUID, so every instance of one definition
                ' shares the same UUID.
                Dim baseElement As EA.Element = MyGetElementByID(element.ClassifierID)
                _uuidList.Add(elementID, baseElement.ElementGUID)
                Return baseElement.ElementGUID
            End If
        End If
    End Function

    Public Function GetElementIDFromUUID(uuid As String) As Integer
        ' Returns -1 for empty or uncached UUIDs, so cached empty entries are never matched.
        If uuid = "" Then Return -1
        If _uuidList.ContainsValue(uuid) = False Then Return -1

        ' When several IDs share a GUID, the first in enumeration order wins, which may be an
        ' instance rather than its classifier.
        For Each elementID As Integer In _uuidList.Keys
            If _uuidList(elementID) = uuid Then Return elementID
        Next
        Return -1
    End Function

End Class

End Namespace
