' Wraps one model element for editing. The constructor resolves the element to its classifier: an
' "Object" uses the element named by its ClassifierID. It then copies the classifier's tagged
' values and text fields into editable properties, and Save writes them back, updating only the
' tagged values whose text changed. In an instance model, Save also pushes the new name, alias and
' ID to the objects of that classifier through direct table updates and clears their cached
' copies. JoinInteractions replaces this element, sitting between an incoming and an outgoing
' connector, with one new interaction connector, redraws its path on each diagram showing the
' element, then deletes the element.
Namespace DiagramTools

    Friend Class ElementEditor
        Public Property Name As String
        Public Property [Alias] As String
        Public Property TaggedId As String
        Public Property Notes As String
        Public ReadOnly Property MetaType As String
            Get
                Return classifier.MetaType
            End Get
        End Property

        ''' <summary>
        ''' element is the element passed in, possibly an instance; classifier is the target of all
        ''' reads and writes of name, alias, notes and tags.
        ''' </summary>
        Dim element As EA.Element
        Private ReadOnly classifier As EA.Element
        Private ReadOnly originalId As String
        ''' <summary>
        ''' Both dictionaries are keyed by tag name, so Add in the constructor throws if the
        ''' classifier has two tags with the same name. originalValues keeps the loaded values so
        ''' unchanged tags are not written back.
        ''' </summary>
        Private ReadOnly taggedValues As Dictionary(Of String, EA.TaggedValue)
        Private ReadOnly originalValues As Dictionary(Of String, String)

        Public Sub New(source As EA.Element)
            If source.Type = "Object" Then
                classifier = AppState.GetCachedElement(source.ClassifierID)
            Else
                classifier = source
            End If
            element = source
            taggedValues = New Dictionary(Of String, EA.TaggedValue)
            originalValues = New Dictionary(Of String, String)

            For Each tag As EA.TaggedValue In classifier.TaggedValues
                taggedValues.Add(tag.Name, tag)
                originalValues.Add(tag.Name, tag.Value)
            Next

            Name = classifier.Name
            [Alias] = classifier.Alias
            Notes = classifier.Notes

            ' GetTaggedValue yields "" when there is no ID tag, so TaggedId and originalId are
            ' never Nothing here.
            TaggedId = GetTaggedValue("ID")
            originalId = TaggedId
        End Sub

        Public Sub OpenEditDialog()
            Using dialog As ElementDialog = New ElementDialog()
                dialog.SetElement(Me)

                dialog.ShowDialog(New ProcessWindow())
            End Using

            ' This runs after the dialog closes, whatever the dialog did with the element.
            If AppState.IsRequirementOrDecisionPoint(element) Then
                Dim traverser As ElementTraverser = New ElementTraverser()
                traverser.Run(element)
            End If
        End Sub

        Public Sub Save()
            ' Without createIfMissing, an edited TaggedId is dropped if the classifier has no ID
            ' tag. This step only changes the in-memory value, and UpdateChangedTaggedValues then
            ' persists it.
            SetTaggedValue("ID", TaggedId)
            UpdateChangedTaggedValues()
            classifier.Name = Name.Trim()
            classifier.Alias = [Alias].Trim()
            classifier.Notes = Notes
            classifier.Update()

            ' The cached copy is invalidated after Update so that later GetCachedElement calls
            ' read the saved values.
            AppState.InvalidateElement(classifier.ElementID)
            UpdateInstances()
        End Sub

        Private Sub UpdateChangedTaggedValues()
            For Each tag As EA.TaggedValue In taggedValues.Values
                ' A tag missing from originalValues was created by SetTaggedValue with
                ' createIfMissing, so it is always updated.
                If originalValues.ContainsKey(tag.Name) Then
                    If originalValues(tag.Name) = tag.Value Then Continue For
                End If

                tag.Update()
            Next
        End Sub

        Private Sub UpdateInstances()
            If AppState.Project.IsInstanceModel = False Then Return
            Dim idValue As String = String.Format("'{0}'", AppState.EscapeQuotes(TaggedId))
            ' An empty ID is stored as NULL rather than as a quoted empty string.
            If TaggedId.Length = 0 Then idValue = "NULL"
            Database.ExecuteSql(String.Format("UPDATE t_objectproperties SET Value = {0} WHERE Property = 'ID' AND Object_ID IN (SELECT Object_ID FROM t_object WHERE Classifier = {1})", idValue, classifier.ElementID))
            ' The name and alias come from the classifier, which Save has already trimmed.
            Database.ExecuteSql(String.Format("UPDATE t_object SET Name = '{0}', Alias = '{1}' WHERE Object_Type = 'Object' AND Classifier = {2}", AppState.EscapeQuotes(classifier.Name), AppState.EscapeQuotes(classifier.Alias), classifier.ElementID))

            Dim query As String = String.Format("SELECT Object_ID FROM t_object WHERE Object_Type = 'Object' AND Classifier = {0}", classifier.ElementID)
            Dim result As New QueryResult(query)
            If result.IsEmpty() = True Then Return

            ' Each row's text is an Object_ID, used to drop that instance from the cache.
            For Each row As Xml.XmlNode In result
                AppState.InvalidateElement(CInt(row.InnerText))
            Next
        End Sub
        Public Function GetTaggedValue(tagName As String) As String
            If taggedValues.ContainsKey(tagName) = False Then Return ""
            Return taggedValues(tagName).Value
        End Function
        ''' <summary>
        ''' Returns True only when the stored value actually changes, and nothing is persisted until
        ''' Save. Nothing is treated as "", so setting "" on a newly created tag returns False.
        ''' </summary>
        Public Function SetTaggedValue(tagName As String, value As String, Optional createIfMissing As Boolean = False) As Boolean
            If value Is Nothing Then value = ""
            If taggedValues.ContainsKey(tagName) = False Then
                If createIfMissing = False Then Return False
                Dim tag As EA.TaggedValue = CType(classifier.TaggedValues.AddNew(tagName, ""), EA.TaggedValue)
                taggedValues.Add(tagName, tag)
            End If
            If taggedValues(tagName).Value = value Then Return False
            taggedValues(tagName).Value = value
            Return True
        End Function
        Public Function IsIdAvailable() As Boolean
            ' An ID left as loaded is accepted even if another element shares it.
            If originalId = TaggedId Then Return True

            Dim layout As DiagramLayout = New DiagramLayout()

            Return layout.IsIdUnique(classifier.ElementID, TaggedId)
        End Function
        ''' <summary>
        ''' Only connectors with stereotype "Interaction" count, and one whose client is this
        ''' element is outgoing. For example, one in and one out gives True, while one in and two
        ''' out gives False.
        ''' </summary>
        Public Function HasOneInteractionEachWay() As Boolean
            Dim incoming As Integer = 0
            Dim outgoing As Integer = 0
            For Each connector As EA.Connector In element.Connectors
                If connector.Stereotype <> "Interaction" Then
                    Continue For
                End If
                If connector.ClientID = element.ElementID Then
                    outgoing = outgoing + 1
                Else
                    incoming = incoming + 1
                End If
            Next

            If incoming = 1 And outgoing = 1 Then Return True
            Return False
        End Function

        Public Sub JoinInteractions()

            ' These diagrams are saved first so that their current layout is stored before the
            ' connectors change. The result is iterated again after the new connector exists.
            Dim query As String = String.Format("SELECT d.Diagram_ID FROM t_diagram d WHERE EXISTS (SELECT 1 FROM t_diagramobjects do1 WHERE do1.Diagram_ID = d.Diagram_ID AND do1.Object_ID = {0})", element.ElementID)
            Dim diagrams As QueryResult = New QueryResult(query)


            If diagrams.HasRows() Then
                For Each row As Xml.XmlNode In diagrams
                    Dim diagram As MellanexDiagram = New MellanexDiagram(row.InnerText)

                    diagram.SaveDiagram()
                Next

            End If

            Dim clientId As Integer = 0
            Dim supplierId As Integer = 0
            Dim incomingId As Integer = 0
            Dim outgoingId As Integer = 0

            Dim currentDiagram As MellanexDiagram = MellanexDiagram.FromCurrentDiagram()


            ' Unlike HasOneInteractionEachWay, this loop does not filter by stereotype. It skips
            ' links hidden on the current diagram, and when several connectors run the same way,
            ' the last one wins.
            For Each connector As EA.Connector In element.Connectors
                If currentDiagram IsNot Nothing Then
                    Dim link As DiagramLinkWrapper = currentDiagram.FindOrAddLink(connector.ConnectorID)
                    If link.IsHidden Then Continue For
                End If
                If connector.ClientID = element.ElementID Then
                    supplierId = connector.SupplierID
                    outgoingId = connector.ConnectorID
                Else
                    clientId = connector.ClientID
                    incomingId = connector.ConnectorID
                End If
            Next

            ' Both ends are required; otherwise nothing is created and the element is kept.
            If supplierId = 0 Or clientId = 0 Then Return
            Dim interaction As ConnectorWrapper = New ConnectorWrapper(element, "MELLANEX::Interaction")
            interaction.ClientId = clientId
            interaction.SupplierId = supplierId
            interaction.CommitChanges()

            If diagrams.HasRows() Then
                For Each row As Xml.XmlNode In diagrams
                    Dim diagram As MellanexDiagram = New MellanexDiagram(row.InnerText)

                    RerouteLink(diagram, interaction.ConnectorId, incomingId, outgoingId)
                    diagram.ReloadDiagram()
                Next
            End If

            DeleteFromParent()
        End Sub


        ''' <summary>
        ''' Builds the new path from the incoming link's path, then the element's centre point, then
        ''' the outgoing link's path, and assigns it to the new connector's link.
        ''' </summary>
        Private Sub RerouteLink(ByRef diagram As MellanexDiagram, newConnectorId As Integer, incomingId As Integer, outgoingId As Integer)

            Dim centerX As Integer
            Dim centerY As Integer

            For Each obj As DiagramObjectData In diagram.DiagramObjects
                If obj.ElementId <> element.ElementID Then Continue For
                ' For example, Left 100, Right 200, Top 50 and Bottom 90 give the centre 150:70. A
                ' midpoint such as 150.5 is rounded by CInt to the even value 150.
                centerX = CInt((obj.Left + obj.Right) / 2)
                centerY = CInt((obj.Top + obj.Bottom) / 2)
            Next
            ' If the element is not found on this diagram, the centre stays 0 and the new link
            ' keeps its default path.
            If centerX = 0 Then Return

            Dim path As String = ""
            For Each link As DiagramLinkWrapper In diagram.DiagramLinks
                If link.ConnectorId <> incomingId Then Continue For
                path = link.Path
                Exit For
            Next
            ' Points use the "x:y;" form, so the centre joins the two path strings as one more
            ' point.
            path &= String.Format("{0}:{1};", centerX, centerY)

            For Each link As DiagramLinkWrapper In diagram.DiagramLinks
                If link.ConnectorId <> outgoingId Then Continue For
                path &= link.Path
                Exit For
            Next

            For Each link As DiagramLinkWrapper In diagram.DiagramLinks
                If link.ConnectorId <> newConnectorId Then Continue For
                link.Path = path
                link.Save()
                Exit For
            Next
        End Sub

        Public Sub DeleteFromParent()
            ' Any error while deleting jumps to done and ends the sub without reporting it.
            On Error GoTo done

            ' An element with no parent element sits directly in a package; a nested element is
            ' removed from its parent's Elements collection instead.
            If element.ParentID = 0 Then
                Dim package As PackageHandle = New PackageHandle(element.PackageID)
                package.DeleteElement(element.ElementID)
                Return
            End If
            Dim siblings As EA.Collection = AppState.GetCachedElement(element.ParentID).Elements
            ' Only the first sibling with this ElementID is deleted, after which the sub returns.
            For index As Short = 0 To CShort(siblings.Count - 1)
                Dim sibling As EA.Element = CType(siblings.GetAt(index), EA.Element)
                If sibling.ElementID <> element.ElementID Then Continue For
                siblings.DeleteAt(index, True)
                Return
            Next
done:
        End Sub
    End Class

End Namespace
