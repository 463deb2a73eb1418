Imports System.Xml

Namespace DiagramTools
''' <summary>
''' Class for our DBManager representing elements of diagram
''' </summary>
''' <remarks></remarks>
Friend Class ElementCollection
    Implements IEnumerable


#Region "Class Members"

    'Dictionary of elements of the our diagram with keys of EA element ID's
    Private ReadOnly bDiagramElements As Generic.Dictionary(Of Integer, DiagramObjectData)
    'ID of the diagram
    Private ReadOnly iDiagramID As Integer

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Elements are keyed by ElementId. Dictionary.Add throws on a repeated ID, so each element
    ''' must appear only once in DiagramObjects.
    ''' </summary>
    Public Sub New(ByRef p_xEADiagram As MellanexDiagram, Optional ByVal p_bReadAttributes As Boolean = False)

        bDiagramElements = New Generic.Dictionary(Of Integer, DiagramObjectData)
        iDiagramID = p_xEADiagram.DiagramId

        'Create the list of Id's of elements of this diagram
        Dim l_xIds As New IdSet
        For Each l_xEAObject As DiagramObjectData In p_xEADiagram.DiagramObjects
            bDiagramElements.Add(l_xEAObject.ElementId, l_xEAObject)
            l_xIds.Add(l_xEAObject.ElementId)
        Next

        If Not p_bReadAttributes Then Exit Sub
        If l_xIds.IsEmpty() Then Exit Sub

        'Get Name, Stereotype and Value for all elements
        Dim l_xNodeList As New QueryResult(String.Format("SELECT o.Object_ID, o.Stereotype, o.Name, p.Value FROM t_object o, t_objectproperties p WHERE p.Object_ID = o.Object_ID AND p.Property = 'ID' AND o.Object_ID IN ({0})", l_xIds))
        If l_xNodeList.IsEmpty() Then Exit Sub
        For Each l_xXmlNode As XmlNode In l_xNodeList
            Dim l_xElement As DiagramObjectData = FindElement(CInt(l_xXmlNode.Item("Object_ID").InnerText))
            If l_xElement Is Nothing Then Continue For
            ' FindElementId matches on these three fields.
            l_xElement.Stereotype = l_xXmlNode.Item("Stereotype").InnerText 'stereotype
            l_xElement.TaggedId = l_xXmlNode.Item("Value").InnerText          'MELLANEX ID
            l_xElement.Name = l_xXmlNode.Item("Name").InnerText       'name
        Next

    End Sub

#End Region

#Region "Subs & functions"

    ''' <summary>
    ''' Gets the DBM element by its ID on this diagram.
    ''' </summary>
    ''' <param name="p_iElementID">Integer identifier of the element. Should be equal to 
    ''' the value of the xml node Object_ID got from the database.</param>
    ''' <remarks></remarks>
    Public Function FindElement(ByVal p_iElementID As Integer) As DiagramObjectData
        If Not bDiagramElements.ContainsKey(p_iElementID) Then
            Return Nothing
        Else
            Return bDiagramElements(p_iElementID)
        End If
    End Function

    ''' <summary>
    ''' Saves all elements of the diagram.
    ''' </summary>
    ''' <returns>
    ''' Returns the combined result of saving the elements
    ''' </returns>
    ''' <remarks></remarks>
    Public Function UpdateAll() As Boolean

        UpdateAll = False
        For Each l_xElement As DiagramObjectData In bDiagramElements.Values
            ' Or rather than OrElse, so Save runs for every element. The result is True if any
            ' save returned True.
            UpdateAll = UpdateAll Or l_xElement.Save()
        Next

    End Function

    ''' <summary>
    ''' Shifts the sequence of all elements by the given amount.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ShiftSequences(ByVal amount As Integer)

        ' Only positive shifts are applied. Zero or negative values leave Sequence unchanged.
        If amount < 1 Then Exit Sub

        For Each l_xElement As DiagramObjectData In bDiagramElements.Values
            l_xElement.Sequence = l_xElement.Sequence + amount
        Next

    End Sub

    ''' <summary>
    ''' Gets the element with given ID from the dictionary.
    ''' </summary>
    ''' <param name="p_iElementID">Integer identifier of the element.</param>
    ''' <remarks></remarks>
    Public Function GetElement(ByVal p_iElementID As Integer) As DiagramObjectData

        If bDiagramElements.ContainsKey(p_iElementID) Then
            Return bDiagramElements(p_iElementID)
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Check if element with given ID exists in the dictionary.
    ''' </summary>
    ''' <param name="p_iElementID">Integer identifier of the element. Should be equal to 
    ''' ID of element as "object_ID" got from the data base.</param>
    ''' <remarks></remarks>
    Public Function ContainsElement(ByVal p_iElementID As Integer) As Boolean

        If bDiagramElements.ContainsKey(p_iElementID) Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Function ContainsClassifier(ByVal p_iValue As Integer) As Boolean

        Dim l_xElement As DiagramObjectData
        Dim l_Result As Boolean = False
        ' 0 is never matched here. FindIdByClassifier, by contrast, can match a ClassifierId of 0.
        If p_iValue = 0 Then Return l_Result

        For Each l_xElement In bDiagramElements.Values
            If l_xElement.ClassifierId = p_iValue Then Return True
        Next

        Return l_Result

    End Function

    ''' <summary>
    ''' Finds a component with the given value
    ''' </summary>
    ''' <returns>ID of element</returns>
    ''' <remarks></remarks>
    Public Function FindIdByClassifier(ByVal p_iValue As Integer) As Integer


        For Each l_xElement As DiagramObjectData In bDiagramElements.Values
            If l_xElement.ClassifierId = p_iValue Then Return l_xElement.ElementId
        Next

        ' 0 means no element has this ClassifierId.
        Return 0

    End Function

    Public Function FindElementId(ByVal p_sName As String, ByVal p_sStereotype As String, ByVal p_sID As String) As Integer

        Dim l_Result As Integer

        ' This returns 0 when nothing matches. It works only if the collection was built with
        ' p_bReadAttributes set.
        If p_sName = "" Then Return 0

        For Each l_xElement As DiagramObjectData In bDiagramElements.Values
            If _
            l_xElement.Name = p_sName And
            l_xElement.Stereotype = p_sStereotype And
            l_xElement.TaggedId = p_sID Then

                l_Result = l_xElement.ElementId
                Exit For
            End If
        Next

        Return l_Result

    End Function

    Public Sub AddElement(ByRef p_xAEElement As DiagramObjectData)
        ' An existing ID keeps its first object. The new one is ignored.
        If ContainsElement(p_xAEElement.ElementId) Then Exit Sub
        If p_xAEElement.DiagramId = 0 Then p_xAEElement.DiagramId = iDiagramID
        bDiagramElements.Add(p_xAEElement.ElementId, p_xAEElement)
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Provides the diagram id property.
    ''' </summary>
    Public ReadOnly Property DiagramId As Integer
        Get
            Return iDiagramID
        End Get
    End Property

    ''' <summary>
    ''' Provides the count of elements in the diagram 
    ''' (= count of elements in the dictionary).
    ''' </summary>
    Public ReadOnly Property ElementCount As Integer
        Get
            Return bDiagramElements.Count
        End Get
    End Property

#End Region

#Region "Implemented interfaces"

    ''' <summary>
    ''' Defines an enumerator for this class
    ''' </summary>
    ''' <returns></returns>
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        ' Enumeration yields KeyValuePair(Of Integer, DiagramObjectData) items, not
        ' DiagramObjectData.
        GetEnumerator = bDiagramElements.GetEnumerator
    End Function

    ''' <summary>
    ''' Sets the nesting style (NSL) of all element objects on the diagram
    ''' </summary>
    ''' <param name="p_bNestedStyle">Use nested style</param>
    Public Sub UpdateNestingStyles(ByVal p_bNestedStyle As Boolean)
        Dim l_xEAObjects As New QueryResult(String.Format("SELECT t_diagramobjects.ObjectStyle, t_diagramobjects.Object_ID FROM t_object, t_diagramobjects WHERE t_object.Object_ID = t_diagramobjects.Object_ID AND ((t_object.Object_Type = 'Class' AND t_object.Stereotype LIKE '%Element') OR (t_object.Object_Type = 'Object' AND t_object.Stereotype LIKE '%ElementInstance')) AND t_diagramobjects.Diagram_ID = {0}", iDiagramID))
        If l_xEAObjects.IsEmpty() Then Exit Sub

        Dim l_sTmp As String
        ' ToString reads only the first row. The result is 1 when p_bNestedStyle is set, when that
        ' row contains NSL=0;, or when it has no NSL= at all. Otherwise it is 0, so with
        ' p_bNestedStyle off an NSL=1 found there switches all elements to 0.
        If (Not ((Not p_bNestedStyle) AndAlso (Not l_xEAObjects.ToString.Contains("NSL=0;")))) OrElse (Not l_xEAObjects.ToString.Contains("NSL=")) Then l_sTmp = "1" Else l_sTmp = "0"

        For Each l_xEAObject As XmlNode In l_xEAObjects

            'Find component in dictionary by ID and set the style
            Dim l_component As DiagramObjectData = GetElement(CInt(l_xEAObject("Object_ID").InnerText))
            If l_component Is Nothing Then Continue For

            Dim l_sStyle As String = l_xEAObject("ObjectStyle").InnerText
            ' Only the exact forms NSL=0; and NSL=1; are replaced.
            If l_sStyle.Contains("NSL=") Then
                If l_sTmp = "1" Then
                    l_sStyle = l_sStyle.Replace("NSL=0;", "NSL=1;")
                Else
                    l_sStyle = l_sStyle.Replace("NSL=1;", "NSL=0;")
                End If
            Else
                l_sStyle = l_sStyle & String.Format("NSL={0};", l_sTmp)
            End If

            ' Style is reassigned only when it actually changes.
            If l_component.Style = l_sStyle Then Continue For
            l_component.Style = l_sStyle
        Next
    End Sub

#End Region

End Class
End Namespace
