' Wraps a requirement element and, when the element is an instance, the classifier that serves as
' its definition, loading the definition's fields into properties. The constructor merges tagged
' values from the definition and then the element into one name-keyed table. It records each tag's
' value as loaded, so UpdateAttributes writes back only the changed tags. Update pushes the
' properties into the definition, updates ASIL and instances as options dictate, and may renumber
' related requirements when the ID changed. GetAttribute and SetAttribute read and write that
' table, handling memo tags whose text lives in Notes.
Namespace MELLANEX
Friend Class MyRequirement

    ''' <summary>
    ''' _eaElem is the element as given. _eaDefinition is that same element, or its classifier for
    ''' an SRInstance, or Nothing when an instance has no classifier.
    ''' </summary>
    Protected _eaElem As EA.Element
    Protected _eaDefinition As EA.Element
    ''' <summary>
    ''' Tagged values by name, where element tags replace definition tags except ID and isolated;
    ''' _taggedValuesInitial holds each tag's value as loaded, "&lt;memo&gt;" marking memo tags.
    ''' </summary>
    Private ReadOnly _taggedValues As Dictionary(Of String, EA.TaggedValue)
    Private ReadOnly _taggedValuesInitial As Dictionary(Of String, String)
    Private _isolated As Boolean
    ''' <summary>
    ''' The ID as loaded, compared by Update and ConfirmIDNotDuplicate to detect an edit.
    ''' </summary>
    Private ReadOnly _idBeforeEdit As String

    Public Property Name As String
    Public Property ElementAlias As String
    Public Property ID As String
    Public Property Notes As String
    Public Property Asil As ASIL
    Public Property Mark As String
    Public Property BaseInstance As String

    Public Property Type() As String
        Get
            If _eaDefinition Is Nothing Then
                Return ""
            End If

            Return _eaDefinition.Stereotype
        End Get

        Set(value As String)
            ' With user-friendly names on, the incoming value is a display name and is converted
            ' to a stereotype before it is stored.
            If g_option.ShowUserFriendlyName Then
                value = g_option.RequirementTypes.GetStereotype(value)
            End If

            _eaDefinition.Stereotype = value
            _eaDefinition.StereotypeEx = value

            Dim reqType As RequirementType = g_option.RequirementTypes(value)
            ' An unknown type keeps the new stereotype but leaves the appearance unchanged.
            If reqType Is Nothing Then
                Return
            End If
            Dim color As Integer = reqType.Color.ToInteger()
            _eaDefinition.SetAppearance(1, 0, color)

        End Set
    End Property


    Public Property Isolated() As String
        Get
            ' Gives "true" or "false" in lower case.
            Return _isolated.ToString().ToLower()
        End Get

        Set(value As String)
            If value = "" Then
                _isolated = False
                Return
            End If

            ' A value that does not parse leaves _isolated False, because TryParse sets its result
            ' to False on failure.
            Boolean.TryParse(value, _isolated)
        End Set
    End Property

    Public ReadOnly Property DisplayTypeName As String
        Get
            If g_option.ShowUserFriendlyName Then
                ' This branch tests the element's stereotype, while the other reads the
                ' definition's.
                If IsNFSR() Then
                    Return My.Resources.TYPE_NFSR
                Else
                    Return g_option.RequirementTypes.GetDisplayName(_eaDefinition.Stereotype)

                End If
            Else
                Return Type
            End If

        End Get
    End Property


    Public Sub New(elem As EA.Element)
        _taggedValues = New Dictionary(Of String, EA.TaggedValue)
        _taggedValuesInitial = New Dictionary(Of String, String)

        _eaElem = elem

        ' An instance takes its data from its classifier; without one, the constructor stops with
        ' no definition, no tagged values and unset properties, and IsValid returns False.
        If elem.Stereotype.Contains("SRInstance") Then

            If elem.ClassifierID = 0 Then
                Return
            End If

            _eaDefinition = MyGetElementByID(elem.ClassifierID)
        Else
            _eaDefinition = _eaElem
        End If


        If _eaDefinition IsNot Nothing Then
            For Each taggedValue As EA.TaggedValue In _eaDefinition.TaggedValues
                ' Definition tags are read first, so ID and isolated come from the definition
                ' whenever it has them.
                If Not ShouldManageAsTaggedList(taggedValue.Name, True) Then
                    Continue For
                End If

                If _taggedValues.ContainsKey(taggedValue.Name) Then
                    Continue For
                End If

                _taggedValues.Add(taggedValue.Name, taggedValue)
                _taggedValuesInitial.Add(taggedValue.Name, taggedValue.Value)
            Next
        End If


        ' Element tags come second and replace definition tags of the same name, except ID and
        ' isolated, which ShouldManageAsTaggedList rejects once present. When the element is its
        ' own definition, this loop sees the same tags again.
        For Each taggedValue As EA.TaggedValue In _eaElem.TaggedValues
            If Not ShouldManageAsTaggedList(taggedValue.Name, False) Then
                Continue For
            End If

            If _taggedValues.ContainsKey(taggedValue.Name) Then
                _taggedValues(taggedValue.Name) = taggedValue
                _taggedValuesInitial(taggedValue.Name) = taggedValue.Value
            Else
                _taggedValues.Add(taggedValue.Name, taggedValue)
                _taggedValuesInitial.Add(taggedValue.Name, taggedValue.Value)
            End If
        Next

        If _eaDefinition Is Nothing Then
            Return
        End If

        Name = _eaDefinition.Name
        ElementAlias = _eaDefinition.Alias

        ID = GetAttribute("ID")
        Notes = _eaDefinition.Notes

        ' Going through the setter turns a missing or unparsable tag into False.
        Isolated = GetAttribute("isolated")
        Asil = New ASIL(_eaElem, _eaDefinition)

        Mark = GetAttribute("mark")
        BaseInstance = GetAttribute("BaseInstance")

        ' Taken after ID is loaded, so any later change to ID can be detected.
        _idBeforeEdit = ID

    End Sub

    ''' <summary>
    ''' ASIL and ASIL2 never enter the table. Example: definition ID "R1" and element ID "X" leave
    ''' "R1", because the element's ID is rejected once present.
    ''' </summary>
    Private Function ShouldManageAsTaggedList(tagName As String, isDefinition As Boolean) As Boolean
        If tagName = "ASIL" Then
            Return False

        ElseIf tagName = "ASIL2" Then
            Return False

        ElseIf tagName = "ID" Or tagName = "isolated" Then
            If isDefinition Then
                Return True

            ElseIf Not _taggedValues.ContainsKey(tagName) Then
                Return True
            End If

            Return False
        End If

        Return True
    End Function


    Public Function Update(Optional silent As Boolean = False) As Boolean
        If _eaDefinition Is Nothing Then
            ' There is nothing to write without a definition, but the call still reports success.
            Return True
        End If

        Dim adjuster As ModelAdjuster = New ModelAdjuster()

        If g_option.AutoInheritASIL Then
            adjuster.UpdateASILs(_eaDefinition, Asil, False)
        End If

        ' Changed tags are written before the element itself is saved.
        UpdateAttributes()

        ' Name and alias are trimmed on save; notes are stored as they are.
        _eaDefinition.Name = Name.Trim()
        _eaDefinition.Alias = ElementAlias.Trim()
        _eaDefinition.Notes = Notes

        _eaDefinition.Update()
        Asil.Update()

        If g_option.UseInstance Then
            Dim color As Integer = -1
            Dim reqType As RequirementType = g_option.RequirementTypes(Type)
            If reqType IsNot Nothing Then
                color = reqType.Color.ToInteger()
            End If
            adjuster.UpdateInstances(_eaDefinition, ID)
        End If

        ' Related IDs are renumbered only when the ID changed, the option is on and the definition
        ' has connectors; silent skips the question.
        If _idBeforeEdit <> ID AndAlso g_option.AutoID_AddParentID AndAlso (_eaDefinition.Connectors.Count > 0) Then
            If silent OrElse MyMsgBox.Question(My.Resources.MSG_UPDATE_RELATEDID) Then
                adjuster.DeleteIDOfRequirements(_eaDefinition, New IDList())
                adjuster.ResetIDOfRequirements(_eaDefinition, New IDList())
            End If
        End If

        Me.AdviseChange()
        Return True
    End Function

    Private Sub UpdateAttributes()
        SetAttribute("ID", ID)
        SetAttribute("isolated", Isolated)
        SetAttribute("mark", Mark)
        SetAttribute("BaseInstance", BaseInstance)

        For Each pair As EA.TaggedValue In _taggedValues.Values
            If Not _taggedValuesInitial.ContainsKey(pair.Name) Then
                Continue For
            End If

            ' Unchanged tags are skipped, but memo tags are always written, because their text
            ' sits in Notes, which this comparison does not see.
            If (_taggedValuesInitial(pair.Name) = pair.Value) And (pair.Value <> "<memo>") Then
                Continue For
            End If

            pair.Update()
        Next
    End Sub

    Public Function GetAttribute(name As String) As String
        If Not _taggedValues.ContainsKey(name) Then
            Return ""
        End If

        ' Memo tags keep their text in Notes rather than in Value.
        If (_taggedValuesInitial(name) = "<memo>") Then
            Return _taggedValues(name).Notes
        Else
            Return _taggedValues(name).Value
        End If

    End Function

    Public Function SetAttribute(name As String, value As String, Optional forceAdd As Boolean = False) As Boolean
        If value Is Nothing Then
            value = ""
        End If

        If Not _taggedValues.ContainsKey(name) Then
            If Not forceAdd Then
                Return False
            End If

            ' forceAdd creates the tag on the definition with an initial value of "", so a later
            ' non-empty value counts as a change.
            Dim newTagValue As EA.TaggedValue = _eaDefinition.TaggedValues.AddNew(name, "")
            _taggedValues.Add(name, newTagValue)
            _taggedValuesInitial.Add(name, "")
        End If

        ' Memo tags return True every time, changed or not.
        If _taggedValuesInitial(name) = "<memo>" Then
            _taggedValues(name).Value = "<memo>"
            _taggedValues(name).Notes = value

            Return True
        End If

        ' True only when a stored value actually changes; an unchanged value, or an absent tag
        ' without forceAdd, gives False.
        If _taggedValues(name).Value = value Then
            Return False
        Else
            _taggedValues(name).Value = value
            Return True
        End If

    End Function

    Public Function IsInstance() As Boolean
        If _eaDefinition Is Nothing Then
            Return False
        End If

        ' An element that is its own definition is not an instance.
        If _eaElem.ElementID = _eaDefinition.ElementID Then
            Return False
        End If

        Return True
    End Function

    Public Function IsValid() As Boolean
        If _eaDefinition Is Nothing Then
            Return False
        End If

        If _eaElem Is Nothing Then
            Return False
        End If

        Return True
    End Function

    Public Sub AdviseChange()
        AdviseElementChange(_eaDefinition.ElementID)
        AdviseElementChange(_eaElem.ElementID)
    End Sub

    Public Overridable Function IsNFSR() As Boolean
        If _eaElem.Stereotype.Contains("NFSR") Then
            Return True
        End If

        If _eaElem.Stereotype.Contains("NFSRInstance") Then
            Return True
        End If

        Return False
    End Function

    Public Function HasUpperLevelRequirement() As Boolean
        For Each partner As EA.Connector In _eaDefinition.Connectors
            ' A Nesting connector whose client is the definition counts as an upper-level link.
            If partner.Type = "Nesting" And partner.ClientID = _eaDefinition.ElementID Then
                Return True
            End If
        Next

        Return False
    End Function

    Public Function ConfirmIDNotDuplicate() As Boolean
        ' An unchanged ID passes without querying the model.
        If _idBeforeEdit = ID Then
            Return True
        End If

        Dim adjuster As ModelAdjuster = New ModelAdjuster()
        Return adjuster.CheckIdDuplicate(_eaDefinition.ElementID, ID)
    End Function

    Public Function IsSafetyGoal() As Boolean
        ' Type is the definition's raw stereotype, so this test does not depend on the
        ' user-friendly name setting.
        If Type = "SG" Then
            Return True
        End If

        Return False
    End Function

End Class
End Namespace
