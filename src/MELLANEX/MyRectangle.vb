' Holds the bounds of a diagram object as a System.Drawing.Rectangle and offers geometry helpers
' over them. SetPoint gives the centre shifted by an offset. GetCrossPoint first asks IsCrossing
' whether two segments meet; IsCrossing combines GetVectorOrientation for the general case with
' IsSegmentOnLine for collinear touching. Only after that does GetCrossPoint compute the meeting
' point.
Namespace MELLANEX
Friend Class MyRectangle

    Private ReadOnly _rectangle As System.Drawing.Rectangle

    Public Sub New()
        _rectangle = New System.Drawing.Rectangle()
    End Sub

    ''' <summary>
    ''' Y is the negated Top and Height is Top minus Bottom, so Left 10, Right 50, Top 80 and Bottom
    ''' 20 give X 10, Y -80, Width 40 and Height 60.
    ''' </summary>
    Public Sub New(dgmObj As DiagramObject)
        _rectangle = New System.Drawing.Rectangle()
        _rectangle.X = dgmObj.Left
        _rectangle.Y = 0 - dgmObj.Top
        _rectangle.Width = dgmObj.Right - dgmObj.Left
        _rectangle.Height = dgmObj.Top - dgmObj.Bottom

    End Sub

    Public ReadOnly Property IsEmpty() As Boolean
        Get
            ' Only the width is tested, so a zero-height rectangle with a nonzero width does not
            ' count as empty.
            Return (_rectangle.Width = 0)
        End Get
    End Property

    Public Function SetPoint(diff As System.Drawing.Point) As System.Drawing.Point
        Dim currentPoint As System.Drawing.Point = New System.Drawing.Point()
        ' CInt rounds .5 to even, so X 10 with Width 21 gives a centre of 20.5, rounded to 20.
        currentPoint.X = CInt(_rectangle.X + _rectangle.Width / 2)
        currentPoint.Y = CInt(_rectangle.Y + _rectangle.Height / 2)

        Dim onReturn As System.Drawing.Point = New System.Drawing.Point()
        ' The result is the centre moved by diff; a centre of (20, 30) with diff (5, -3) gives
        ' (25, 27).
        onReturn.X = currentPoint.X + diff.X
        onReturn.Y = currentPoint.Y + diff.Y
        Return onReturn
    End Function

    Private Function GetCrossPoint(startPoint As System.Drawing.Point, endPoint As System.Drawing.Point, borderLineStartPoint As System.Drawing.Point, borderLineEndPoint As System.Drawing.Point) As System.Drawing.Point
        Dim crossPoint As System.Drawing.Point = New System.Drawing.Point
        ' When the segments do not meet, the result is the default point (0, 0).
        If (Not IsCrossing(startPoint, endPoint, borderLineStartPoint, borderLineEndPoint)) Then
            Return crossPoint
        End If

        Dim dx1 As Double = borderLineStartPoint.X - startPoint.X
        Dim dy1 As Double = borderLineStartPoint.Y - startPoint.Y
        ' The denominator is the cross product of the two direction vectors; zero means parallel
        ' or collinear segments, and (0, 0) is returned.
        Dim denominator As Double = (endPoint.X - startPoint.X) * (borderLineEndPoint.Y - borderLineStartPoint.Y) - (endPoint.Y - startPoint.Y) * (borderLineEndPoint.X - borderLineStartPoint.X)

        If CInt(denominator) = 0 Then
            Return crossPoint
        End If

        ' r is the fraction along start to end. Example: start (0,0), end (10,0), border (5,-5) to
        ' (5,5): dx1 5, dy1 -5, denominator 100, r = (10*5 - 0)/100 = 0.5, which gives (5, 0).
        Dim r As Double = ((borderLineEndPoint.Y - borderLineStartPoint.Y) * dx1 - (borderLineEndPoint.X - borderLineStartPoint.X) * dy1) / denominator
        crossPoint.X = CInt(startPoint.X + r * (endPoint.X - startPoint.X))
        crossPoint.Y = CInt(startPoint.Y + r * (endPoint.Y - startPoint.Y))

        Return crossPoint

    End Function

    Private Function IsCrossing(startPoint As System.Drawing.Point, endPoint As System.Drawing.Point, borderLineStartPoint As System.Drawing.Point, borderLineEndPoint As System.Drawing.Point) As Boolean
        Dim v As Integer = GetVectorOrientation(startPoint, endPoint, borderLineStartPoint)
        Dim u As Integer = GetVectorOrientation(startPoint, endPoint, borderLineEndPoint)

        Dim s As Integer = GetVectorOrientation(borderLineStartPoint, borderLineEndPoint, startPoint)
        Dim t As Integer = GetVectorOrientation(borderLineStartPoint, borderLineEndPoint, endPoint)

        ' Each segment's endpoints fall on different sides of, or on, the other segment's line.
        If (v <> u And s <> t) Then
            Return True
        End If

        ' The remaining tests cover collinear points: an endpoint on the other segment's line
        ' counts as crossing only if it lies within that segment's bounds.
        If (v = 0 And IsSegmentOnLine(startPoint, endPoint, borderLineStartPoint)) Then
            Return True
        End If

        If (u = 0 And IsSegmentOnLine(startPoint, endPoint, borderLineEndPoint)) Then
            Return True
        End If

        If (s = 0 And IsSegmentOnLine(borderLineStartPoint, borderLineEndPoint, startPoint)) Then
            Return True
        End If

        If (t = 0 And IsSegmentOnLine(borderLineStartPoint, borderLineEndPoint, endPoint)) Then
            Return True
        End If

        Return False
    End Function

    Private Function IsSegmentOnLine(pointA As System.Drawing.Point, pointB As System.Drawing.Point, pointC As System.Drawing.Point) As Boolean
        ' A bounding-box check is enough here because IsCrossing calls this only after
        ' GetVectorOrientation has found the three points collinear.
        If (pointC.X > Max(pointA.X, pointB.X)) Then
            Return False
        End If

        If (pointC.X < Min(pointA.X, pointB.X)) Then
            Return False
        End If

        If (pointC.Y > Max(pointA.Y, pointB.Y)) Then
            Return False
        End If

        If (pointC.Y < Min(pointA.Y, pointB.Y)) Then
            Return False
        End If

        Return True
    End Function


    Private Function GetVectorOrientation(pointA As System.Drawing.Point, pointB As System.Drawing.Point, pointC As System.Drawing.Point) As Integer
        ' Sign of the cross product of AB and BC: 0 for collinear, 1 for positive, 2 for negative.
        ' A(0,0), B(10,0), C(5,5) give 0*(-5) - 10*5 = -50, so 2.
        Dim vectorOrientation As Integer = (pointB.Y - pointA.Y) * (pointC.X - pointB.X) - (pointB.X - pointA.X) * (pointC.Y - pointB.Y)

        If (vectorOrientation = 0) Then
            Return 0
        End If

        If (vectorOrientation > 0) Then
            Return 1
        End If

        Return 2
    End Function

    Private Function Max(v1 As Integer, v2 As Integer) As Integer
        If (v1 > v2) Then
            Return v1
        End If

        Return v2
    End Function

    Private Function Min(v1 As Integer, v2 As Integer) As Integer
        If (v1 < v2) Then
            Return v1
        End If

        Return v2
    End Function


End Class
End Namespace
