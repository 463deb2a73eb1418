Namespace DiagramTools
''' <summary>
''' Insertion-ordered set of positive-or-negative non-zero IDs backed by a list. Contains is a
''' linear scan.
''' </summary>
Friend Class IdSet
    Implements IEnumerable

#Region "Class members"

    'Buffer containes only elements (not links)
    Private ReadOnly lstElements As Generic.List(Of Integer)

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        lstElements = New Generic.List(Of Integer)
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="p_lstElements">Initial list of buffer elements</param>
    Public Sub New(ByVal p_lstElements As UniqueStringList)
        lstElements = New Generic.List(Of Integer)
        For Each li_tmp As String In p_lstElements
            Dim l_iTmp As Integer
            ' Entries that do not parse as integers are dropped silently.
            If Not Integer.TryParse(li_tmp, l_iTmp) Then
                'skip failures
            Else
                Add(l_iTmp)
            End If
        Next
    End Sub

#End Region

#Region "Subs & Functions"

    ''' <summary>
    ''' Adds new element to the buffer list
    ''' </summary>
    ''' <param name="p_iElementID"></param>
    Public Sub Add(ByVal p_iElementID As Integer)
        ' 0 is never stored, and duplicates are ignored.
        If p_iElementID = 0 Then Exit Sub
        If Contains(p_iElementID) Then Exit Sub
        lstElements.Add(p_iElementID)
    End Sub

    ''' <summary>
    ''' Adds new element(s) to the buffer list
    ''' </summary>
    ''' <param name="p_sElementIDs">String of IDs sepated by commas or without them</param>
    Public Sub Add(ByVal p_sElementIDs As String)
        If p_sElementIDs = "" Then Exit Sub

        ' A single value is parsed directly. Integer.TryParse accepts surrounding whitespace, and
        ' text that does not parse is ignored.
        If Not p_sElementIDs.Contains(",") Then
            Dim l_iElementID As Integer
            If Not Integer.TryParse(p_sElementIDs, l_iElementID) Then Exit Sub 'skip failures...
            Add(l_iElementID)
            Exit Sub
        End If

        ' Empty entries such as in "1,,2" are skipped. Each part goes back through this overload.
        For Each li_tmp In p_sElementIDs.Split(","c)
            If li_tmp.Trim = "" Then Continue For
            Add(li_tmp)
        Next
    End Sub

    ''' <summary>
    ''' Additional Add function to add a list of another buffer
    ''' </summary>
    ''' <param name="p_uBuffer">List of buffered objects </param>
    Public Sub Add(ByVal p_uBuffer As IdSet)
        For Each li_tmp As Integer In p_uBuffer
            Add(li_tmp)
        Next
    End Sub

    ''' <summary>
    ''' Checks the existance of object (element or connector) in this buffer
    ''' </summary>
    ''' <param name="p_iElementID">Object_ID in Sparx t_object table</param>
    ''' <returns>TRUE if object exists in the list</returns>
    Public Function Contains(ByVal p_iElementID As Integer) As Boolean
        Return lstElements.Contains(p_iElementID)
    End Function

    ''' <summary>
    ''' Checks if the buffer contains elements
    ''' </summary>
    ''' <returns>TRUE if buffer is empty</returns>
    Public Function IsEmpty() As Boolean
        If lstElements.Count = 0 Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Clears the buffer elements (not links)
    ''' </summary>
    Public Sub Clear()
        lstElements.Clear()
    End Sub

    ''' <summary>
    ''' Converts bufferer elements to string comma-delimited format
    ''' </summary>
    ''' <returns>String of elements separated by commas</returns>
    Public Overrides Function ToString() As String
        Dim l_Result As String = ""
        For Each li_tmp In lstElements
            l_Result &= String.Format("{0},", li_tmp)
        Next
        ' Worked example: {3,5} gives "3,5". An empty set gives "".
        Return l_Result.Trim(","c)
    End Function

#End Region

#Region "Implemented methods"

    ''' <summary>
    ''' Defines an enumerator for this class
    ''' </summary>
    ''' <returns></returns>
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return lstElements.GetEnumerator
    End Function

#End Region

End Class
End Namespace
