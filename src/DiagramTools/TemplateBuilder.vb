' Builds the MDG technology text as a string from resource templates and the stored SR type
' settings. BuildTemplate walks each type key: BuildProfileEntry adds a profile block, a Tag
' element is collected, and BuildAdditionalAssociations collects CSV-like rows. The collected
' pieces and the display checkboxes are then substituted into placeholders. If no usable type is
' found, the setting is reset and the build starts again.
Namespace DiagramTools
Friend Class TemplateBuilder
    Public Shared Function BuildTemplate() As String
        ' Reload first so values saved by an earlier recursive pass are the ones read below.
        My.Settings.Reload()
        Dim technology As String = My.Resources.MellanexTechnology
        Dim tagItems, additionalAssociations As String
        tagItems = ""
        additionalAssociations = ""
        Dim Types As New ColorScheme(My.Settings.SRTypes)
        Dim typeKeys() As String = Types.GetKeys.Split(";"c)
        For i As Integer = 0 To typeKeys.Length - 1
            Dim typeKey As String = typeKeys(i)
            ' Split on ";" yields empty entries for trailing or doubled separators, e.g. "A;B;"
            ' gives "A", "B", "", so blanks are skipped. NFSR is also skipped and gets no profile,
            ' tag or association rows.
            If typeKey.Trim.Length = 0 Then Continue For
            If typeKey = "NFSR" Then Continue For
            technology &= BuildProfileEntry(typeKey, Types(typeKey).Color.ToBgr())
            tagItems &= $"<Tag name='MELLANEX::{typeKey}(UML::Requirement)' type='' description='' unit='' values='' default='{Types.ToDisplayValue(typeKey)}'/>"
            additionalAssociations &= BuildAdditionalAssociations(Types, typeKey)
        Next
        ' tagItems stays empty only when every key was blank or NFSR. In that case the setting is
        ' cleared and saved before the recursive call.
        If tagItems.Length = 0 Then
            'Einstellung ist verkorkst, Typen unbrauchbar
            'Alle Typen werden entfernt und dann generiert
            My.Settings.SRTypes = ""
            My.Settings.Save()
            Return BuildTemplate()
        Else
            ' The comma run is the literal placeholder in the second resource. If it is absent,
            ' Replace leaves the text unchanged and the association rows are dropped.
            technology &= My.Resources.MellanexTechnology2.Replace("(Additional),,,,,,,,,,,,,,,,,,,,,,", additionalAssociations)
            technology = technology.Replace("<RequirementTypeItems/>", tagItems)
            technology = technology.Replace("STRING_SHOWID", My.Resources.StringShowId)
            technology = technology.Replace("STRING_SHOWTYPE", My.Resources.StringShowType)
            technology = technology.Replace("STRING_SHOWDESCRIPTION", My.Resources.StringShowDescription)
            technology = technology.Replace("$ShowReqID", BoolToFlag(My.Settings.ShowReqID))
            technology = technology.Replace("$ShowReqType", BoolToFlag(My.Settings.ShowReqType))
            technology = technology.Replace("$ShowReqDescription", BoolToFlag(My.Settings.ShowReqDescription))
            Return technology
        End If
    End Function
    ''' <summary>
    ''' The checkbox flag is "1" for True and an empty string for False.
    ''' </summary>
    Public Shared Function BoolToFlag(ByVal isChecked As Boolean) As String
        'Ergibt einen Wert für eine Checkbox bei MDG Technology Integration
        If isChecked Then Return "1"
        Return ""
    End Function
    ''' <summary>
    ''' Starts from the generic SR resource and switches to a dedicated one only for the five
    ''' built-in keys. The color arrives already in BGR order and is written as decimal text.
    ''' </summary>
    Private Shared Function BuildProfileEntry(ByVal typeKey As String, ByVal Farbe As Integer) As String
        Dim profile As String = My.Resources.MellanexTechnologySr
        Select Case typeKey
            Case "SG"
                profile = My.Resources.ProfileSg
            Case "FSR"
                profile = My.Resources.ProfileFsr
            Case "TSR"
                profile = My.Resources.ProfileTsr
            Case "SSR"
                profile = My.Resources.ProfileSwsr
            Case "HSR"
                profile = My.Resources.ProfileHwsr
        End Select
        Return profile.Replace("#STEREOTYPE#", typeKey).Replace("#COLOR#", CStr(Farbe))
    End Function
    Private Shared Function BuildAdditionalAssociations(ByRef Types As ColorScheme, ByVal typeKey As String) As String
        'Erzeugt die Einträge der Additional Associations für die benutzerdefinierten SRs
        Select Case typeKey
            Case "SG", "FSR", "TSR", "SSR", "HSR"
                Return ""
        End Select
        ' Each type adds two rows ending in &#xA;: a nesting row and an Interaction association
        ' row for the listed diagrams.
        Dim rows As String = $"Requirement,{typeKey},,,MELLANEX::RTD;,Requirement,{typeKey},Nesting,,from,,{Types.ToDisplayValue(typeKey)},,TRUE,TRUE,TRUE,,0,,,,,0&#xA;"
        rows &= $"Requirement,{typeKey},Requirement,{typeKey},MELLANEX::SRSD;MELLANEX::SRAD;MELLANEX::SCD;MELLANEX::MELLANEX;,Requirement,{typeKey},Association,Interaction,to,{My.Resources.TypeInteraction},{Types.ToDisplayValue(typeKey)},TRUE,TRUE,TRUE,TRUE,,0,,,,,0&#xA;"
        Return rows
    End Function
End Class
End Namespace
