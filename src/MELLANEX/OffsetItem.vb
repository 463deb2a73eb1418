Namespace MELLANEX
Class OffsetItem

    Public Property OriginalX As Integer
    Public Property OriginalY As Integer
    Public Property OffsetX As Integer
    Public Property OffsetY As Integer
    Public Property FactorX As Double
    Public Property FactorY As Double

    ' Returns true if none of the values is set
    Public Function IsEmpty() As Boolean
        ' Factors are not checked, so an item with only factors set still counts as empty.
        If OffsetX = 0 And OffsetY = 0 And OriginalX = 0 And OriginalY = 0 Then Return True
        Return False
    End Function

    Public Function AddOffsetToPath(ByVal pathInfo As String) As String
        If pathInfo = "" Then Return ""

        Dim str As String = ""
        For Each point As String In pathInfo.Split(";"c)
            'Calculate next point using offset
            If Not point.Contains(":") Then
                'Incorrect format, just add to current value
                str &= String.Format("{0};", point)
            Else
                ' For example, "350:50;" with offsets 20 and -10 gives "370:40;;". The empty piece
                ' after the last separator is kept as ";".
                str &= String.Format("{0}:{1};", CInt(point.Split(":"c)(0)) + OffsetX, CDbl(point.Split(":"c)(1)) + OffsetY)
            End If
        Next
        Return str
    End Function

End Class
End Namespace
