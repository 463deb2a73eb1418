' Reads, writes and copies EA tagged values, treating a value of '<memo>' as a marker that the
' real text sits in the tag's Notes. GetTaggedValue and SetTaggedValue catch errors and report
' through their return value. CopyTaggedValues picks which tags to copy by the target's
' stereotype, relying on the private CopyTaggedValue. SynchronizeInstanceTaggedValues pushes a
' definition's ID, ASIL and isolated values into its instances with direct SQL, then passes each
' instance to AdviseElementChange.
Namespace MELLANEX
Module TaggedValues
  '''<Summary>This function gets the value of a tagged value of the given element and name.</Summary>
  '''<Param name="elem">Diagram element</Param>
  '''<Param name="name">Tagged value name</Param>
  '''<Returns>Tagged value</Returns>
  Public Function GetTaggedValue(ByRef elem As EA.Element,
                                 name As String, Optional defaultValue As String = "") As String
    ' A Nothing element returns an empty string, not defaultValue.
    If elem Is Nothing Then
        Return ""
    End If

    ' Any error during the lookup jumps to the label below and returns defaultValue.
    On Error GoTo Exception

    Dim taggedValue As EA.TaggedValue
    taggedValue = elem.TaggedValues.GetByName(name)

    If taggedValue Is Nothing Then
        Return defaultValue
    End If
    
    ' Memo tags store the marker '<memo>' as Value and keep the real text in Notes.
    If taggedValue.Value = "<memo>" Then
        Return taggedValue.Notes
    End If
    
    Return taggedValue.Value

Exception:

    Return defaultValue
End Function

  '''<Summary>This function sets the value of a tagged value of the given element and name.</Summary>
  '''<Param name="elem">Diagram element</Param>
  '''<Param name="name">Tagged value name</Param>
  '''<Returns></Returns>
  Public Function SetTaggedValue(ByRef elem As EA.Element,
                                 name As String,
                                 value As String,
                                 Optional forceUpdate As Boolean = False) As Boolean
    ' Errors, including a Nothing element, jump to the label below and return False.
    On Error GoTo Exception

    Dim taggedValue As EA.TaggedValue = elem.TaggedValues.GetByName(name)

    If taggedValue Is Nothing Then
        ' Without forceUpdate a missing tag is not created and nothing is written.
        If forceUpdate = False Then Return False
        taggedValue = elem.TaggedValues.AddNew(name, "")
    End If
    
    ' True means something was written; an identical value returns False without calling Update.
    If taggedValue.Value = "<memo>" Then
        If taggedValue.Notes = value Then
            Return False
        End If
        taggedValue.Notes = value
        taggedValue.Update()
        Return True
    End If
    
    If taggedValue.Value = value Then
        Return False
    End If
    taggedValue.Value = value
    taggedValue.Update()
    Return True
    
Exception:
    Return False
End Function

  '''<Summary>This sub copies only tagged values (ID, subtype, ASIL) from a given element to the other.</Summary>
  '''<Param name="fromElement">Diagram element copies from</Param>
  '''<Param name="toElement">Diagram element copies to</Param>
  Public Sub CopyTaggedValues(ByRef fromElement As EA.Element, ByRef toElement As EA.Element)
    ' Refreshes first so GetByName sees the target's current tag collection.
    toElement.TaggedValues.Refresh()
    CopyTaggedValue(fromElement, toElement, "ID")
    CopyTaggedValue(fromElement, toElement, "subtype")

    ' ID and subtype are copied for every target, and the remaining tags depend on the target's
    ' stereotype.
    Select Case toElement.Stereotype
        Case "NFSR"
            CopyTaggedValue(fromElement, toElement, "ASIL")

        Case "SRInstance", "NFSRInstance"
            ' Copy base element's notes for future ASIL process.
            toElement.Notes = fromElement.Notes
            toElement.Update()
            CopyTaggedValue(fromElement, toElement, "isolated")
            ' NFSRInstance also contains SRInstance, so either kind of instance source takes the
            ' second branch, while a non-instance source's ASIL lands in the target's ASIL2.
            If Not fromElement.Stereotype.Contains("SRInstance") Then
                CopyTaggedValue(fromElement, toElement, "ASIL", "ASIL2")
            Else
                CopyTaggedValue(fromElement, toElement, "ASIL")
                CopyTaggedValue(fromElement, toElement, "ASIL2")
                ' Without forceUpdate, BaseInstance is set only if the target already has that
                ' tag.
                SetTaggedValue(toElement, "BaseInstance", fromElement.ElementGUID)
            End If

        Case "ElementInstance"
            If fromElement.HasStereotype("MELLANEX::ElementInstance") Then
                ' Only set base instance value for element instance copying
                SetTaggedValue(toElement, "BaseInstance", fromElement.ElementGUID)
            End If

        Case "DividedPoint"
            CopyTaggedValue(fromElement, toElement, "type")

        Case "DecisionPoint"
            CopyTaggedValue(fromElement, toElement, "ASIL")
    End Select
End Sub

  Private Sub CopyTaggedValue(ByRef fromElement As EA.Element, ByRef toElement As EA.Element, name As String, Optional toName As String = "")
    If toName = "" Then
        toName = name
    End If
    
    Dim fromTaggedValue As EA.TaggedValue
    fromTaggedValue = fromElement.TaggedValues.GetByName(name)

    Dim toTaggedValue As EA.TaggedValue
    toTaggedValue = toElement.TaggedValues.GetByName(toName)

    ' Tags are never created here, so a missing tag on either side skips the copy; only Value is
    ' copied, never memo Notes.
    If fromTaggedValue Is Nothing Or toTaggedValue Is Nothing Then
        Return
    End If

    If toTaggedValue.Value = fromTaggedValue.Value Then
        Return
    End If

    toTaggedValue.Value = fromTaggedValue.Value
    toTaggedValue.Update()

End Sub

Public Sub SynchronizeInstanceTaggedValues(ByRef definition As EA.Element, ByVal id As String, definitionASIL As ASIL, Optional isolated As String = "")
    ' Does nothing unless the instance option is on.
    If Not g_option.UseInstance Then
        Exit Sub
    End If
    If id <> "" Then
        ' Quotes are doubled so the ID stays one SQL string literal; the update hits the property
        ' rows of every element whose Classifier is this definition.
        SQLExecute.Run(
            "UPDATE t_objectproperties SET Value = '" & id.Replace("'", "''") & "' WHERE Property = 'ID'" & _
            " AND Object_ID IN (SELECT Object_ID FROM t_object t WHERE t.Classifier = " & definition.ElementID & ")")
    End If
    ' ASIL2 is always written, using the text form of the definition's original ASIL.
    SQLExecute.Run(
        "UPDATE t_objectproperties SET Value = '" & ASIL.EnsureASILText(definitionASIL.OriginalASIL) & "' WHERE Property = 'ASIL2'" & _
        " AND Object_ID IN (SELECT Object_ID FROM t_object t WHERE t.Classifier = " & definition.ElementID & ")")
    If isolated <> "" Then
        SQLExecute.Run(
            "UPDATE t_objectproperties SET Value = '" & isolated.Replace("'", "''") & "' WHERE Property = 'isolated'" & _
            " AND Object_ID IN (SELECT Object_ID FROM t_object t WHERE t.Classifier = " & definition.ElementID & ")")
    End If
    
    ' The SQL updates bypass the element objects, so each instance's Object_ID is read back and
    ' passed to AdviseElementChange.
    Dim sSQL As String = "SELECT Object_ID FROM t_object WHERE Object_Type = 'Object' AND Classifier = " & definition.ElementID
    Dim query As New SQLQuery(sSQL)
    If query.IsEmpty Then Exit Sub
    
    For Each node As System.Xml.XmlNode In query
        AdviseElementChange(CInt(node.InnerText))
    Next
End Sub

End Module
End Namespace
