Namespace DiagramTools
''' <summary>
''' Memorize Id of blocs for optimize research
''' </summary>
Class GuidCache

#Region "Variables"

    Private ReadOnly _guids As Dictionary(Of Integer, String)

#End Region

#Region "Function"

#Region "1) Constructor"

    ''' <summary>
    ''' Create the dictionary
    ''' </summary>

    Public Sub New()
        'creation du dictionnaire
        _guids = New Dictionary(Of Integer, String)
    End Sub

#End Region

#Region "2) Public Functions"

    ''' <summary>
    ''' Add new couple ID/GUID in dictionary
    ''' </summary>
    ''' <param name="as_this">ID of grey box in EA</param>
    ''' <param name="as_value">GUID of grey box in EA</param>

    Public Sub Register(ByVal as_this As Integer, ByVal as_value As String)
        ' The first GUID registered for an ID is kept, and later values are ignored.
        If _guids.ContainsKey(as_this) Then ' the value already exists
            Return
        End If

        _guids.Add(as_this, as_value)
    End Sub

    ''' <summary>
    ''' Try to get GUID with its ID
    ''' </summary>
    ''' <param name="as_this">ID of grey box in EA</param>

    Public Function GetGuid(ByVal as_this As Integer) As String
        ' ID 0 means no element and returns "" without touching the cache or the model.
        If as_this = 0 Then 'no element or value not specified
            Return ""
        End If
        If _guids.ContainsKey(as_this) Then
            Return _guids(as_this)
        End If

        ' On a cache miss the element is read from the model.
        Dim elem As EA.Element = AppState.GetCachedElement(as_this)

        ' An instance maps to the GUID of its classifier block. Instances of other stereotypes, or
        ' without a classifier, are cached as "" so the lookup is not repeated.
        If elem.Type = "Object" Then
            If elem.Stereotype <> "SRInstance" And _
               elem.Stereotype <> "ElementInstance" Then
                _guids.Add(as_this, "")
                Return ""
            End If

            If elem.ClassifierID = 0 Then
                _guids.Add(as_this, "")
                Return ""
            End If

            Dim classifier As EA.Element = AppState.GetCachedElement(elem.ClassifierID)
            _guids.Add(as_this, classifier.ElementGUID)
            Return classifier.ElementGUID
        Else
            ' An FFIEndpoint resolves to its parent's GUID. Only the parent ID is cached, not the
            ' endpoint's own ID.
            If elem.Stereotype = "FFIEndpoint" Then
                Return GetGuid(elem.ParentID)
            Else
                _guids.Add(as_this, elem.ElementGUID)

                Return elem.ElementGUID
            End If
        End If
    End Function

    ''' <summary>
    ''' Try to get ID with its GUID
    ''' </summary>
    ''' <param name="as_this">GUID of grey box in EA</param>

    Public Function FindId(ByVal as_this As String) As Integer
        If as_this = "" Then
            Return -1
        End If

        ' This is a linear reverse lookup. Several IDs can share a GUID, and the first one met in
        ' enumeration order is returned.
        If Not _guids.ContainsValue(as_this) Then
            Return -1
        End If

        For Each Id As Integer In _guids.Keys
            If _guids(Id) = as_this Then
                Return Id
            End If
        Next

        Return -1
    End Function

#End Region

#End Region

End Class
End Namespace
