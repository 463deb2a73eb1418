' Runs a SQL query through the repository and wraps the XML it returns. The constructor keeps the
' EADATA/Dataset_0/Data element, whose child elements are the result rows. It leaves that element
' Nothing when the text has no <Data> tag, and Count, IsEmpty, GetValue and GetIDs treat that as
' no rows. Enumeration walks the rows.
Imports System.Xml

Namespace MELLANEX
Friend Class SQLQuery
    Implements IEnumerable

    Private ReadOnly _xmlNode As XmlNode

    Public Sub New(ByVal sql As String)
        Dim xmlString As String
        _xmlNode = Nothing
        xmlString = g_repository.SQLQuery(sql)

        If Not xmlString.Contains("<Data>") Then
            Return
        End If

        Dim xmlDoc As New XmlDocument
        xmlDoc.LoadXml(xmlString)
        _xmlNode = xmlDoc("EADATA")("Dataset_0")("Data")
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            If (_xmlNode Is Nothing) Then
                Return 0
            End If
            Return _xmlNode.ChildNodes.Count
        End Get
    End Property

    Public Function ContainsAnyValue() As Boolean
        If (_xmlNode Is Nothing) Then
            Return False
        End If
        If (Count = 0) Then
            Return False
        End If
        Return True
    End Function

    Public Function IsEmpty() As Boolean
        Return Not (ContainsAnyValue())
    End Function

    ''' <summary>
    ''' One row yields its whole trimmed text; with several rows only the first row's text is
    ''' returned.
    ''' </summary>
    Public Overrides Function ToString() As String
        If Not (_xmlNode.HasChildNodes) Then
            Return ""
        ElseIf (_xmlNode.ChildNodes.Count = 1) Then
            Return _xmlNode.InnerText.Trim()
        Else
            Return _xmlNode.FirstChild.InnerText.Trim()
        End If
    End Function

    ''' <summary>
    ''' paths is a comma-separated chain of child names, such as "Row" or "Row,Value". Each step
    ''' takes the first child element with that name, and a missing step yields empty text.
    ''' </summary>
    Public Function GetValue(ByVal paths As String) As String
        Dim currentNode As XmlNode
        Dim path As String

        currentNode = _xmlNode
        If currentNode Is Nothing Then Return ""
        For Each path In paths.Split(","c)
            currentNode = currentNode(path.Trim())
            If currentNode Is Nothing Then
                Return ""
            End If
        Next
        Return currentNode.InnerText
    End Function

    Public Function GetIDs() As IDList
        Dim ids As New IDList

        If (_xmlNode Is Nothing) Then
            Return ids
        End If
        For Each xmlNode As XmlNode In _xmlNode
            Call ids.Add(xmlNode.InnerText)
        Next
        Return ids
    End Function

    ''' <summary>
    ''' Copies the rows into an array and sorts it with MyXMLComparer on the two given keys.
    ''' </summary>
    Public Function SortAndReturnXmlElement(ByVal sortKey1 As String, ByVal sortKey2 As String) As XmlElement()
        Dim buf As XmlElement()
        Dim index As Integer
        ReDim buf(_xmlNode.ChildNodes.Count - 1)
        index = 0
        For Each node As XmlNode In _xmlNode
            buf(index) = node
            index = index + 1
        Next
        Dim comp As New MyXMLComparer
        comp.sortKey1 = sortKey1
        comp.sortKey2 = sortKey2
        Array.Sort(buf, comp)
        Return buf
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _xmlNode.ChildNodes.GetEnumerator
    End Function
End Class

End Namespace
