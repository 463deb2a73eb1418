Namespace DiagramTools
Friend Class TemplateBuilder
    Public Shared Function BuildTemplate() As String
        ' Reloading picks up settings saved since startup.
        My.Settings.Reload()
        Dim CustTypes As String = My.Resources.MellanexTechnology
        Dim OutS, additionalAssociations As String
        OutS = ""
        additionalAssociations = ""
        Dim Types As New ColorScheme(My.Settings.SRTypes)
        ' SRTypes keys are separated by semicolons; blank keys and NFSR get no profile entry or
        ' tag.
        Dim Temp_Arr() As String = Types.GetKeys.Split(";"c)
        For i As Integer = 0 To Temp_Arr.Length - 1
            Dim iel As String = Temp_Arr(i)
            If iel.Trim.Length = 0 Then Continue For
            If iel = "NFSR" Then Continue For
            CustTypes &= BuildProfileEntry(iel, Types(iel).Color.ToBgr())
            OutS &= $"<Tag name='MELLANEX::{iel}(UML::Requirement)' type='' description='' unit='' values='' default='{Types.ToDisplayValue(iel)}'/>"
            additionalAssociations &= BuildAdditionalAssociations(Types, iel)
        Next
        ' When no usable type remains, SRTypes is cleared and the build runs again. This recursion
        ' ends only if an empty SRTypes still yields at least one type.
        If OutS.Length = 0 Then
            'Einstellung ist verkorkst, Typen unbrauchbar
            'Alle Typen werden entfernt und dann generiert
            My.Settings.SRTypes = ""
            My.Settings.Save()
            Return BuildTemplate()
        Else
            ' The marker row is replaced by the generated association rows, which may be empty.
            CustTypes &= My.Resources.MellanexTechnology2.Replace("(Additional),,,,,,,,,,,,,,,,,,,,,,", additionalAssociations)
            CustTypes = CustTypes.Replace("<RequirementTypeItems/>", OutS)
            CustTypes = CustTypes.Replace("STRING_SHOWID", My.Resources.StringShowId)
            CustTypes = CustTypes.Replace("STRING_SHOWTYPE", My.Resources.StringShowType)
            CustTypes = CustTypes.Replace("STRING_SHOWDESCRIPTION", My.Resources.StringShowDescription)
            CustTypes = CustTypes.Replace("$ShowReqID", BoolToFlag(My.Settings.ShowReqID))
            CustTypes = CustTypes.Replace("$ShowReqType", BoolToFlag(My.Settings.ShowReqType))
            CustTypes = CustTypes.Replace("$ShowReqDescription", BoolToFlag(My.Settings.ShowReqDescription))
            Return CustTypes
        End If
    End Function
    ''' <summary>
    ''' Returns "1" for a checked box and an empty string for an unchecked one.
    ''' </summary>
    Public Shared Function BoolToFlag(ByVal jd As Boolean) As String
        'Ergibt einen Wert für eine Checkbox bei MDG Technology Integration
        If jd Then Return "1"
        Return ""
    End Function
    ''' <summary>
    ''' Types without their own profile use the generic SR profile. Example: "XSR" with colour 255
    ''' replaces #STEREOTYPE# with XSR and #COLOR# with 255.
    ''' </summary>
    Private Shared Function BuildProfileEntry(ByVal iel As String, ByVal Farbe As Integer) As String
        Dim xeOutS As String = My.Resources.MellanexTechnologySr
        Dim OutS As String = iel
        Select Case OutS
            Case "SG"
                xeOutS = My.Resources.ProfileSg
            Case "FSR"
                xeOutS = My.Resources.ProfileFsr
            Case "TSR"
                xeOutS = My.Resources.ProfileTsr
            Case "SSR"
                xeOutS = My.Resources.ProfileSwsr
            Case "HSR"
                xeOutS = My.Resources.ProfileHwsr
        End Select
        Return xeOutS.Replace("#STEREOTYPE#", iel).Replace("#COLOR#", CStr(Farbe))
    End Function
    Private Shared Function BuildAdditionalAssociations(ByRef Types As ColorScheme, ByVal iel As String) As String
        'Erzeugt die Einträge der Additional Associations für die benutzerdefinierten SRs
        Select Case iel
            ' Built-in types get no extra association rows.
            Case "SG", "FSR", "TSR", "SSR", "HSR"
                Return ""
        End Select
        ' Each type adds two rows ending in &#xA;: a nesting row and an Interaction association
        ' row for the listed diagrams.
        Dim OutS As String = $"Requirement,{iel},,,MELLANEX::RTD;,Requirement,{iel},Nesting,,from,,{Types.ToDisplayValue(iel)},,TRUE,TRUE,TRUE,,0,,,,,0&#xA;"
        OutS &= $"Requirement,{iel},Requirement,{iel},MELLANEX::SRSD;MELLANEX::SRAD;MELLANEX::SCD;MELLANEX::MELLANEX;,Requirement,{iel},Association,Interaction,to,{My.Resources.TypeInteraction},{Types.ToDisplayValue(iel)},TRUE,TRUE,TRUE,TRUE,,0,,,,,0&#xA;"
        Return OutS
    End Function
End Class
End Namespace
