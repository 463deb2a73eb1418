Imports System.Xml

Namespace DiagramTools
''' <summary>
''' A class to store the result of a repository SQL query
''' </summary>
''' <remarks></remarks>
Friend Class QueryResult
    Implements IEnumerable

#Region "Class members"

    '''Result rows node
    Private ReadOnly _xmlNode As XmlNode

#End Region

#Region "Properties"

    ''' <summary>
    ''' Count of the result rows
    ''' </summary>
    Public ReadOnly Property RowCount As Integer
        Get
            ' No result XML means zero rows. Row and column nodes are named by the query's column
            ' aliases.
            If _xmlNode Is Nothing Then Return 0
            Return _xmlNode.ChildNodes.Count
        End Get
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Constructor based on SQL query string
    ''' </summary>
    ''' <param name="p_sQuery">SQL query string</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal p_sQuery As String)

        _xmlNode = Nothing

        Dim l_xNodeList As String
        l_xNodeList = AppState.Repository.SQLQuery(p_sQuery)
        ' A result without a Data element leaves _xmlNode as Nothing. IsEmpty then reports True.
        If Not l_xNodeList.Contains("<Data>") Then Exit Sub

        Dim l_xmlDoc As XmlDocument
        l_xmlDoc = New XmlDocument
        l_xmlDoc.LoadXml(l_xNodeList)
        _xmlNode = l_xmlDoc("EADATA")("Dataset_0")("Data")

    End Sub

#End Region

#Region "Subs & Functions"

    ''' <summary>
    ''' Returns TRUE if result is not empty
    ''' </summary>
    ''' <returns></returns>
    Public Function HasRows() As Boolean
        If _xmlNode Is Nothing Then Return False
        If Me.RowCount = 0 Then Return False
        Return True
    End Function

#End Region

#Region "Public functions"

    ''' <summary>
    ''' Returns TRUE if the result has no rows
    ''' </summary>
    ''' <returns></returns>
    Public Function IsEmpty() As Boolean
        Return Not HasRows()
    End Function

    ''' <summary>
    ''' Converts results node to string format
    ''' </summary>
    Public Overrides Function ToString() As String
        ' Call this only when the result is not empty, because _xmlNode is Nothing otherwise. With
        ' one row it returns all columns' text joined, so it is meant for single-column queries.
        If Not _xmlNode.HasChildNodes Then Return ""
        If _xmlNode.ChildNodes.Count = 1 Then Return _xmlNode.InnerText.Trim
        ' With several rows only the first row is used.
        Return _xmlNode.FirstChild.InnerText.Trim
    End Function

    ''' <summary>
    ''' Returns the value of the node found by the path
    ''' </summary>
    ''' <param name="p_sXPath">Path to use (comma-delimited object names in XML structure)</param>
    Public Function GetValue(ByVal p_sXPath As String) As String
        Dim l_xNode As XmlNode
        l_xNode = _xmlNode
        ' A result without a Data element gives "" as well.
        If l_xNode Is Nothing Then Return ""
        For Each li_tmp In p_sXPath.Split(","c)
            l_xNode = l_xNode.Item(li_tmp.Trim)
            ' A missing node on the path gives "" rather than Nothing.
            If l_xNode Is Nothing Then Return ""
        Next

        Return l_xNode.InnerText
    End Function

    ''' <summary>
    ''' Gets the array of IDs of the results
    ''' </summary>
    ''' <returns></returns>
    Public Function ToIdSet() As IdSet
        Dim l_uBuffer As New IdSet

        If _xmlNode Is Nothing Then Return l_uBuffer

        For Each l_xNode As XmlNode In _xmlNode
            ' Each row's whole text is parsed as one ID. Rows with more than one column usually
            ' fail to parse and are skipped.
            l_uBuffer.Add(l_xNode.InnerText)
        Next

        Return l_uBuffer

    End Function

    ''' <summary>
    ''' Sorts results by column
    ''' </summary>
    ''' <param name="pValue">Name of the primary column</param>
    ''' <param name="pName">Name of the secondary column</param>
    Public Function GetSortedRows(ByVal pValue As String, ByVal pName As String) As XmlElement()
        ' Requires a non-empty result. Callers check IsEmpty first.
        Dim l_xResult(_xmlNode.ChildNodes.Count - 1) As XmlElement
        Dim l_iCount As Integer
        l_iCount = 0
        For Each l_xNode As XmlNode In _xmlNode
            l_xResult(l_iCount) = CType(l_xNode, XmlElement)
            l_iCount = l_iCount + 1
        Next

        Dim l_xComparer As New LogicalXmlComparer
        l_xComparer.PrimaryKey = pValue
        l_xComparer.SecondaryKey = pName

        ' Rows are ordered by the primary column, then the secondary one, as defined by
        ' LogicalXmlComparer.
        Array.Sort(l_xResult, l_xComparer)

        Return l_xResult

    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        ' This throws on a result without rows, so check IsEmpty before enumerating.
        Return _xmlNode.ChildNodes.GetEnumerator
    End Function

#End Region

End Class
End Namespace
