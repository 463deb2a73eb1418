Namespace MELLANEX
''' <summary>
''' Represents an ASIL risk level used in safety analysis
''' </summary>
''' <remarks>The original string for ASIL could also be a combined string in the form 'ASIL D(B)', showing the
''' initial risk classification and the decomposition
''' The decomposition is the reduction of safety integrity level for a sub element
''' </remarks>
Friend Class ASIL

    ''' <summary>
    ''' Initializes a new empty ASIL instance 
    ''' </summary>
    Public Sub New()
        _type = "DefinitionObject"
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the ASIL class based on an existing element
    ''' </summary>
    ''' <param name="elem"></param>
    ''' <param name="definition"></param>
    Public Sub New(ByRef elem As EA.Element, Optional ByVal definition As EA.Element = Nothing)
        _type = "DefinitionObject"
        ' Any failing automation call is skipped and the following steps still run, so fields not
        ' reached keep their "undefined" defaults.
        On Error Resume Next
        If g_option.UseInstance And elem.Type = "Object" Then
            If elem.Stereotype = "ElementInstance" Then
                _type = "ElementInstance"
                _asil1Tag = elem.TaggedValues.GetByName("ASIL")
            Else
                ' For a requirement instance, the instance's own ASIL tag holds the decomposed
                ' level and the classifier's ASIL tag holds the original level.
                _type = "SRInstance"
                If definition Is Nothing Then definition = MyGetElementByID(elem.ClassifierID)
                _asil1Tag = elem.TaggedValues.GetByName("ASIL")
                _asil2Tag = definition.TaggedValues.GetByName("ASIL")
                ' A missing tag is created on the classifier so the original level has somewhere
                ' to be written by Update.
                If _asil2Tag Is Nothing Then _asil2Tag = definition.TaggedValues.AddNew("ASIL", "")
            End If
            If _asil1Tag Is Nothing Then _asil1Tag = elem.TaggedValues.AddNew("ASIL", "")
        Else
            _asil1Tag = elem.TaggedValues.GetByName("ASIL")
            ' Plain elements keep the second level in a separate ASIL2 tag, which is never created
            ' here; without it Update writes only the ASIL tag.
            _asil2Tag = elem.TaggedValues.GetByName("ASIL2")
            If _asil1Tag Is Nothing Then _asil1Tag = elem.TaggedValues.AddNew("ASIL", "")
        End If
        If _asil1Tag IsNot Nothing Then
            _asil1 = _asil1Tag.Value
        End If
        If _asil2Tag IsNot Nothing Then
            _asil2 = _asil2Tag.Value
        End If
        ' Empty tag values become "undefined", so every later check tests one marker instead of
        ' two.
        If _asil1 = "" Then _asil1 = "undefined"
        If _asil2 = "" Then _asil2 = "undefined"
    End Sub

    Private _asil1 As String = "undefined"
    Private ReadOnly _asil1Tag As EA.TaggedValue
    Private _asil2 As String = "undefined"
    Private ReadOnly _asil2Tag As EA.TaggedValue
    Private ReadOnly _type As String


    Public Shared Function EnsureASILText(originalText As String) As String
        If originalText = "" Then Return "undefined"
        Return originalText
    End Function

    ''' <summary>
    ''' Initializes a new ASIL instance with specific values
    ''' </summary>
    ''' <param name="asil1">the original asil or a combined string of the original and decomposited asil</param>
    ''' <param name="asil2">the decomposited asil value</param>
    Public Sub New(ByVal asil1 As String, Optional ByVal asil2 As String = "undefined")
        _type = "DefinitionObject"
        asil1 = EnsureASILText(asil1)
        asil2 = EnsureASILText(asil2)
        If Not asil1.Contains("(") Then
            If asil1 = "" OrElse asil1 = My.Resources.STRING_ASIL_NOTDEFINED Then
                _asil1 = "undefined"
            Else
                _asil1 = asil1
            End If
            _asil2 = asil2
        Else
            SetASILFromCombinedString(asil1)
        End If
    End Sub

    ''' <summary>
    ''' Example: 0 gives "QM", -1 gives "undefined", 2 gives "ASIL B".
    ''' </summary>
    Public Sub New(ByVal asilNumber As Integer)
        _type = "DefinitionObject"
        _asil1 = ToStringFromInteger(asilNumber)
    End Sub

    ''' <summary>
    ''' compares two ASIL instances
    ''' </summary>
    ''' <param name="firstASIL"></param>
    ''' <param name="secondASIL"></param>
    ''' <returns></returns>
    Public Shared Operator >(firstASIL As ASIL, secondASIL As ASIL) As Boolean
        ' The comparison uses ToInteger, so an undefined level (-1) ranks below QM (0).
        Return firstASIL.ToInteger > secondASIL.ToInteger
    End Operator

    ''' <summary>
    ''' compares two ASIL instances
    ''' </summary>
    ''' <param name="firstASIL"></param>
    ''' <param name="secondASIL"></param>
    ''' <returns></returns>
    Public Shared Operator <(firstASIL As ASIL, secondASIL As ASIL) As Boolean
        Return firstASIL.ToInteger < secondASIL.ToInteger
    End Operator

    Public Sub SetASILFrom(ByVal fromASIL As ASIL)
        ' An undefined original clears both levels, so a decomposition is never copied without its
        ' original.
        If fromASIL.OriginalASIL = "undefined" Then
            DecompositionedASIL = "undefined"
            OriginalASIL = "undefined"
        Else
            OriginalASIL = fromASIL.OriginalASIL
            DecompositionedASIL = fromASIL.DecompositionedASIL
        End If
    End Sub

    ''' <summary>
    ''' Gets or sets the original ASIL value
    ''' </summary>
    Public Property OriginalASIL As String
        Get
            If _type = "SRInstance" Then
                Return _asil2
            Else
                ' Without decomposition the original sits in _asil1; once decomposed it moves to
                ' _asil2 and _asil1 holds the decomposed level.
                If IsValidValue(_asil2) Then
                    Return _asil2
                End If
                Return _asil1
            End If
        End Get
        Set(ByVal value As String)
            value = EnsureASILText(value)
            If _type = "SRInstance" Then
                _asil2 = value
            Else
                ' The setter writes to the same slot the getter reads, so the current
                ' decomposition state is kept.
                If IsValidValue(_asil2) Then
                    _asil2 = value
                Else
                    _asil1 = value
                End If
            End If
        End Set
    End Property

    Private Function IsValidValue(asilString As String) As Boolean
        asilString = EnsureASILText(asilString)
        If asilString.Trim = "" OrElse asilString = "undefined" Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Gets or sets the decomposited ASIL value
    ''' </summary>
    Public Property DecompositionedASIL As String
        Get
            If _type = "SRInstance" Then
                Return _asil1
            Else
                If IsValidValue(_asil2) Then
                    Return _asil1
                End If
                Return "undefined"
            End If
        End Get
        Set(ByVal value As String)
            value = EnsureASILText(value)
            If value = "" Then value = "undefined"
            If _type = "ElementInstance" Then
                ' Clearing is ignored for element instances, so the stored instance value is never
                ' overwritten with "undefined".
                If value = "undefined" Then Exit Property
                _asil1 = value
            ElseIf _type = "SRInstance" Then
                _asil1 = value
            Else
                If value = "undefined" Then
                    ' Removing the decomposition moves the original back from _asil2 into _asil1,
                    ' for example "ASIL B" over "ASIL D" becomes just "ASIL D".
                    If IsValidValue(_asil2) Then
                        _asil1 = _asil2
                        _asil2 = "undefined"
                    End If
                Else
                    If Not IsValidValue(_asil2) Then
                        ' On first decomposition the current level moves to _asil2 as the original
                        ' before _asil1 takes the new value.
                        _asil2 = _asil1
                    End If
                    _asil1 = value
                End If
            End If
        End Set
    End Property

    Public Function ToInteger() As Integer
        ' The decomposed level is preferred for ranking; _asil2 is used only when _asil1 is
        ' undefined.
        Dim asilValueForCompare As String = _asil1
        If _asil1 = "undefined" Then asilValueForCompare = _asil2
        If Not asilValueForCompare = "undefined" AndAlso Not asilValueForCompare = "" Then
            Select Case asilValueForCompare
                Case "QM"
                    Return 0
                Case Else
                    ' The last letter gives the rank: "ASIL D" yields Asc("D") - 64 = 4.
                    Return Asc(Right(asilValueForCompare, 1)) - 64
            End Select
        Else
            Return -1
        End If
    End Function

    Private Function ToStringFromInteger(value As Integer) As String
        Select Case value
            Case -1
                Return "undefined"
            Case 0
                Return "QM"
            Case Else
                Return $"ASIL {Chr(64 + value)}"
        End Select
    End Function

    Public Overrides Function ToString() As String
        Dim resultString As String = GetCombinedASILString()
        If resultString = "undefined" Then Return My.Resources.STRING_ASIL_NOTDEFINED
        Return resultString
    End Function

    Private Function GetCombinedASILString() As String
        If DecompositionedASIL = "undefined" Then Return OriginalASIL
        If OriginalASIL = "undefined" Then Return DecompositionedASIL
        ' Example: decomposed "ASIL B" with original "ASIL D" gives "ASIL B(ASIL D)".
        Return $"{DecompositionedASIL}({OriginalASIL})"
    End Function

    ''' <summary>
    ''' writes the element ASIL tags with changed values
    ''' </summary>
    ''' <returns>whether something was written for tags or not</returns>
    Public Function Update() As Boolean
        Try
            Dim modified As Boolean = False
            If _asil1Tag Is Nothing Then Return False
            ' Tags whose text already matches, an empty tag counting as "undefined", are not
            ' rewritten, so the result reports only real changes.
            If EnsureASILText(_asil1Tag.Value) <> _asil1 Then
                _asil1Tag.Value = EnsureASILText(_asil1)
                _asil1Tag.Update
                modified = True
            End If
            If _asil2Tag Is Nothing Then Return modified
            If EnsureASILText(_asil2Tag.Value) <> _asil2 Then
                _asil2Tag.Value = EnsureASILText(_asil2)
                _asil2Tag.Update
                modified = True
            End If
            Return modified
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function IsSameASIL(targetASIL As ASIL) As Boolean
        ' Only the original levels are compared; the decomposed levels are ignored.
        If OriginalASIL = targetASIL.OriginalASIL Then Return True
        Return False
    End Function

    Private Sub SetASILFromCombinedString(asilString As String)
        asilString = EnsureASILText(asilString)
        If asilString = "" OrElse asilString = My.Resources.STRING_ASIL_NOTDEFINED Then
            OriginalASIL = "undefined"
            Exit Sub
        End If
        If Not asilString.Contains("(") Then
            OriginalASIL = asilString
            Exit Sub
        End If
        ' Example: "ASIL B(D)" sets the original to "ASIL D" and the decomposed level to "ASIL B".
        Dim assignedOriginString As String = asilString.Split("("c)(1).Replace(")", "")
        If assignedOriginString <> "QM" Then
            assignedOriginString = $"ASIL {assignedOriginString}"
        End If
        ' The original must be set before the decomposed level, because setting the decomposition
        ' moves the current _asil1 value into _asil2.
        OriginalASIL = assignedOriginString
        DecompositionedASIL = asilString.Split("("c)(0)
    End Sub

    Public Shared Function GetASILList() As String
        Return My.Resources.STRING_ASILLIST
    End Function

End Class
End Namespace
