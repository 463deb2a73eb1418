Imports EA

Namespace MELLANEX
''' <summary>
''' Edits the element's definition, which for an Object instance is its classifier. Name, alias,
''' notes and tagged values are read from and written to that definition, and Update copies ID, name
''' and alias to every instance.
''' </summary>
Friend Class Element
    Private _eaElem As EA.Element
    Private ReadOnly _eaDefinition As EA.Element
    Private ReadOnly _idBeforeEdit As String
    Private ReadOnly _taggedValues As Dictionary(Of String, TaggedValue)
    Private ReadOnly _taggedValuesInitial As Dictionary(Of String, String)
    Public Property Name As String
    Public Property ElementAlias As String
    Public Property ID As String
    Public Property Notes As String

    ReadOnly Property Type As String
        Get
            Return _eaDefinition.MetaType
        End Get
    End Property

    'constructor
    Public Sub New(eaElem As EA.Element)
        'Considering reference, Register an element definition to _eaDefinition.
        If eaElem.Type = "Object" Then
            _eaDefinition = Common.MyGetElementByID(eaElem.ClassfierID)
        Else
            _eaDefinition = eaElem
        End If
        _eaElem = eaElem

        'Tagged values
        _taggedValues = New Dictionary(Of String, TaggedValue)
        _taggedValuesInitial = New Dictionary(Of String, String)
        ' Tag names must be unique on the definition, because Dictionary.Add throws on a repeated
        ' name. The second map keeps the values as loaded so UpdateTaggedValues can skip unchanged
        ' tags.
        For Each myTaggedValue As TaggedValue In _eaDefinition.TaggedValues
            _taggedValues.Add(myTaggedValue.Name, myTaggedValue)
            _taggedValuesInitial.Add(myTaggedValue.Name, myTaggedValue.Value)
        Next

        Name = _eaDefinition.Name
        ElementAlias = _eaDefinition.Alias
        Notes = _eaDefinition.Notes

        'Tagged Value
        ID = GetTaggedValue("ID")
        ' Kept so ConfirmIDNotDuplicate can skip the duplicate check when the ID was not edited.
        _idBeforeEdit = ID
    End Sub

    'Open a dialog about the element
    Public Sub ShowPropertyDialog()
        'Start an element dialog
        Dim elemDialog As ElementDialog = New ElementDialog

        'In that dialog, set information about the element, which should be edited
        elemDialog.SetTargetElement(Me)

        'Show the dialog
        elemDialog.ShowDialog(New ParentWindow())

        'If the element is an ASIL object, the ASIL is determined again considering new connection.
        If Common.IsASILObject(_eaElem) Then
            Dim detASIL As New DetermineASIL()
            detASIL.UpdateElementASIL(_eaElem)
        End If
    End Sub

    'Update the information about the element attribute
    Public Sub Update()
        'Save the information about tagged values
        SetTaggedValue("ID", ID)
        UpdateTaggedValues()

        'Save the information about basic profiles
        _eaDefinition.Name = Name.Trim()
        _eaDefinition.Alias = ElementAlias.Trim()
        _eaDefinition.Notes = Notes

        'Notify the change to EA
        _eaDefinition.Update()
        ' The definition must hold the new name and alias before UpdateInstances runs, because
        ' that step copies them from _eaDefinition into the instances by SQL.
        Common.AdviseElementChange(_eaDefinition.ElementID)

        'Save the change to instances if any
        UpdateInstances()
    End Sub

    Private Sub UpdateTaggedValues()
        'Update tagged values only if the value was changed
        For Each myTaggedValue As TaggedValue In _taggedValues.Values
            ' Tags added with forceAdd are not in the initial map, so they are always saved. The
            ' map is not refreshed after saving, so a later Update saves a changed tag again.
            If _taggedValuesInitial.ContainsKey(myTaggedValue.Name) AndAlso
                _taggedValuesInitial(myTaggedValue.Name) = myTaggedValue.Value Then
                Continue For
            End If
            myTaggedValue.Update()
        Next
    End Sub

    Private Sub UpdateInstances()
        'Do nothing if "UseInstance" option is off
        If Common.g_option.UseInstance = False Then
            Exit Sub
        End If
        'Update the infromation of object properties
        Dim idValue As String = String.Format("'{0}'", ID.Replace("'", "''"))
        ' An empty ID is stored as SQL NULL rather than as an empty string. Single quotes are
        ' doubled, so a'b is written as 'a''b'.
        If ID.Length = 0 Then
            idValue = "NULL"
        End If
        ' These statements change the tables directly rather than through the automation objects,
        ' so each instance is then passed to AdviseElementChange below.
        SQLExecute.Run(String.Format("UPDATE t_objectproperties SET Value = {0} WHERE Property = 'ID' AND Object_ID IN (SELECT Object_ID FROM t_object WHERE Classifier = {1})", idValue, _eaDefinition.ElementID))
        'Update the information of object itself
        SQLExecute.Run(String.Format("UPDATE t_object SET Name = '{0}', Alias = '{1}' WHERE Object_Type = 'Object' AND Classifier = {2}", _eaDefinition.Name.Replace("'", "''"), _eaDefinition.Alias.Replace("'", "''"), _eaDefinition.ElementID))

        'Notify the change to each instance
        Dim instanceSql = String.Format("SELECT Object_ID FROM t_object WHERE Object_Type = 'Object' AND Classifier = {0}", _eaDefinition.ElementID)
        Dim instanceQuery As New SQLQuery(instanceSql)
        If instanceQuery.IsEmpty() Then
            Exit Sub
        End If
        For Each eaNode As Xml.XmlNode In instanceQuery
            Common.AdviseElementChange(CInt(eaNode.InnerText))
        Next
    End Sub

    Public Function GetTaggedValue(name As String) As String
        If Not _taggedValues.ContainsKey(name) Then
            Return ""
        End If
        Return _taggedValues(name).Value
    End Function

    ''' <summary>
    ''' Returns True only when the held value changed, and Nothing is treated as "". The new value
    ''' is saved later by UpdateTaggedValues.
    ''' </summary>
    Public Function SetTaggedValue(name As String, value As String, Optional forceAdd As Boolean = False) As Boolean
        'Avoid null
        If value Is Nothing Then
            value = ""
        End If

        'If the tagged value to set does not exist, just forget
        If Not _taggedValues.ContainsKey(name) Then
            If Not forceAdd Then
                Return False
            End If
            'Forcibly add tagged value information
            Dim myTaggedValue As TaggedValue = _eaDefinition.TaggedValues.AddNew(name, "")
            _taggedValues.Add(name, myTaggedValue)
        End If

        If _taggedValues(name).Value = value Then
            Return False
        End If
        _taggedValues(name).Value = value
        Return True
    End Function

    Public Function ConfirmIDNotDuplicate() As Boolean
        'Just in case
        If _idBeforeEdit = ID Then
            Return True
        End If

        'Check whether the new ID does not conflict with existing ID
        Dim adjuster = New ModelAdjuster()
        Return adjuster.CheckIdDuplicate(_eaDefinition.ElementID, ID)
    End Function

    ''' <summary>
    ''' Counts only Interaction-stereotyped connectors. A connector whose client is this element
    ''' counts as outgoing and any other as incoming, so a self-link counts once as outgoing.
    ''' </summary>
    Public Function HasOnlyOneInteraction() As Boolean
        'Intialization
        Dim countIn = 0
        Dim countOut = 0
        For Each conn As EA.Connector In _eaElem.Connectors
            If conn.Stereotype <> "Interaction" Then
                Continue For
            End If
            If conn.ClientID = _eaElem.ElementID Then
                countOut += 1
            Else
                countIn += 1
            End If
        Next

        If countIn = 1 And countOut = 1 Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Replaces A -&gt; this -&gt; B with one Interaction A -&gt; B and then deletes this element.
    ''' </summary>
    Public Sub ConcatConnectorsAndDeleteIntermediateElement()
        Dim diagramSql = String.Format("SELECT d.Diagram_ID FROM t_diagram d WHERE EXISTS (SELECT 1 FROM t_diagramobjects do1 WHERE do1.Diagram_ID = d.Diagram_ID AND do1.Object_ID = {0})", _eaElem.ElementID)
        Dim sqlQuery As New SQLQuery(diagramSql)

        If sqlQuery.ContainsAnyValue() Then
            ' Every diagram showing the element is saved before the connector is added and
            ' reloaded after its path is set.
            For Each eaNode As Xml.XmlNode In sqlQuery
                Dim dgm As New Diagram(eaNode.InnerText)
                dgm.Save()
            Next
        End If

        ' Checks whether two links exist
        Dim outgoingElementId = 0

        Dim incomingElementId = 0

        Dim incomingConnectorId = 0

        Dim outgoingConnectorId = 0

        Dim currentDgm As Diagram = Diagram.CurrentDiagram()
        For Each conn As EA.Connector In _eaElem.Connectors
            ' Links hidden on the current diagram are ignored. If several visible links run the
            ' same way, the last one listed wins.
            If currentDgm IsNot Nothing Then
                Dim dgmLink As DiagramLink = currentDgm.GetDiagramLinkByID(conn.ConnectorID)
                If dgmLink.IsHidden Then
                    Continue For
                End If
            End If

            If conn.ClientID = _eaElem.ElementID Then
                incomingElementId = conn.SupplierID
                outgoingConnectorId = conn.ConnectorID
            Else
                outgoingElementId = conn.ClientID
                incomingConnectorId = conn.ConnectorID
            End If
        Next

        ' Without a visible link on each side nothing is joined and the element is kept, although
        ' the diagrams have already been saved.
        If incomingElementId = 0 Or outgoingElementId = 0 Then
            Exit Sub
        End If

        ' Create a new connector
        Dim newConn As Connector
        newConn = New Connector(_eaElem, "MELLANEX::Interaction")
        newConn.ClientID = outgoingElementId
        newConn.SupplierID = incomingElementId
        newConn.Update()

        If sqlQuery.ContainsAnyValue() Then
            For Each eaNode As Xml.XmlNode In sqlQuery
                Dim dgm As New Diagram(eaNode.InnerText)

                ' The new path runs through the old bends and the element's centre, so the joined
                ' link keeps the former route.
                UpdatePathInfo(dgm, newConn.ID, incomingConnectorId, outgoingConnectorId)

                dgm.Reload()
            Next
        End If

        ' Removes the relative component
        DeleteElement()
    End Sub

    Private Sub UpdatePathInfo(ByRef dgm As Diagram, newConnectorID As Integer, incomingConnectorID As Integer, outgoingConnectorID As Integer)
        Dim x As Integer
        Dim y As Integer

        For Each obj As DiagramObject In dgm.DiagramObjects
            If obj.ID <> _eaElem.ElementID Then
                Continue For
            End If
            ' This is the centre of the element's box, and CInt rounds .5 to even: Left 100 and
            ' Right 201 give x = 150.
            x = CInt((obj.Left + obj.Right) / 2)
            y = CInt((obj.Top + obj.Bottom) / 2)
        Next
        ' A centre x of 0 is taken to mean the element is not on this diagram, so an element
        ' centred at x = 0 is skipped too.
        If x = 0 Then
            Exit Sub
        End If

        ' Get the path info
        Dim pathInfo As String = ""

        ' Incoming connector
        For Each lnk As DiagramLink In dgm.DiagramLinks
            If lnk.ConnectorID <> incomingConnectorID Then
                Continue For
            End If
            pathInfo = lnk.Path

            Exit For
        Next

        ' The point is written as read from the diagram object, without the sign change that
        ' CreatePointFromPathString applies when reading. The joining relies on each Path being
        ' empty or ending with ";".
        pathInfo &= String.Format("{0}:{1};", x, y)

        ' Outgoing connector
        For Each lnk As DiagramLink In dgm.DiagramLinks
            If lnk.ConnectorID <> outgoingConnectorID Then
                Continue For
            End If
            pathInfo &= lnk.Path

            Exit For
        Next

        'Set the path info
        For Each lnk As DiagramLink In dgm.DiagramLinks
            If lnk.ConnectorID <> newConnectorID Then
                Continue For
            End If
            lnk.Path = pathInfo
            lnk.Update()
            Exit For
        Next
    End Sub

    ''' <summary>
    ''' Failures are not reported to the caller, and the element may remain in the model.
    ''' </summary>
    Public Sub DeleteElement()
        ' Returns if the element is already deleted
        ' This check is required if the element has more than one parent
        On Error GoTo BailOut


        ' Returns if the element is a children
        ' It is cumbersome for me to remove the elements because of the index
        ' Positions of remaining elements change in EA.Collection after element deletion
        If _eaElem.ParentID <> 0 Then
            Dim elemC As EA.Collection = (Common.MyGetElementByID(_eaElem.ParentID)).Elements
            For n As Short = 0 To elemC.Count - 1
                Dim elem As EA.Element = elemC.GetAt(n)
                If elem.ElementID <> _eaElem.ElementID Then
                    Continue For
                End If
                ' The loop stops at the first match, so the indices that shift after DeleteAt are
                ' never read.
                elemC.DeleteAt(n, True)
                Exit Sub
            Next

            Exit Sub
        End If

        ' Top-level elements are removed through their package instead.
        Dim pkg As New Package(_eaElem.PackageID)
        pkg.DeleteElement(_eaElem.ElementID)

        Exit Sub

BailOut:
    End Sub
End Class
End Namespace
