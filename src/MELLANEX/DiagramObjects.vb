' Gathers a diagram's shapes into a dictionary keyed by element ID and answers lookups by element,
' by classifier, or by name, type and model ID together. The constructor can also fill each
' shape's Name, ElementType and ModelID from t_object and t_objectproperties, and the name-based
' lookup only finds shapes loaded that way. SlidePos, Add and SwitchSelectable change shapes in
' memory only; UpdateAll then writes each modified shape through DiagramObject.Update.
Imports System.Collections
Imports System.Xml

Namespace MELLANEX
Class DiagramObjects
    Implements IEnumerable
    ''' <summary>
    ''' Keyed by element ID, so one element can appear only once per collection.
    ''' </summary>
    Private ReadOnly _list As Generic.Dictionary(Of Integer, DiagramObject)
    Private ReadOnly _diagramID As Integer

    ' Constructors
    Public Sub New(ByRef diagram As Diagram, Optional getAdditionalInformation As Boolean = False)
        _list = New Generic.Dictionary(Of Integer, DiagramObject)
        _diagramID = diagram.ID

        Dim elementList As New IDList

        For Each diagramObject As DiagramObject In diagram.DiagramObjects
            ' Dictionary.Add throws on a repeated key, so the diagram's shapes must have distinct
            ' element IDs.
            _list.Add(diagramObject.ID, diagramObject)
            elementList.Add(diagramObject.ID) ' we will later load more info
        Next

        ' Return if we don't have to load more information
        If Not getAdditionalInformation Then Return

        ' General info from elements, needed for additional info about elements and diagramObjects
        If elementList.IsEmpty Then Return
        ' Only elements that have an 'ID' property row are returned, so all others keep Nothing in
        ' the three XML-loaded fields; the IN list is the string form of elementList.
        Dim sqlQuery As New SQLQuery(String.Format("SELECT o.Object_ID, o.Stereotype, o.Name, p.Value FROM t_object o, t_objectproperties p WHERE p.Object_ID = o.Object_ID AND p.Property = 'ID' AND o.Object_ID IN ({0})", elementList))
        If sqlQuery.IsEmpty Then Return

        ' Each result row is an XmlNode whose child elements are named after the selected columns.
        For Each node As XmlNode In sqlQuery
            Dim dgmObj As DiagramObject = FindByElementID(CInt(node.Item("Object_ID").InnerText))
            If dgmObj Is Nothing Then Continue For
            dgmObj.ElementType = node.Item("Stereotype").InnerText
            dgmObj.ModelID = node.Item("Value").InnerText
            dgmObj.Name = node.Item("Name").InnerText
        Next
    End Sub

    Public Function FindByElementID(ByVal elementID As Integer) As DiagramObject
        If Not _list.ContainsKey(elementID) Then Return Nothing
        Return _list.Item(elementID)
    End Function

    ReadOnly Property DiagramID() As Integer
        Get
            Return _diagramID
        End Get
    End Property

    ReadOnly Property Count() As Integer
        Get
            Return _list.Count
        End Get
    End Property

    ' If changed update database
    Public Function UpdateAll() As Boolean
        Dim changed As Boolean = False
        For Each dgmObj As DiagramObject In _list.Values
            ' Uses Or rather than OrElse, so every shape's Update runs even after an earlier one
            ' has reported a change.
            changed = changed Or dgmObj.Update()
        Next
        Return changed
    End Function

    ' Move the diagramobject 'x' positions to the right
    Public Sub SlidePos(ByVal offset As Integer)
        ' Adds the offset to every shape's Sequence, not to its coordinates, and values below 1 do
        ' nothing; each change goes through the setter, so UpdateAll will write it.
        If offset < 1 Then Return

        For Each dgmObj As DiagramObject In _list.Values
            dgmObj.Sequence += offset
        Next
    End Sub

    ' Return type is DiagramObject
    Public Function GetByElementID(ByVal elementID As Integer) As DiagramObject
        If _list.ContainsKey(elementID) Then Return _list.Item(elementID)
        Return Nothing
    End Function

    ' Return type is boolean
    Public Function Exists(ByVal elementID As Integer) As Boolean
        If _list.ContainsKey(elementID) Then
            Return True
        Else
            Return False
        End If
    End Function

    ' Return type is Boolean
    Public Function ExistsByClassifier(ByVal classifierID As Integer) As Boolean
        ' A classifierID of 0 means no classifier, so it never matches.
        If classifierID = 0 Then Return False
        For Each dgmObj As DiagramObject In _list.Values
            If dgmObj.ClassifierID = classifierID Then Return True
        Next
        Return False
    End Function

    ' Return type is ElementID (integer)
    Public Function GetElementIDByClassifier(ByVal classifierID As Integer) As Integer
        ' Unlike ExistsByClassifier, 0 is not rejected here, so it returns a shape whose
        ' ClassifierID is still 0; no match gives 0.
        For Each dgmObj As DiagramObject In _list.Values
            If dgmObj.ClassifierID = classifierID Then Return dgmObj.ID
        Next
        Return 0
    End Function

    ' Return type is ElementID
    Public Function GetElementIDByNameAndTypeAndID(ByVal name As String, ByVal type As String, ByVal id As String) As Integer
        ' An empty name returns 0; all three values must equal the fields loaded by the
        ' constructor.
        If name = "" Then Return 0
        For Each dgmObj As DiagramObject In _list.Values
            If dgmObj.Name = name And dgmObj.ElementType = type And dgmObj.ModelID = id Then Return dgmObj.ID
        Next
        Return 0
    End Function

    Public Sub Add(ByRef dgmObj As DiagramObject)
        ' A shape already present under the same element ID is silently ignored, keeping the first
        ' one.
        If Exists(dgmObj.ID) Then Return
        ' Filling DiagramID through its setter marks the shape modified, so a shape built with
        ' New() is inserted by the next UpdateAll.
        If dgmObj.DiagramID = 0 Then dgmObj.DiagramID = _diagramID
        _list.Add(dgmObj.ID, dgmObj)
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        ' Enumerating yields KeyValuePair(Of Integer, DiagramObject) entries, not DiagramObject
        ' values.
        Return _list.GetEnumerator
    End Function

    Public Sub SwitchSelectable(ByVal forceUnselect As Boolean)
        ' Selects the stored styles of this diagram's Class shapes whose stereotype ends in
        ' Element and Object shapes whose stereotype ends in ElementInstance.
        Dim sql As String = String.Format("SELECT t_diagramobjects.ObjectStyle, t_diagramobjects.Object_ID FROM t_object, t_diagramobjects WHERE t_object.Object_ID = t_diagramobjects.Object_ID AND ((t_object.Object_Type = 'Class' AND t_object.Stereotype LIKE '%Element') OR (t_object.Object_Type = 'Object' AND t_object.Stereotype LIKE '%ElementInstance')) AND t_diagramobjects.Diagram_ID = {0}", _diagramID)
        Dim sqlQuery As New SQLQuery(sql)
        If sqlQuery.IsEmpty Then Return

        Dim nsl As String
        Const PROPERTIES_SEPARATOR As Char = ";"c
        Const VALUES_SEPARATOR As Char = "="c

        ' Find out which nsl has to be applied to this diagram
        ' This is that the history is useful
        If forceUnselect OrElse sqlQuery.ToString.Contains("NSL=0" & PROPERTIES_SEPARATOR) OrElse Not sqlQuery.ToString.Contains("NSL" & VALUES_SEPARATOR) Then
            nsl = "1"
        Else
            nsl = "0"
        End If

        ' Loop into properties of objects and apply 'nsl'
        For Each xmlNode As XmlNode In sqlQuery
            Dim dgmObj As DiagramObject = GetByElementID(CInt(xmlNode.Item("Object_ID").InnerText))
            If dgmObj Is Nothing Then Continue For
            ' The stored ObjectStyle is used instead of dgmObj.Style, so unsaved style edits in
            ' memory are replaced.
            Dim objstyle As String = xmlNode.Item("ObjectStyle").InnerText
            If objstyle.Contains("NSL" & VALUES_SEPARATOR) Then
                If nsl = "1" Then
                    objstyle = objstyle.Replace("NSL=0" & PROPERTIES_SEPARATOR, "NSL=1" & PROPERTIES_SEPARATOR)
                Else
                    objstyle = objstyle.Replace("NSL=1" & PROPERTIES_SEPARATOR, "NSL=0" & PROPERTIES_SEPARATOR)
                End If
            Else
                ' Appends directly to the existing text, so "A=1;" becomes "A=1;NSL=1;".
                objstyle += String.Format("NSL={0}{1}", nsl, PROPERTIES_SEPARATOR)
            End If
            If dgmObj.Style = objstyle Then Continue For
            ' Only the in-memory style changes here; UpdateAll writes it to the database.
            dgmObj.Style = objstyle
        Next
    End Sub
End Class
End Namespace
