' Builds the MDG technology XML text from resource templates and the requirement types saved in
' settings. Each configured stereotype adds a profile definition, a tag definition whose default
' is its display name, and, for non-built-in types, quick-link rows. These are spliced into
' placeholder markers, followed by localized strings and the three display options.
Namespace MELLANEX
Friend Class MDGTechnologyBuilder

    Public Shared Function GetMDGTechnologyXML() As String
        Dim content As String, tagDefinitions As String, quickLinkRules As String, reqs As RequirementTypes

        My.Settings.Reload()
        content = My.Resources.MELLANEXTechnology
        tagDefinitions = ""
        quickLinkRules = ""
        reqs = New RequirementTypes(My.Settings.SRTypes)
        ' Blank entries and NFSR are skipped, so they get no profile, tag or quick-link rule.
        For Each type As String In reqs.GetStereotypes.Split(";"c)
            If type.Trim.Length = 0 Then Continue For
            If type = "NFSR" Then Continue For

            content = content & GetProfileDefinition(type, reqs(type).Color.ToInteger)
            tagDefinitions = tagDefinitions & String.Format("<Tag name='MELLANEX::{0}(UML::Requirement)' type='' description='' unit='' values='' default='{1}'/>", type, reqs.GetDisplayName(type))
            quickLinkRules = quickLinkRules & GetQuickLinkRule(reqs, type)
        Next

        'Quick fix
        If tagDefinitions.Length = 0 Then
            ' When no type produced a tag, the stored type list is cleared and saved, and the XML
            ' is rebuilt from the cleared setting.
            My.Settings.SRTypes = ""
            My.Settings.Save()
            Return GetMDGTechnologyXML()
        End If

        ' The marker row in the second template is replaced by the generated quick-link rows.
        content = content & My.Resources.MELLANEXTechnology2.Replace("(Additional),,,,,,,,,,,,,,,,,,,,,,", quickLinkRules)
        content = content.Replace("<RequirementTypeItems/>", tagDefinitions)

        content = content.Replace("STRING_SHOWID", My.Resources.STRING_SHOWID)
        content = content.Replace("STRING_SHOWTYPE", My.Resources.STRING_SHOWTYPE)
        content = content.Replace("STRING_SHOWDESCRIPTION", My.Resources.STRING_SHOWDESCRIPTION)

        content = content.Replace("$ShowReqID", ConvertOptionToString(My.Settings.ShowReqID))
        content = content.Replace("$ShowReqType", ConvertOptionToString(My.Settings.ShowReqType))
        content = content.Replace("$ShowReqDescription", ConvertOptionToString(My.Settings.ShowReqDescription))

        Return content
    End Function

    ''' <summary>
    ''' True becomes "1" and false becomes empty text, the form written into the display-option
    ''' placeholders.
    ''' </summary>
    Public Shared Function ConvertOptionToString(ByVal value As Boolean) As String
        If value Then Return "1"
        Return ""
    End Function

    ''' <summary>
    ''' SG, FSR, TSR, SSR and HSR have their own profile templates; any other stereotype uses the
    ''' generic one, with #STEREOTYPE# and #COLOR# filled in.
    ''' </summary>
    Private Shared Function GetProfileDefinition(ByVal name As String, ByVal colorValue As Integer) As String
        Dim result As String = My.Resources.MELLANEXTechnology_SR

        Select Case name
            Case "SG"
                result = My.Resources.Profile_SG
            Case "FSR"
                result = My.Resources.Profile_FSR
            Case "TSR"
                result = My.Resources.Profile_TSR
            Case "SSR"
                result = My.Resources.Profile_SWSR
            Case "HSR"
                result = My.Resources.Profile_HWSR
        End Select

        Return result.Replace("#STEREOTYPE#", name).Replace("#COLOR#", CStr(colorValue))
    End Function

    ''' <summary>
    ''' The five built-in types get no rule. Any other type gets two rows, a Nesting row and an
    ''' Association row, both linking the type to itself and labelled with its display name.
    ''' </summary>
    Private Shared Function GetQuickLinkRule(ByRef requirements As RequirementTypes, ByVal name As String) As String
        Select Case name
            Case "SG", "FSR", "TSR", "SSR", "HSR"
                Return ""
        End Select
        ' "&#xA;" is an XML-escaped line feed that ends each row.
        Dim result As String = String.Format("Requirement,{0},,,MELLANEX::RTD;,Requirement,{1},Nesting,,from,,{2},,TRUE,TRUE,TRUE,,0,,,,,0&#xA;", name, name, requirements.GetDisplayName(name))
        result = result & String.Format("Requirement,{0},Requirement,{1},MELLANEX::SRSD;MELLANEX::SRAD;MELLANEX::SCD;MELLANEX::MELLANEX;,Requirement,{2},Association,Interaction,to,{3},{4},TRUE,TRUE,TRUE,TRUE,,0,,,,,0&#xA;", name, name, name, My.Resources.TYPE_INTERACTION, requirements.GetDisplayName(name))
        Return result
    End Function
End Class
End Namespace
