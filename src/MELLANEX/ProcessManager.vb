' Handles drops of model elements from the tree onto a diagram, and checks whether a requirement
' already has an interaction connector. A drop either creates a new instance Object classified by
' the dropped element, or places the dropped requirement itself. In both cases it then adds a
' diagram object at the drop point and makes the element a child of the dropped-on ID.
' _lastDropTime and _offset are shared between drops, so that rapid drops are staggered instead of
' stacked.
Namespace MELLANEX
Friend Class ProcessManager
    Sub New()
        _lastDropTime = Now()
    End Sub

    ''' <summary>
    ''' Returns True when the drop was handled here, including the duplicate case where only an
    ''' error is shown. Returns False for unsupported elements or diagrams, or when any step raises
    ''' an error.
    ''' </summary>
    Function CreateDiagramObjectWhenDropFromTree(ByVal info As EA.EventProperties, ByRef draggedElem As EA.Element, ByRef dgm As Diagram) As Boolean
        On Error GoTo L0
        If draggedElem.Stereotype = "SG" Then Return False

        Dim newObj As DiagramObject, elem As EA.Element, objs As DiagramObjects
        If g_option.UseInstance Then ' インスタンスを生成する場合
            Dim instanceName As String = ""
            If draggedElem.Type = "Requirement" And draggedElem.HasStereotype("MELLANEX::SR") Then
                instanceName = "SRInstance"
            ElseIf draggedElem.Type = "Requirement" And draggedElem.HasStereotype("MELLANEX::NFSR") Then
                instanceName = "NFSRInstance"
            ElseIf draggedElem.Type = "Class" And draggedElem.HasStereotype("MELLANEX::Element") Then
                instanceName = "ElementInstance"
            End If

            If instanceName = "" Then Return False
            If dgm.Type <> "SRSD" And dgm.Type <> "SRAD" And dgm.Type <> "SCD" Then Return False

            g_ignoreNextUpdate = True
            dgm.Save()
            Dim pckg As New Package(dgm.PackageID)
            elem = pckg.CreateElement("", "Object")
            elem.ClassifierID = draggedElem.ElementID
            elem.Stereotype = instanceName
            elem.Name = draggedElem.Name
            elem.Alias = draggedElem.Alias

            ' Contains matches both SRInstance and NFSRInstance. The colour is looked up by the
            ' dragged element's stereotype, and nothing is applied when that lookup returns
            ' Nothing.
            If g_option.ApplyColorToInstance And instanceName.Contains("SRInstance") Then
                Dim type = g_option.RequirementTypes.Item(draggedElem.Stereotype)
                If type IsNot Nothing Then
                    Dim col As Integer = type.Color.ToInteger
                    elem.SetAppearance(1, 0, col)
                End If
            End If

            elem.Update()
            elem.TaggedValues.Refresh()
            TaggedValues.CopyTaggedValues(draggedElem, elem)

        Else ' インスタンスを生成しない場合
            If draggedElem.Type <> "Requirement" Or (draggedElem.HasStereotype("MELLANEX::SR") = False And draggedElem.HasStereotype("MELLANEX::NFSR") = False) Then Return False
            ' The element itself is re-parented to DroppedID below, so a DroppedID of "0" is
            ' refused here.
            If info.Get("DroppedID").Value = "0" Then Return False
            g_ignoreNextUpdate = True
            dgm.Save()
            If dgm.GetDiagramObject(draggedElem.ElementID) IsNot Nothing Then
                MyMsgBox.ShowError(My.Resources.ERROR_DUPLICATE_ELEMENT)
                Return True
            End If
            elem = draggedElem
        End If

        ' Drops more than 2 seconds apart restart the cascade; otherwise each drop shifts 10 units
        ' further. For example, the third rapid drop has offset 2 and is placed 20 right and 20
        ' down from its drop point.
        If Math.Abs(DateDiff(DateInterval.Second, Now, _lastDropTime)) > 2 Then
            _offset = 0
        End If
        newObj = New DiagramObject
        With newObj
            .ID = elem.ElementID
            .DiagramID = dgm.ID
            .Left = info.Get("PositionX").Value + (_offset * 10)
            ' Top is the negated PositionY and Bottom lies 60 below it, giving a 130 by 60 box in
            ' coordinates where vertical values decrease downward.
            .Top = -info.Get("PositionY").Value - (_offset * 10)
            .Right = .Left + 130
            .Bottom = .Top - 60
        End With
        _offset += 1
        _lastDropTime = Now()

        objs = New DiagramObjects(dgm, False)
        objs.SlidePos(1)
        objs.Add(newObj)
        objs.UpdateAll()

        elem.ParentID = info.Get("DroppedID").Value
        elem.Update()
        dgm.Reload()
        Return True
L0:
        Return False
    End Function

    ''' <summary>
    ''' Returns True when the client element, a requirement or an SRInstance-stereotyped object,
    ''' already starts an Association whose stereotype ends in 'Interaction'. Val keeps only the
    ''' leading number of ClientID, so '12abc' queries ID 12 and non-numeric text queries 0.
    ''' </summary>
    Function CheckIfDuplicateInteraction(ByVal Info As EA.EventProperties) As Boolean
        Dim query As String = "SELECT c.Connector_ID " & _
            "FROM t_connector c, t_object os " & _
            "WHERE c.Connector_Type = 'Association' AND c.Stereotype LIKE '%Interaction' AND c.Start_Object_ID = os.Object_ID AND (os.Object_Type = 'Requirement' OR os.Stereotype LIKE '%SRInstance') AND os.Object_ID = " & CStr(Val(CStr(Info.Get("ClientID").Value)))

        Dim connectorExists As New SQLQuery(query)
        Return Not connectorExists.IsEmpty
    End Function
    Private _lastDropTime As Date
    Private _offset As Integer
End Class
End Namespace
