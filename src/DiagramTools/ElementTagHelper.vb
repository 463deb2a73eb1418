Namespace DiagramTools
''' <summary>
''' General use method
''' </summary>
Module ElementTagHelper

#Region "Function"

#Region "1) Public Functions"

    ''' <summary>
    ''' Return a tagged value of an element
    ''' </summary>

    Public Function GetTaggedValue(ByRef elm As EA.Element, ByVal name As String, Optional ByVal default_string As String = "") As String
        If elm Is Nothing Then
            Return ""
        End If
        ' Any COM or cast error jumps to bad and returns the default string.
        On Error GoTo bad

        Dim tgv As EA.TaggedValue = DirectCast(elm.TaggedValues.GetByName(name), EA.TaggedValue)

        If tgv Is Nothing Then
            Return default_string
        End If

        ' Long values keep "<memo>" in Value and the text itself in Notes.
        If tgv.Value = "<memo>" Then
            Return tgv.Notes
        End If

        Return tgv.Value

bad:
        Return default_string

    End Function

    ''' <summary>
    ''' Set the value of the tagged value defined by "name"
    ''' </summary>

    Public Function SetTaggedValue(ByRef elm As EA.Element, ByVal name As String, ByVal value As String, Optional ByVal add As Boolean = False) As Boolean
        ' Any error returns False, the same as "unchanged", so callers cannot tell a failure from
        ' no change.
        On Error GoTo bad

        Dim tgv As EA.TaggedValue = DirectCast(elm.TaggedValues.GetByName(name), EA.TaggedValue)

        'if the tagged value doesn't exist, create it if the demand is made
        If tgv Is Nothing Then
            If Not add Then
                Return False
            End If

            ' Written at once, so that a new tag with an empty value is kept too.
            tgv = DirectCast(elm.TaggedValues.AddNew(name, ""), EA.TaggedValue)
            tgv.Update()
        End If

        'change the value of the tagged value
        If tgv.Value = "<memo>" Then
            ' True only when the text differed and Update was called. Equal values skip the write.
            If tgv.Notes = value Then
                Return False
            End If

            tgv.Notes = value
            tgv.Update()
            Return True
        Else
            If tgv.Value = value Then
                Return False
            End If

            tgv.Value = value
            tgv.Update()
            Return True
        End If

bad:
        Return False
    End Function

    ''' <summary>
    ''' Refresh the datas
    ''' </summary>

    Public Sub SyncStereotypeTags(ByRef elem As EA.Element, ByRef newElem As EA.Element)
        ' Refresh reloads the tag collection, so GetByName sees the tags newElem currently has.
        newElem.TaggedValues.Refresh()

        ' ID and subtype are copied for every stereotype.
        CopyTaggedValue(elem, newElem, "ID", "")
        CopyTaggedValue(elem, newElem, "subtype", "")

        Select Case newElem.Stereotype
            Case "NFSR"
                CopyTaggedValue(elem, newElem, "ASIL", "")
            Case "SRInstance", "NFSRInstance"
                newElem.Notes = elem.Notes
                newElem.Update()

                CopyTaggedValue(elem, newElem, "isolated", "")
                ' "NFSRInstance" also contains "SRInstance". A non-instance source gives its ASIL
                ' to the new ASIL2. An instance source copies both levels and is recorded as
                ' BaseInstance.
                If Not elem.Stereotype.Contains("SRInstance") Then
                    CopyTaggedValue(elem, newElem, "ASIL", "ASIL2")
                Else
                    CopyTaggedValue(elem, newElem, "ASIL", "")
                    CopyTaggedValue(elem, newElem, "ASIL2", "")
                    ' Without add, BaseInstance is written only when newElem already has that tag.
                    SetTaggedValue(newElem, "BaseInstance", elem.ElementGUID)
                End If

            Case "ElementInstance"
                If elem.HasStereotype("MELLANEX::ElementInstance") Then
                    SetTaggedValue(newElem, "BaseInstance", elem.ElementGUID)
                End If

            Case "DividedPoint"
                CopyTaggedValue(elem, newElem, "type", "")

            Case "DecisionPoint"
                CopyTaggedValue(elem, newElem, "ASIL", "")
        End Select

    End Sub

    Private Sub CopyTaggedValue(ByRef elem As EA.Element, ByRef newElem As EA.Element, ByVal as_this As String, Optional ByVal as_name As String = "")
        If as_name = "" Then
            as_name = as_this
        End If
        ' Copies only when both tags exist, and a missing tag on either side is not created. Only
        ' Value is copied, not Notes.
        Dim sourceTag As EA.TaggedValue = DirectCast(elem.TaggedValues.GetByName(as_this), EA.TaggedValue)
        Dim targetTag As EA.TaggedValue = DirectCast(newElem.TaggedValues.GetByName(as_name), EA.TaggedValue)

        If sourceTag Is Nothing Or targetTag Is Nothing Then
            Return
        End If

        If targetTag.Value = sourceTag.Value Then
            Return
        End If

        targetTag.Value = sourceTag.Value
        targetTag.Update()

    End Sub

    ''' <summary>
    ''' Modify de ID in all elements in the project interfaces who have the same classifier
    ''' </summary>

    Public Sub UpdateInstanceTags(ByRef elm As EA.Element, ByVal id As String, ByVal rating As AsilRating, Optional ByVal isolated As String = "")
        If Not AppState.Project.IsInstanceModel Then
            Return
        End If

        'change in the diagram

        If id <> "" Then
            ' Tags of every instance whose Classifier is this element are changed directly in the
            ' database, with single quotes doubled. An empty id or isolated leaves that tag as
            ' it is.
            Database.ExecuteSql(String.Format("UPDATE t_objectproperties SET Value = '{0}' WHERE Property = 'ID' AND Object_ID IN (SELECT Object_ID FROM t_object t WHERE t.Classifier = {1})", id.Replace("'", "''"), elm.ElementID))
        End If
        ' ASIL2 is written on every call, passed through AsilRating.OrUndefined.
        Database.ExecuteSql(String.Format("UPDATE t_objectproperties SET Value = '{0}' WHERE Property = 'ASIL2' AND Object_ID IN (SELECT Object_ID FROM t_object t WHERE t.Classifier = {1})", AsilRating.OrUndefined(rating.Level), elm.ElementID))


        If isolated <> "" Then
            Database.ExecuteSql(String.Format("UPDATE t_objectproperties SET Value = '{0}' WHERE Property = 'isolated' AND Object_ID IN (SELECT Object_ID FROM t_object t WHERE t.Classifier = {1})", isolated.Replace("'", "''"), elm.ElementID))
        End If


        'search the diagrams
        Dim query As String = String.Format("SELECT Object_ID FROM t_object WHERE Object_Type = 'Object' AND Classifier = {0}", elm.ElementID)
        ' The SQL above bypasses element objects, so each affected instance is passed to
        ' AppState.InvalidateElement.
        Dim docX As New QueryResult(query)

        If docX.IsEmpty() Then
            Return
        End If

        For Each XMLelem As Xml.XmlNode In docX
            ' Only Object_ID is selected, so the row's inner text is the element ID.
            AppState.InvalidateElement(CInt(XMLelem.InnerText))
        Next
    End Sub

#End Region
#End Region
End Module
End Namespace
