Namespace DiagramTools
''' <summary>
''' Manage the defined colors list for blocks type.
''' Container of ColorEntry
''' </summary>
Class ColorScheme

#Region "Variables"

    Private ReadOnly _entries As Dictionary(Of String, ColorEntry)

#End Region

#Region "Function"

#Region "1) Constructor"

    ''' <summary>
    ''' Create the list by parsing the given string
    ''' </summary>
    ''' <param name="as_this">String defining the list</param>

    Public Sub New(ByVal as_this As String)
        _entries = New Dictionary(Of String, ColorEntry)

        ' Nothing leaves the scheme empty, while a blank string loads the default types from
        ' resources.
        If as_this Is Nothing Then
            Return
        End If

        'adding default values
        If as_this.Trim = "" Then
            as_this = My.Resources.StringDefaultReqType
        End If

        ParseDefinition(as_this)
    End Sub

#End Region

#Region "2) Public Functions"

    ''' <summary>
    ''' return the block's color definition corresponding to the type
    ''' </summary>
    Default Public Property Item(ByVal as_this As String) As ColorEntry
        Get
            ' Unknown types return Nothing. The setter adds or replaces the entry.
            If Not _entries.ContainsKey(as_this) Then
                Return Nothing
            Else
                Return _entries(as_this)
            End If
        End Get
        Set(ByVal value As ColorEntry)
            _entries(as_this) = value
        End Set
    End Property

    ''' <summary>
    ''' String representing the color types list
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim strlist As String = ""
        For Each Type As String In _entries.Keys
            Dim stDef As ColorEntry = _entries(Type)
            ' Writes the format ParseDefinition reads. The colour goes through ColorValue.ToString,
            ' so its components are comma separated.
            strlist += String.Format("{0}:{1}={2}={3}#", Type, stDef.DisplayName, stDef.Color, stDef.IdPrefix)
        Next

        Return strlist
    End Function

    ''' <summary>
    ''' Modify the list with the new string
    ''' </summary>

    Public Sub ParseDefinition(ByVal as_this As String)
        ' Entries are separated by "#" and each reads "Key:DisplayName=Color=IdPrefix", e.g.
        ' "SR:Safety=255,0,0=Label#". Pieces lacking "=" or ":" are skipped.
        _entries.Clear()

        Dim col As New ColorConverter

        For Each buf As String In as_this.Split("#"c)
            If buf.Trim = "" Or Not buf.Contains("=") Or Not buf.Contains(":") Then
                Continue For
            End If
            ' Colours use commas, not "=", so the split gives the key part, the colour and an
            ' optional display name. Text after a third "=" is ignored.
            Dim tab() As String = buf.Trim().Split("="c)

            'the key
            Dim key As String = tab(0).Split(":"c)(0)
            Dim entry As New ColorEntry(key)
            entry.DisplayName = tab(0).Split(":"c)(1)

            'the color, if empty, took the existing color
            If tab(1).Trim.Length = 0 Then
                entry.Color.Parse(GetDefaultColor(key))
            Else
                entry.Color.Parse(tab(1))
            End If

            If tab.Length > 2 Then
                entry.IdPrefix = tab(2)
            End If

            ' A key repeated in the string makes Add throw, and the entries parsed so far stay in
            ' place.
            _entries.Add(key, entry)
        Next
    End Sub

    ''' <summary>
    ''' return the default color for the block type
    ''' </summary>

    Private Function GetDefaultColor(ByVal as_this As String) As String
        ' Get the default colors
        Dim tab() As String = My.Resources.StringDefaultReqType.Split("#"c)

        For Each buf As String In tab
            ' Each default entry must contain "=", or indexing tabbuf(1) throws.
            Dim tabbuf() As String = buf.Trim.Split("="c)
            Dim key As String = tabbuf(0).Split(":"c)(0)

            If key = as_this Then
                Return tabbuf(1)
            End If
        Next
        ' White is the fallback when the resource has no entry for the type.
        Return "255,255,255"
    End Function

    ''' <summary>
    ''' Return the different types sort by it representation in string
    ''' </summary>

    Public Function GetDisplayNames() As String
        Dim strBuf As String = ""
        For Each key As String In _entries.Keys
            Dim buf As ColorEntry = _entries(key)
            ' Names are listed in dictionary enumeration order, each followed by ";", including
            ' the last.
            strBuf += String.Format("{0};", buf.DisplayName)
        Next

        Return strBuf
    End Function

    ''' <summary>
    ''' Return the different types
    ''' </summary>

    Public Function GetKeys() As String
        Dim strBuf As String = ""
        For Each key As String In _entries.Keys
            strBuf += String.Format("{0};", key)
        Next

        Return strBuf
    End Function

    ''' <summary>
    ''' Return the types that may not be created directly on a modelling diagram
    ''' </summary>

    Public Function GetNewElementRestrictionsList() As List(Of String)
        ' These are placed by dropping from the tree, which makes an instance. NFSR is left out,
        ' because a new NFSR is turned into an instance after it is placed.
        Dim keys As New List(Of String)(_entries.Keys)
        keys.Remove("NFSR")
        Return keys
    End Function

    ''' <summary>
    ''' Return the block name fromm it block type
    ''' </summary>

    Public Function ToDisplayValue(ByVal as_this As String) As String
        ' "NFSR" always shows the TypeConstraint resource text, even when the scheme holds an
        ' entry for it. Unknown types are shown unchanged.
        If as_this = "NFSR" Then
            Return My.Resources.TypeConstraint
        Else
            If Not _entries.ContainsKey(as_this) Then
                Return as_this
            Else
                Return _entries(as_this).DisplayName
            End If
        End If
    End Function

    ''' <summary>
    ''' Return the block type fromm it block name
    ''' </summary>

    Public Function ToKey(ByVal as_this As String) As String
        ' This is the inverse of ToDisplayValue. The first entry with a matching DisplayName wins,
        ' and unmatched names are returned unchanged.
        If as_this = My.Resources.TypeConstraint Then
            Return "NFSR"
        Else
            For Each key As String In _entries.Keys
                If _entries(key).DisplayName = as_this Then
                    Return key
                End If
            Next
            Return as_this
        End If
    End Function

    ''' <summary>
    ''' Indicate if the block already has a colour definition 
    ''' </summary>

    Public Function ContainsKey(ByVal as_this As String) As Boolean
        Return _entries.ContainsKey(as_this)
    End Function

    ''' <summary>
    ''' Add a new type of color definition for the blocks
    ''' </summary>
    ''' <param name="as_this">Block type</param>

    Public Sub AddKey(ByVal as_this As String)
        If _entries.ContainsKey(as_this) Then
            Return
        End If

        ' A new type starts with Color.Empty and no names, so its DisplayName falls back to the
        ' key.
        Dim entry As New ColorEntry(as_this)
        _entries.Add(as_this, entry)

    End Sub

    ''' <summary>
    ''' Remove the type of blocks color group
    ''' </summary>
    ''' <param name="as_this">type of blocks</param>

    Public Sub RemoveKey(ByVal as_this As String)
        If Not _entries.ContainsKey(as_this) Then
            Return
        End If

        _entries.Remove(as_this)

    End Sub

    ''' <summary>
    ''' Modify the type of blocks color group
    ''' </summary>

    Public Sub UpdateEntry(ByVal as_this As String, ByVal as_name As String, _
                         ByVal as_color As Color, ByVal as_idPrefix As String)
        If Not _entries.ContainsKey(as_this) Then
            Return
        End If

        ' ColorEntry is a class, so changing it in place also updates references already handed
        ' out by Item.
        Dim entry As ColorEntry = _entries(as_this)
        entry.DisplayName = as_name
        entry.Color = as_color
        entry.IdPrefix = as_idPrefix

    End Sub

#End Region

#End Region

End Class
End Namespace
