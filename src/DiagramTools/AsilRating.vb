' Models an ASIL rating as two string slots, where undefined stands for no value. The slots are
' loaded from an element's tagged values and written back by SaveTaggedValues. Level and Source
' read the slots according to the element kind. For SR instances, the level sits in the
' classifier's ASIL tag and the source in the instance's own tag. For other elements, a second
' slot (ASIL2) holds the level only once a source has been set. Ratings can also be built from
' text such as ASIL B(C) or from a number, compared through ToNumber and rendered by ToString.
Imports EA
Namespace DiagramTools
''' <summary>
''' ASIL rating of an element, read from and written to its tagged values
''' </summary>
Friend Class AsilRating

#Region "members"
    ''' <summary>
    ''' Tag behind the first slot, which is always the element's own ASIL tag.
    ''' </summary>
    ReadOnly mv_oASILTag As TaggedValue
    ''' <summary>
    ''' Tag behind the second slot: the classifier's ASIL tag for SR instances, otherwise the
    ''' element's ASIL2 tag if it exists.
    ''' </summary>
    ReadOnly mv_oASILTag2 As TaggedValue
    ''' <summary>
    ''' Set only for definition objects, so that SaveTaggedValues can create ASIL2 later.
    ''' </summary>
    ReadOnly mv_oElement As Element
    Dim mv_sASIL As String = "undefined"
    Dim mv_sASIL2 As String = "undefined"

    ''' <summary>
    ''' Selects how Level and Source read the slots. It stays DefinitionObject unless the element
    ''' constructor sees an Object in an instance model.
    ''' </summary>
    Private ReadOnly mv_sType As String = "DefinitionObject"

#End Region

#Region "Constructor"
    Public Sub New()

    End Sub

    Public Sub New(ByRef ac_element As Element, Optional ByVal ac_default As Element = Nothing)
        ' Errors are skipped line by line, so a failed tag lookup leaves its slot undefined.
        On Error Resume Next
        If AppState.Project.IsInstanceModel And ac_element.Type = "Object" Then
            ' Only the exact ElementInstance stereotype uses the element's own tag alone. Every
            ' other Object is treated as an SR instance whose level comes from its classifier.
            If ac_element.Stereotype = "ElementInstance" Then
                mv_sType = "ElementInstance"
                mv_oASILTag = ac_element.TaggedValues.GetByName("ASIL")
            Else
                mv_sType = "SRInstance"

                ' get default definition object
                If ac_default Is Nothing Then ac_default = GetCachedElement(ac_element.ClassifierID)

                mv_oASILTag = ac_element.TaggedValues.GetByName("ASIL")
                mv_oASILTag2 = ac_default.TaggedValues.GetByName("ASIL")
                If mv_oASILTag2 Is Nothing Then
                    mv_oASILTag2 = ac_default.TaggedValues.AddNew("ASIL", "")
                End If
            End If
            ' A missing tag is added with an empty value, which the reads below turn into
            ' undefined, so the first SaveTaggedValues writes undefined into it.
            If mv_oASILTag Is Nothing Then mv_oASILTag = ac_element.TaggedValues.AddNew("ASIL", "")
        Else
            mv_oASILTag = ac_element.TaggedValues.GetByName("ASIL")
            ' A missing "ASIL2" is created by SaveTaggedValues, once a source has moved the level
            ' into the second slot.
            mv_oASILTag2 = ac_element.TaggedValues.GetByName("ASIL2")
            mv_oElement = ac_element

            If mv_oASILTag Is Nothing Then mv_oASILTag = ac_element.TaggedValues.AddNew("ASIL", "")
        End If

        ' read tagged values
        If Not mv_oASILTag Is Nothing Then mv_sASIL = mv_oASILTag.Value
        If Not mv_oASILTag2 Is Nothing Then mv_sASIL2 = mv_oASILTag2.Value

        If mv_sASIL = "" Then mv_sASIL = "undefined"
        If mv_sASIL2 = "" Then mv_sASIL2 = "undefined"
    End Sub


    Public Shared Function OrUndefined(ByVal ac_value As String) As String
        If ac_value = "" Then
            Return "undefined"
        Else
            Return ac_value
        End If
    End Function

    ''' <summary>
    ''' Without a parenthesis, the first argument fills slot one and the second fills slot two, so
    ''' New("ASIL D", "ASIL B") reads as Level ASIL B and Source ASIL D. Text with a parenthesis
    ''' goes to pr_Set instead, and the second argument is ignored.
    ''' </summary>
    Public Sub New(ByVal ac_value As String, Optional ByVal ac_value2 As String = "undefined")
        ac_value = OrUndefined(ac_value)
        ac_value2 = OrUndefined(ac_value2)

        If Not ac_value.Contains("(") Then
            If ac_value = "" Or ac_value = My.Resources.Resources.StringAsilNotDefined Then
                mv_sASIL = "undefined"
            Else
                mv_sASIL = ac_value
            End If
            mv_sASIL2 = ac_value2
        Else
            ' from combined string
            pr_Set(ac_value)
        End If
    End Sub

    ''' <summary>
    ''' Fills only the first slot; for example, 2 gives ASIL B.
    ''' </summary>
    Public Sub New(ByVal ac_value As Integer)
        ' Number input
        mv_sASIL = fc_asiLtoString(ac_value)
    End Sub

#End Region

#Region "public properties"
    ''' <summary>
    ''' Because comparison goes through ToNumber, undefined (-1) ranks below QM (0) and ASIL A (1).
    ''' </summary>
    Public Shared Operator >(
       ac_Asil1 As AsilRating,
       ac_Asil2 As AsilRating) As Boolean
        Return ac_Asil1.ToNumber() > ac_Asil2.ToNumber()
    End Operator

    Public Shared Operator <(
       ac_Asil1 As AsilRating,
       ac_Asil2 As AsilRating) As Boolean
        Return ac_Asil1.ToNumber() < ac_Asil2.ToNumber()
    End Operator

    ''' <summary>
    ''' Level is copied before Source for the same reason as in pr_Set, and an undefined level
    ''' clears both.
    ''' </summary>
    Public Sub CopyFrom(ac_Asil As AsilRating)
        If ac_Asil.Level = "undefined" Then
            Source = "undefined"
            Level = "undefined"
        Else
            Level = ac_Asil.Level
            Source = ac_Asil.Source
        End If

    End Sub

    ''' <summary>
    ''' For SR instances, Level is always slot two. For other kinds it is slot two once that slot
    ''' holds a value, and slot one otherwise. The setter writes the same slot the getter reads.
    ''' </summary>
    Public Property Level As String

        Get
            If mv_sType = "SRInstance" Then Return mv_sASIL2
            If fb_valid(mv_sASIL2) Then Return mv_sASIL2
            Return mv_sASIL
        End Get
        Set(value As String)
            value = OrUndefined(value)

            If mv_sType = "SRInstance" Then
                mv_sASIL2 = value
            Else
                If fb_valid(mv_sASIL2) Then
                    mv_sASIL2 = value
                Else
                    mv_sASIL = value
                End If
            End If
        End Set
    End Property


    Private Function fb_valid(ac_string As String) As Boolean
        ac_string = OrUndefined(ac_string)

        If ac_string.Trim = "" Then Return False
        If ac_string = "undefined" Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Outside SR instances, a source exists only while slot two holds the level; otherwise it
    ''' reads undefined.
    ''' </summary>
    Public Property Source As String

        Get
            If mv_sType = "SRInstance" Then Return mv_sASIL
            If fb_valid(mv_sASIL2) Then Return mv_sASIL
            Return "undefined"
        End Get
        Set(ac_string As String)
            ac_string = OrUndefined(ac_string)
            If ac_string = "" Then ac_string = "undefined"

            ' An ElementInstance never loads slot two from a tag, so a real source is written into
            ' the slot that also holds its level, and undefined is ignored.
            If mv_sType = "ElementInstance" Then
                If ac_string = "undefined" Then Return
                mv_sASIL = ac_string
            Else
                If mv_sType = "SRInstance" Then
                    mv_sASIL = ac_string
                    Return
                End If
                ' Setting undefined moves the level from slot two back into slot one. Setting a
                ' real source first moves the level into slot two if that slot is empty. For
                ' example, slot one ASIL B with Source set to ASIL D gives slot one ASIL D and
                ' slot two ASIL B.
                If ac_string = "undefined" Then
                    If fb_valid(mv_sASIL2) Then
                        mv_sASIL = mv_sASIL2
                        mv_sASIL2 = "undefined"
                    End If
                Else
                    If Not fb_valid(mv_sASIL2) Then mv_sASIL2 = mv_sASIL
                    mv_sASIL = ac_string
                End If
            End If
        End Set
    End Property


    ''' <summary>
    ''' Slot one is read first, so a set source outranks the level here. QM is 0, and other text
    ''' gives the code of its last character minus 64: ASIL B ends in B (66), giving 2. Undefined
    ''' gives -1.
    ''' </summary>
    Public Function ToNumber() As Integer
        Dim ls_Result As String = mv_sASIL
        If mv_sASIL = "undefined" Then ls_Result = mv_sASIL2

        If ls_Result = "undefined" Or ls_Result = "" Then Return -1

        Select Case ls_Result
            Case "QM"
                Return 0
            Case Else
                Return Asc(Right(ls_Result, 1)) - 64
        End Select
    End Function

    ''' <summary>
    ''' Conversion between number and ASILstring
    ''' </summary>
    ''' <param name="ac_asil"></param>
    ''' <returns></returns>
    Private Function fc_asiLtoString(ac_asil As Integer) As String
        ' Inverse of ToNumber: -1 gives undefined, 0 gives QM, and n gives ASIL with letter code
        ' 64+n, so 3 gives ASIL C.
        Select Case ac_asil
            Case Is = -1
                Return "undefined"
            Case Is = 0
                Return "QM"
            Case Else
                Return String.Format("ASIL {0}", Chr(64 + ac_asil))
        End Select
    End Function
#End Region

#Region "Subs"
    Public Overrides Function ToString() As String
        Dim ls_ASIL As String = fs_toString()
        If ls_ASIL = "undefined" Then Return My.Resources.Resources.StringAsilNotDefined
        Return ls_ASIL
    End Function

#End Region

#Region "Functions"

    ''' <summary>
    ''' With both defined the result is Source(Level), for example ASIL D(ASIL B); with only one
    ''' defined, that one alone.
    ''' </summary>
    Private Function fs_toString() As String
        If Source = "undefined" Then
            Return Level
        ElseIf Level = "undefined" Then
            Return Source
        Else
            Return String.Format("{0}({1})", Source, Level)
        End If
    End Function

    ''' <summary>
    ''' Set TV changes; Return True if changes happen
    ''' </summary>
    ''' <returns></returns>
    Public Function SaveTaggedValues() As Boolean
        Dim lb_Changed As Boolean = False

        Try
            ' Without an ASIL tag nothing is saved, so the result is False.
            If mv_oASILTag Is Nothing Then Return False

            If Not mv_oASILTag.Value = mv_sASIL Then
                mv_oASILTag.Value = OrUndefined(mv_sASIL)
                mv_oASILTag.Update()
                lb_Changed = True
            End If


            ' ASIL2 is created through ElementTagHelper only for a definition object whose slot
            ' two holds a value. Its result is combined with the earlier change flag.
            If mv_oASILTag2 Is Nothing And Not mv_oElement Is Nothing And fb_valid(mv_sASIL2) Then
                ' Another rating of the element may have created the tag since this one was read.
                mv_oElement.TaggedValues.Refresh()
                Return ElementTagHelper.SetTaggedValue(mv_oElement, "ASIL2", mv_sASIL2, True) Or lb_Changed
            End If
            If mv_oASILTag2 Is Nothing Then Return lb_Changed

            If Not mv_oASILTag2.Value = mv_sASIL2 Then
                mv_oASILTag2.Value = OrUndefined(mv_sASIL2)
                mv_oASILTag2.Update()
                lb_Changed = True
            End If

            Return lb_Changed
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function SameLevel(ac_equal As AsilRating) As Boolean

        ' Only Level is compared; Source is ignored.
        If Level = ac_equal.Level Then
            Return True
        Else
            Return False
        End If

    End Function

    Private Sub pr_Set(ac_Text As String)
        ac_Text = OrUndefined(ac_Text)
        If ac_Text = "" Or ac_Text = My.Resources.Resources.StringAsilNotDefined Then
            Level = "undefined"
            Return
        End If

        If Not ac_Text.Contains("(") Then
            Level = ac_Text
        Else
            ' Text is in format ASIL B(C) or ASIL B(QM)
            Dim ls_ASILIFO As String
            ' The text inside the parentheses becomes the level: ASIL B(C) gives Level ASIL C and
            ' Source ASIL B, while ASIL B(QM) keeps QM unchanged.
            ls_ASILIFO = ac_Text.Split("("c)(1).Replace(")", "")
            If ls_ASILIFO = "QM" Then
            Else
                ls_ASILIFO = String.Format("ASIL {0}", ls_ASILIFO)
            End If
            ' Level must be set before Source, because the Source setter moves the current level
            ' into slot two. Setting Level after Source would overwrite the source in slot one.
            Level = ls_ASILIFO
            Source = ac_Text.Split("("c)(0)
        End If

    End Sub

#End Region

#Region "Shared Functions"
    Public Shared Function DefaultLabel() As String
        Return My.Resources.Resources.StringAsilList
    End Function

#End Region

End Class
End Namespace
