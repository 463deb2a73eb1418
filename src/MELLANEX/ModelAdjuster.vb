' Adjusts requirement elements and their diagrams in an EA repository. It re-parents or
' repositions requirements inside MELLANEX containers, pushes ASIL values and ID changes down
' Nesting connectors, checks IDs for duplicates, colours requirement groups, adds or removes
' intermediate points on interaction connectors, and turns NFSR elements into instances. Several
' methods write straight to the repository tables with SQL and then save or reload the diagram so
' its in-memory view matches. The recursive walks treat the supplier end of a Nesting connector as
' the parent, and two of them share an IDList of visited elements across calls.
Imports System.Xml

Namespace MELLANEX
''' <summary>
''' sort 
''' </summary>
Friend Class IDComparer
    Implements IComparer(Of String), IComparer
    ''' <summary>
    ''' StrCmpLogicalW compares strings as Windows Explorer does, treating runs of digits as
    ''' numbers, so "REQ-2" sorts before "REQ-10"; Unicode marshals the arguments as UTF-16.
    ''' </summary>
    Private Declare Unicode Function StrCmpLogicalW Lib "shlwapi.dll" (ByVal x As String, ByVal y As String) As Integer

    ''' <summary>
    ''' Returns negative, zero or positive in that natural order, so the class can drive List.Sort
    ''' or a SortedList of IDs.
    ''' </summary>
    Function Compare(ByVal x As String, ByVal y As String) As Integer Implements System.Collections.Generic.IComparer(Of String).Compare
        Return StrCmpLogicalW(x, y)
    End Function

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        ' Both arguments go through ToString, so any object compares by its text; a Nothing
        ' argument throws here before the native call.
        Return Compare(x.ToString(), y.ToString())
    End Function
End Class

''' <summary>
''' Holds no fields; every method works only through its arguments, the EA object model, SQL helpers
''' and module-level helpers such as g_option.
''' </summary>
Class ModelAdjuster
    ''' <summary>
    ''' Sort the sequences of requirements and update their parent objects
    ''' </summary>
    Public Sub UpdateRequirementParent(ByRef dgm As Diagram)
        '' 1. check top sequence and parent for updating
        '' 1-1. check diagram object (already sorted by sequence)
        Call ResetDiagramObjectsSequence(dgm)
        ' Keying by Sequence makes the later loops visit MELLANEX containers in ascending sequence
        ' order; the renumbering done just above makes the keys unique, and a repeated key would
        ' keep only the first object.
        Dim MELLANEXDgmObjs As SortedList(Of Integer, DiagramObject) = New SortedList(Of Integer, DiagramObject)()
        Dim otherDgmObjs As List(Of DiagramObject) = New List(Of DiagramObject)()
        For Each dgmobj As DiagramObject In dgm.DiagramObjects
            ' Find MELLANEXDgmObj
            Dim dgmElem As EA.Element = MyGetElementByID(dgmobj.ID)
            If IsMELLANEXElement(dgmElem) Then
                If Not MELLANEXDgmObjs.ContainsKey(dgmobj.Sequence) Then
                    MELLANEXDgmObjs.Add(dgmobj.Sequence, dgmobj)
                End If
            ElseIf IsCopyableType(dgmElem) Then
                ' Objects that are neither MELLANEX elements nor of a copyable type are ignored by
                ' both later passes.
                If Not otherDgmObjs.Contains(dgmobj) = True Then
                    otherDgmObjs.Add(dgmobj)
                End If
            End If
        Next

        '' 2. arrange sequences
        Dim count As Integer
        ' count is shared by all parents and rises once per repositioned object, so each object is
        ' offset 20 units further right and down than the previous one.
        count = 0
        For Each objElem As DiagramObject In otherDgmObjs
            '     Skip
            Dim elem As EA.Element = MyGetElementByID(objElem.ID)
            ' Proxy connectors and external requirements are never moved or re-parented.
            If elem.Type = "ProxyConnector" Or elem.Stereotype = "ExternalRequirement" Then
                Continue For
            End If

            '     Already adjusted in the past OR Loaded from .eap
            If objElem.Top = 0 Then
                ' With no model parent there is nothing to anchor the object to, so it keeps its
                ' place.
                If elem.ParentID = 0 Then
                    '       Nothing to do
                    Continue For
                End If

                '       Find Parent
                For Each parent As DiagramObject In MELLANEXDgmObjs.Values
                    If parent.ID = elem.ParentID Then
                        '         Update Location
                        Dim orgWidth As Integer = objElem.Right - objElem.Left
                        ' Top is greater than Bottom in these coordinates, so height is Top minus
                        ' Bottom; width and height are kept while the box moves.
                        Dim orgHeight As Integer = objElem.Top - objElem.Bottom

                        objElem.Left = parent.Left + count * 20
                        ' Example: parent at Left 100, Top -50 with count 2 puts the object at
                        ' Left 140, Top -90.
                        objElem.Top = parent.Top - count * 20
                        objElem.Right = objElem.Left + orgWidth
                        objElem.Bottom = objElem.Top - orgHeight
                        objElem.Update()

                        '       Next count
                        count += 1
                        Exit For
                    End If
                Next
            Else
                '     Contained in any parents
                Dim parentId As Integer = -1
                ' Containment is strict on all four sides, so an object touching a container edge
                ' does not count, and the first container in sequence order wins when several
                ' enclose it.
                For Each Parent As DiagramObject In MELLANEXDgmObjs.Values
                    If objElem.Top < Parent.Top And
                    objElem.Bottom > Parent.Bottom And
                    objElem.Left > Parent.Left And
                    objElem.Right < Parent.Right Then
                        parentId = Parent.ID
                        Exit For
                    End If
                Next
                '       Parent does not exist
                If parentId = -1 Then
                    Continue For
                End If
                '       Already adjusted
                If elem.ParentID = parentId Then
                    Continue For
                End If

                '     Update ParentID
                elem.ParentID = parentId
                ' Only ParentID is persisted in this branch; the object's position is left as it
                ' was.
                elem.Update()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reset diagram object sequence with sequence of the Element's connector
    ''' </summary>
    Private Sub ResetDiagramObjectsSequence(dgm As Diagram)
        ' Reads the diagram's object IDs in their stored Sequence order so that order can be
        ' renumbered.
        Dim sqlText As String = String.Format("SELECT Object_ID FROM t_diagramobjects WHERE Diagram_ID = {0} ORDER BY Sequence ASC", dgm.ID)
        Dim query As New SQLQuery(sqlText)
        If query.IsEmpty() Then Exit Sub

        ' Renumbers consecutively from 1; stored sequences 3, 3 and 7 become 1, 2 and 3.
        Dim count As Integer = 1
        For Each node As XmlNode In query
            ' The query returns one column, so each row's InnerText is the Object_ID.
            Dim diagramObj As DiagramObject = dgm.GetDiagramObject(CInt(node.InnerText))
            diagramObj.Sequence = count
            diagramObj.Update()
            count += 1
        Next
    End Sub

    ''' <summary>
    ''' Update ASIL of all child requirements using specified ASIL of parent requirement.
    ''' </summary>
    Public Sub UpdateASILs(ByRef parentElement As EA.Element, ByVal parentASIL As ASIL, Optional ByVal forceUpdate As Boolean = False)

        For Each conn As EA.Connector In parentElement.Connectors
            '   Check connector
            If Not conn.Type = "Nesting" Then Continue For
            ' Only Nesting connectors whose supplier is this element are followed; the client end
            ' is the child requirement.
            If Not conn.SupplierID = parentElement.ElementID Then Continue For

            '   Check child element
            Dim childElement As EA.Element = MyGetElementByID(conn.ClientID)
            Dim childASIL As ASIL = New ASIL(childElement, Nothing)

            ' Skipping a child that already matches also skips its whole subtree, which is assumed
            ' to match too; forceUpdate walks every descendant.
            If parentASIL.IsSameASIL(childASIL) And Not forceUpdate Then Continue For

            '   Update Child ASIL
            childASIL.SetASILFrom(parentASIL)
            ' The change notice is sent only when Update reports that the child actually changed.
            If childASIL.Update() Then AdviseElementChange(childElement.ElementID)

            ' Passing "-1" skips the name, alias and note copy in UpdateInstances and gives an
            ' empty ID literal.
            If g_option.UseInstance Then
                '   Update related instance information
                Call UpdateInstances(childElement, "-1")
            End If

            '   Update related ASIL
            UpdateASILs(childElement, parentASIL, forceUpdate)
        Next
    End Sub

    ''' <summary>
    ''' Update instances
    ''' </summary>
    Public Sub UpdateInstances(ByRef parent As EA.Element, ByVal id As String)
        ' Copies the parent's name, alias and notes onto every Object element classified by it;
        ' single quotes are doubled after EscapeDoubleQuote so the values stay valid SQL literals.
        If id <> "-1" Then SQLExecute.Run(String.Format("UPDATE t_object SET Name = '{0}', Alias = '{1}', Note = '{2}' WHERE Object_Type = 'Object' AND Classifier = {3}", EscapeDoubleQuote(parent.Name).Replace("'", "''"), EscapeDoubleQuote(parent.Alias).Replace("'", "''"), EscapeDoubleQuote(parent.Notes).Replace("'", "''"), parent.ElementID))

        ' Maps the id to a SQL literal: "R1" becomes "'R1'", an empty id becomes "NULL", and "-1"
        ' becomes an empty string.
        Dim strID As String = String.Format("'{0}'", id)
        If id.Length = 0 Then strID = "NULL"
        If id = "-1" Then strID = ""

        '   Synchronize instance tagged values
        parent.TaggedValues.Refresh()
        ' Tagged values are refreshed on the line above so this ASIL and the "isolated" value read
        ' the latest stored state.
        Dim parentASIL As ASIL = New ASIL(parent, Nothing)
        Call SynchronizeInstanceTaggedValues(parent, strID, parentASIL, GetTaggedValue(parent, "isolated", ""))
    End Sub

    ''' <summary>
    ''' Delete ID Tagged values of all child requirements.
    ''' </summary>
    Public Sub DeleteIDOfRequirements(ByRef elem As EA.Element, deletedIDs As IDList)
        ' The shared deletedIDs list stops revisits, so an element reached twice through Nesting
        ' connectors is processed once.
        If deletedIDs.Contains(elem.ElementID) Then Exit Sub

        deletedIDs.Add(elem.ElementID)
        For Each conn As EA.Connector In elem.Connectors
            '   Check connector
            If Not conn.Type = "Nesting" Then Continue For
            If Not conn.SupplierID = elem.ElementID Then Continue For
            ' If clearing the child's ID fails, that child's subtree is not visited.
            Dim child As EA.Element = MyGetElementByID(conn.ClientID)

            '   Delete ID
            If Not SetTaggedValue(child, "ID", "", False) Then Continue For

            '   Delete IDs of child requirements
            DeleteIDOfRequirements(child, deletedIDs)
        Next
    End Sub

    ''' <summary>
    ''' Reset all child requirements' ID if not set
    ''' </summary>
    Public Sub ResetIDOfRequirements(ByRef elem As EA.Element, resetIDs As IDList)
        If resetIDs.Contains(elem.ElementID) Then Exit Sub

        resetIDs.Add(elem.ElementID)
        ' A new IDCreator is made on each call, so every recursion level uses its own instance.
        Dim ic As IDCreator = New IDCreator()
        For Each conn As EA.Connector In elem.Connectors
            '   Check connector
            If Not conn.Type = "Nesting" Then Continue For
            If Not conn.SupplierID = elem.ElementID Then Continue For
            Dim child As EA.Element = MyGetElementByID(conn.ClientID)

            '   Reset ID
            If Not ic.SetNextID(child) Then Continue For
            ' Only children that received a new ID are advised and recursed into; a failed
            ' SetNextID skips the subtree.
            AdviseElementChange(child.ElementID)

            '   Reset IDs of child requirements
            ResetIDOfRequirements(child, resetIDs)
        Next
    End Sub

    ''' <summary>
    ''' Check whether ID of specified element is duplicated or not.
    ''' </summary>
    ''' <param name="targetElementID">Check target element ID</param>
    ''' <param name="id">Check ID</param>
    ''' <returns>
    ''' True:Not duplicated or continue,False:Duplicated (Specify another ID)
    ''' </returns>
    Public Function CheckIdDuplicate(ByVal targetElementID As Integer, ByVal id As String) As Boolean
        ' An empty ID never counts as a duplicate.
        If id = "" Then Return True

        Dim Text As String
        ' Finds any other object whose ID tagged value equals id; quotes are doubled so the id
        ' stays one SQL literal.
        Text = String.Format("SELECT o.Object_ID FROM t_object o, t_objectproperties op WHERE o.Object_ID = op.Object_ID AND op.Property = 'ID' AND op.Value = '{0}' AND NOT o.Object_ID = {1}",
                              id.Replace("'", "''"), targetElementID)
        Dim q As SQLQuery = New SQLQuery(Text)

        ' No other object holds the ID, so it is accepted without asking.
        If Not q.ContainsAnyValue() Then
            Return True
        End If

        '   Duplicate path process
        If MyMsgBox.Question(My.Resources.MSG_SPECIFY_ID) Then
            '   Select specified another ID (Back)
            Return False
        Else
            '   Continue and concatenate (Duplicate ID is NOT permited; Clear ID of duplicated requirement)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Apply requirement group type color to related elements and connectors.
    ''' </summary>
    ''' <param name="group">The target requirement group to be modified. (connectors and links are included)</param>
    ''' <param name="type">Requirement group type</param>
    ''' <returns>
    ''' True:Succeed,False:Failed
    ''' </returns>
    Public Function ApplyGroupColor(ByVal group As EA.Element, ByVal type As String) As Boolean
        ' An empty or unknown group type returns False, which UpdateGroupColor treats as nothing
        ' changed.
        If type = "" Then Return False
        If g_option.RequirementGroupTypes Is Nothing Then Return False
        If Not g_option.RequirementGroupTypes.ContainsKey(type) Then Return False
        Dim lc As Integer = g_option.RequirementGroupTypes(type).Color.ToInteger()

        '   Get related connector id and element id
        Dim relatedElements As IDList = New IDList()
        Dim relatedConnectors As IDList = New IDList()
        For Each conn As EA.Connector In group.Connectors
            ' Only Participation connectors count; whichever end is not the group is taken as the
            ' related element, so direction does not matter.
            If Not conn.Stereotype = "Participation" Then Continue For
            Dim relatedID As Integer
            If conn.ClientID = group.ElementID Then
                relatedID = conn.SupplierID
            Else
                relatedID = conn.ClientID
            End If
            relatedElements.Add(relatedID)
            relatedConnectors.Add(conn.ConnectorID)
        Next
        ' The group itself gets the same border; for group 5 linked to 8 and 9 the element list
        ' holds 8, 9 and 5.
        relatedElements.Add(group.ElementID)

        Dim updateString As String
        '   Update related element color
        updateString = String.Format("UPDATE t_object SET BorderColor = {0}, BorderWidth = 2 WHERE NOT BorderColor = {1} AND Object_ID in ({2})", lc, lc, relatedElements)
        SQLExecute.Run(updateString)

        ' A group without Participation connectors still counts as success after its own border
        ' update.
        If relatedConnectors.IsEmpty() Then Return True
        updateString = String.Format("UPDATE t_connector SET LineColor = {0} WHERE NOT LineColor = {1} AND Connector_ID in ({2})", lc, lc, relatedConnectors)
        SQLExecute.Run(updateString)
        Return True
    End Function


    ''' <summary>
    ''' Update color of all requirement groups in the diagram.
    ''' </summary>
    ''' <param name="dgm">Target diagram</param>
    ''' <param name="resetBorder">True: Show original element color</param>
    Public Sub UpdateGroupColor(ByVal dgm As Diagram, ByVal resetBorder As Boolean)
        Dim Refresh As Boolean = False
        Dim Text As String
        If resetBorder = True Then
            ' Resetting restores border -1 and width 1 on every object and colour -1 on every link
            ' of this diagram, and sets Refresh so the diagram reloads even if no group applies.
            Text = String.Format("UPDATE t_object SET Bordercolor = -1, BorderWidth = 1 WHERE NOT Bordercolor = -1 AND EXISTS (SELECT do.Object_ID FROM t_diagramobjects do WHERE do.Diagram_ID = {0} AND t_object.Object_ID = do.Object_ID)", dgm.ID)
            SQLExecute.Run(Text)
            Text = String.Format("UPDATE t_connector SET LineColor = -1 WHERE NOT LineColor = -1 AND EXISTS (SELECT dl.ConnectorID FROM t_diagramlinks dl WHERE t_connector.Connector_ID = dl.ConnectorID AND dl.DiagramID = {0})", dgm.ID)
            SQLExecute.Run(Text)
            Refresh = True
        End If

        ' Group colours are applied after any reset, so the reset never undoes them.
        For Each obj As DiagramObject In dgm.DiagramObjects
            Dim elem As EA.Element = MyGetElementByID(obj.ID)
            If elem Is Nothing Then Continue For
            If elem.Stereotype <> "RequirementGroup" Then Continue For

            '   Reload if color is changed
            Refresh = Refresh Or ApplyGroupColor(elem, GetTaggedValue(elem, "subtype", ""))
        Next

        ' Reloading makes the diagram show the changes written by SQL.
        If Refresh Then dgm.Reload()
    End Sub


    ''' <summary>
    ''' Remove the connector which connect the intermediate element
    ''' </summary>
    Public Sub RemoveUnnecessaryConnector(ByVal dgm As Diagram)
        Dim Text As String
        ' Keeps ConnectorPoint or ExternalRequirement objects on this diagram that touch exactly
        ' two connectors whose stereotype ends in "Interaction", at either end; such an object
        ' only passes a connection through.
        Text = String.Format("SELECT o.Object_ID FROM t_object o, t_diagramobjects do, t_connector c WHERE (o.Stereotype = 'ConnectorPoint' OR o.Stereotype = 'ExternalRequirement') AND o.Object_ID = do.Object_ID AND do.Diagram_ID = {0} AND c.Stereotype LIKE '%Interaction' AND (c.Start_Object_ID = o.Object_ID OR c.End_Object_ID = o.Object_ID) GROUP BY o.Object_ID HAVING COUNT(c.Connector_ID) = 2", dgm.ID)

        Dim q As SQLQuery = New SQLQuery(Text)
        If q.IsEmpty() Then Exit Sub

        For Each node As XmlNode In q
            '     Get connectors
            '     Remove element
            Dim ID As Integer
            ' A row whose Object_ID does not parse is skipped instead of failing the loop.
            If Not Integer.TryParse(node("Object_ID").InnerText, ID) Then Continue For
            Dim elem As Element = New Element(MyGetElementByID(ID))
            ' The wrapper joins the two connectors into one and deletes the point element.
            elem.ConcatConnectorsAndDeleteIntermediateElement()
        Next
    End Sub

    ''' <summary>
    ''' Delete the Divided Point from the connector and concatenate two connectors
    ''' </summary>
    ''' <param name="elem">The element which intends to be deleted</param>
    Public Sub DeleteDividedPoint(ByVal elem As Element)
        ' Only an element that passes HasOnlyOneInteraction can be merged away; anything else
        ' shows an error and changes nothing.
        If Not elem.HasOnlyOneInteraction() Then
            MyMsgBox.ShowError(My.Resources.ERROR_INVALID_ELEMENT)
            Exit Sub
        End If

        If Not MyMsgBox.Question(My.Resources.MSG_CONNECT_INTERACTION) Then Exit Sub
        Dim dgm As Diagram = Diagram.CurrentDiagram()

        ' Saving first writes pending diagram edits before the connectors change underneath; the
        ' reload afterwards shows the merged connector.
        If dgm.IsValid() Then dgm.Save()
        elem.ConcatConnectorsAndDeleteIntermediateElement()
        If dgm.IsValid() Then dgm.Reload()
    End Sub

    ''' <summary>
    ''' Places a point element between an incoming and an outgoing connector, splitting the incoming
    ''' link's drawn path and drawing the outgoing connector from the point onward.
    ''' </summary>
    Private Sub AddDividedPointToDiagram(ByVal dgm As Diagram,
                                        ByVal dividedElementID As Integer,
                                        ByVal incomingConn As Connector,
                                        ByVal outgoingConn As Connector)
        ' Saves so the link geometry and paths read below are current.
        dgm.Save()

        Dim midX As Integer = 0
        Dim midY As Integer = 0
        Dim existingLink As DiagramLink = Nothing
        Dim preDUID As String = ""
        Dim outDUID As String = ""

        Dim preLeft, preTop, outLeft, outTop As Integer
        For Each dgmObj As DiagramObject In dgm.DiagramObjects
            If dgmObj.ID = incomingConn.ClientID Then
                ' "/" yields a Double and assigning it to Integer rounds it, so (10 + 25) / 2 =
                ' 17.5 becomes 18.
                preLeft = (dgmObj.Left + dgmObj.Right) / 2
                preTop = (dgmObj.Top + dgmObj.Bottom) / 2
                preDUID = GetDUID(dgmObj.Style)
            End If
            If dgmObj.ID = outgoingConn.SupplierID Then
                outLeft = (dgmObj.Left + dgmObj.Right) / 2
                outTop = (dgmObj.Top + dgmObj.Bottom) / 2
                outDUID = GetDUID(dgmObj.Style)
            End If
        Next

        Dim midPath As String = ""

        For Each dgmLink As DiagramLink In dgm.DiagramLinks
            If dgmLink.ConnectorID = incomingConn.ID Then
                existingLink = dgmLink
                If dgmLink.Path = "" Then Exit For
                Dim pathArray As String() = dgmLink.Path.Split(";"c)
                existingLink.Path = ""
                For i As Integer = 0 To pathArray.Length - 1
                    ' The path is split in half. Example: "10:20;30:40;50:60;" splits into four
                    ' items with index 1 as the middle; "10:20;" stays on the existing link,
                    ' "30:40" becomes the midpoint, and "50:60;;" goes to midPath.
                    If i < CInt(pathArray.Length / 2) - 1 Then
                        existingLink.Path += String.Format("{0};", pathArray(i))
                    ElseIf i = CInt(pathArray.Length / 2) - 1 Then
                        ' An empty middle item leaves midX at 0, so the fallback below
                        ' applies.
                        If pathArray(i) = "" Then Continue For
                        ' Each path item is "x:y"; the parts convert implicitly to Integer.
                        midX = pathArray(i).Split(":"c)(0)
                        midY = pathArray(i).Split(":"c)(1)
                    Else
                        midPath += String.Format("{0};", pathArray(i))
                    End If
                Next
                Exit For
            End If
        Next

        ' Without a link for the incoming connector nothing is added to the diagram.
        If existingLink Is Nothing Then Exit Sub
        ' Falls back to the midpoint between the two end centres; a real midpoint x of 0 also
        ' takes this fallback.
        If midX = 0 Then
            midX = (preLeft + outLeft) / 2
            midY = (preTop + outTop) / 2
        End If

        '   Add to diagram object
        Dim dividedDgmObj As DiagramObject = dgm.CreateNewDiagramObject()
        With dividedDgmObj
            .ID = dividedElementID
            ' Makes a 15 by 15 box around the midpoint, with Top above Bottom as elsewhere in
            ' these coordinates.
            .Left = midX - 7
            .Right = midX + 8
            .Top = midY + 7
            .Bottom = midY - 8
            .Sequence = 1
            .Update()
        End With
        ' The new object's DUID is read after Update so the link styles can reference it.
        Dim divDUID As String = GetDUID(dividedDgmObj.Style)

        '   Add to diagram link
        Dim newLink As DiagramLink = dgm.CreateNewDiagramLink()
        With newLink
            .ConnectorID = outgoingConn.ID
            ' The new link draws the outgoing connector from the point (SOID) to the target
            ' (EOID), with zero end offsets and the rest of the existing style minus its DOID
            ' entries.
            .Geometry = String.Format("{0}SX=0;SY=0;EX=0;EY=0;", newLink.GetEdgeString(preLeft, preTop, outLeft, outTop))
            .Style = String.Format("EOID={0};SOID={1};{2}", outDUID, divDUID, RemoveDOIDfromStyle(existingLink.Style))
            ' The new link takes the second half of the original path.
            .Path = midPath
            .Update()
        End With

        '   Update existing link geometry
        Dim Geo As String() = existingLink.Geometry.Split(";"c)
        ' The existing link keeps its geometry except the end offsets EX and EY, which are zeroed
        ' because it now ends at the point.
        existingLink.Geometry = ""
        For Each str As String In Geo
            If str.StartsWith("EX=") Then str = "EX=0"
            If str.StartsWith("EY=") Then str = "EY=0"
            existingLink.Geometry += String.Format("{0};", str)
        Next
        ' The existing link now runs from the source object to the new point.
        existingLink.Style = String.Format("EOID={0};SOID={1};{2}", divDUID, preDUID, RemoveDOIDfromStyle(existingLink.Style))

        existingLink.Update()
        dgm.Reload()
    End Sub

    ''' <summary>
    ''' Returns the value of the first "DUID=" entry in a semicolon-separated style, so
    ''' "DUID=1A2B;BCol=-1" gives "1A2B"; it returns an empty string if there is no such entry.
    ''' </summary>
    Private Function GetDUID(ByVal source As String) As String
        Dim value As String() = source.Split(";"c)
        For Each item As String In value
            If Not item.StartsWith("DUID=") Then Continue For
            Return item.Split("="c)(1)
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Convert the NFSR element to MELLANEX::NFSRInstance.
    ''' </summary>
    Public Function ReplaceNFSRToInstance(ByRef elem As EA.Element, ByRef dgm As Diagram) As Boolean
        Dim p As Package = New Package(elem.PackageID)
        ' The new element starts in the same package as elem and takes its name, with the
        ' MELLANEX::NFSR stereotype.
        Dim instanceElem As EA.Element = p.CreateElement(elem.Name, "MELLANEX::NFSR")
        instanceElem.Update()

        Dim classifierId As Integer
        For Each obj As DiagramObject In dgm.DiagramObjects
            ' Takes the classifier of the first other non-NFSR MELLANEX requirement on the diagram; if
            ' none has one, 0 is passed on.
            If obj.ID = elem.ElementID Then Continue For
            Dim e As EA.Element = MyGetElementByID(obj.ID)
            If IsMELLANEXRequirement(e, False) = False Then Continue For
            If e.Stereotype.Contains("NFSR") = True Then Continue For
            If e.ClassifierID = 0 Then Continue For

            classifierId = e.ClassifierID
            Exit For
        Next

        ' The new element is added to each diagram that shows the chosen classifier, and the
        ' result is that diagram's package.
        Dim relatedPackageID As Integer = FindRelatedDiagramAndAddNewDiagramObject(classifierId, instanceElem.ElementID)
        ' A result of 0 means no diagram was found, so the new element stays in elem's package.
        If relatedPackageID <> 0 Then
            instanceElem.PackageID = relatedPackageID
            instanceElem.Update()
        End If

        ' elem is turned into an Object instance whose classifier is the newly created element.
        elem.Type = "Object"
        elem.Stereotype = "MELLANEX::NFSRInstance"
        elem.StereotypeEx = "MELLANEX::NFSRInstance"
        elem.ClassifierID = instanceElem.ElementID
        elem.Update()
        ' Returns True on every path that reaches here.
        Return True
    End Function

    ''' <summary>
    ''' The procedure to find the diagram which includes element object of baseElementID and
    ''' add new Element object into it.
    ''' </summary>
    ''' <param name="baseElementID">baseElementID</param>
    ''' <param name="elementIDtoAdd">elementIDtoAdd</param>
    ''' <return>New Added Diagram ID</return>
    Public Function FindRelatedDiagramAndAddNewDiagramObject(baseElementID As Integer, elementIDtoAdd As Integer) As Integer
        ' Lists every diagram that contains baseElementID.
        Dim query As String = String.Format("SELECT Diagram_ID FROM t_diagramobjects WHERE Object_ID = {0}", baseElementID)
        Dim q As SQLQuery = New SQLQuery(query)

        If q.IsEmpty() Then Return 0

        Dim relatedPackageID As Integer = 0
        For Each node As XmlNode In q
            ' Each row's InnerText is a Diagram_ID, used to build the Diagram.
            Dim dgm As Diagram = New Diagram(node.InnerText)
            relatedPackageID = dgm.PackageID
            Dim dgmobj As DiagramObject = dgm.CreateNewDiagramObject()
            dgmobj.ID = elementIDtoAdd
            ' Only Right 150 and Bottom -70 are set; Left and Top are left as
            ' CreateNewDiagramObject gives them.
            dgmobj.Right = 150
            dgmobj.Bottom = -70
            dgmobj.Sequence = 1
            dgmobj.Update()
        Next
        ' Returns a package ID, not a diagram ID: the package of the last diagram processed, or 0
        ' when no diagram holds the base element.
        Return relatedPackageID
    End Function
End Class
End Namespace
