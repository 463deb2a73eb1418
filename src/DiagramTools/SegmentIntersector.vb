Namespace DiagramTools
''' <summary>
''' Klasse Rechteck mit Zusatzfunktionen
''' </summary>
Friend Class SegmentIntersector
    Private ReadOnly _rec As Drawing.Rectangle

    Public Sub New()
        _rec = New Drawing.Rectangle
    End Sub
    ''' <summary>
    ''' Rechteck mit übergebenen Punkten erzeugen
    ''' </summary>
    ''' <param name="h">Rechteck</param>
    Public Sub New(ByVal h As DiagramObjectData)
        _rec = New Drawing.Rectangle
        _rec.X = h.Left
        ' Y is the negated Top while Height is Top minus Bottom. Left 10, Top 50, Right 110,
        ' Bottom 20 gives X 10, Y -50, Width 100, Height 30.
        _rec.Y = 0 - h.Top
        _rec.Width = h.Right - h.Left
        _rec.Height = h.Top - h.Bottom

    End Sub
    ''' <summary>
    ''' Überprüft Rechteck auf Breite Null
    ''' </summary>
    ''' <returns>true, wenn Breite = 0</returns>
    Public ReadOnly Property IsZeroWidth As Boolean
        Get
            ' Also true for an instance built with the parameterless constructor.
            Return _rec.Width = 0
        End Get
    End Property
    ''' <summary>
    ''' Mittelpunkt von Rechteck plus X-Y-Offset
    ''' </summary>
    ''' <param name="offset">x-y-Offset</param>
    ''' <returns>neuer Punkt</returns>
    Public Function Center(offset As Point) As Point
        Dim result As New Point
        ' CInt rounds halves to even, e.g. X 10 with Width 5 gives 12.5 and then 12.
        result.X = CInt(_rec.X + _rec.Width / 2)
        result.Y = CInt(_rec.Y + _rec.Height / 2)

        Return New Point With {
            .X = result.X + offset.X,
            .Y = result.Y + offset.Y
            }
    End Function

    ''' <summary>
    ''' Edges are tried left, top, right, bottom, and the first crossing wins. Point.Empty means no
    ''' crossing, so a true crossing at (0, 0) also reads as none.
    ''' </summary>
    Public Function ClipToBorder(startPoint As Point, endPoint As Point) As Point
        Dim crossPoint As Point = GetCrossPoint(startPoint, endPoint, New Point(_rec.Left, _rec.Top), New Point(_rec.Left, _rec.Bottom))
        If (Not crossPoint.IsEmpty) Then
            Return crossPoint
        End If

        crossPoint = GetCrossPoint(startPoint, endPoint, New Point(_rec.Left, _rec.Top), New Point(_rec.Right, _rec.Top))
        If (Not crossPoint.IsEmpty) Then
            Return crossPoint
        End If


        crossPoint = GetCrossPoint(startPoint, endPoint, New Point(_rec.Right, _rec.Top), New Point(_rec.Right, _rec.Bottom))
        If (Not crossPoint.IsEmpty) Then
            Return crossPoint
        End If

        crossPoint = GetCrossPoint(startPoint, endPoint, New Point(_rec.Left, _rec.Bottom), New Point(_rec.Right, _rec.Bottom))
        Return crossPoint

    End Function

    ''' <summary>
    ''' Returns 0,0 when the segments do not cross or are parallel, which cannot be told apart from
    ''' a real crossing at 0,0.
    ''' </summary>
    Private Function GetCrossPoint(p1 As Point, p2 As Point, p3 As Point, p4 As Point) As Point
        Dim result As New Point
        'Wenn Segmente (1-2 und 3-4) Schnittpunkt haben
        If Not IsCrossing(p1, p2, p3, p4) Then
            Return result
        End If

        Dim a1 As Double = p3.X - p1.X
        Dim b1 As Double = p3.Y - p1.Y
        Dim c1 As Double = (p2.X - p1.X) * (p4.Y - p3.Y) - (p2.Y - p1.Y) * (p4.X - p3.X)

        ' Collinear overlapping segments pass IsCrossing but have c1 0, so they also return 0,0.
        If CInt(c1) = 0 Then 'Parallele Linien haben keinen Schnittpunkt
            Return result
        End If
        ' u is the position along p1-p2. For p1 0,0, p2 10,0, p3 5,-5 and p4 5,5, a1 is 5, b1 is
        ' -5, c1 is 100 and u is 0.5, giving 5,0.
        Dim u As Double = ((p4.Y - p3.Y) * a1 - (p4.X - p3.X) * b1) / c1
        result.X = CInt(p1.X + u * (p2.X - p1.X))
        result.Y = CInt(p1.Y + u * (p2.Y - p1.Y))

        Return result

    End Function
    '   Returns true if the segments (p1,p2) and (p3,p4) intersect, false if they don't. 
    Private Function IsCrossing(p1 As Point, p2 As Point, p3 As Point, p4 As Point) As Boolean


        Dim t1 As Integer = Orientation(p1, p2, p3)
        Dim t2 As Integer = Orientation(p1, p2, p4)
        Dim t3 As Integer = Orientation(p3, p4, p1)
        Dim t4 As Integer = Orientation(p3, p4, p2)

        If t1 <> t2 And t3 <> t4 Then
            Return True
        ElseIf t1 = 0 And OnSegment(p1, p2, p3) Then
            Return True
        ElseIf t2 = 0 And OnSegment(p1, p2, p4) Then
            Return True
        ElseIf t3 = 0 And OnSegment(p3, p4, p1) Then
            Return True
        ElseIf t4 = 0 And OnSegment(p3, p4, p2) Then
            Return True
        End If
        Return False

    End Function
    'Returns 1 if p1-p2-p3 is clockwise, 2 if counterclockwise, 0 if co-linear. 
    Private Function Orientation(p1 As Point, p2 As Point, p3 As Point) As Integer
        ' Integer products outside the Integer range throw an OverflowException.
        Dim val As Integer = (p2.Y - p1.Y) * (p3.X - p2.X) - (p2.X - p1.X) * (p3.Y - p2.Y)
        If val = 0 Then Return 0 'co-linear

        If val > 0 Then 'clockwise
            Return 1
        End If
        Return 2 'counter-clockwise

    End Function
    ' Given three co-linear points, check if c is somewhere between a and b. 
    Private Function OnSegment(ByVal a As Point, ByVal b As Point, ByVal c As Point) As Boolean
        ' Bounds are inclusive, so endpoints count as lying on the segment.
        If c.X > Max(a.X, b.X) Then Return False
        If c.X < Min(a.X, b.X) Then Return False
        If c.Y > Max(a.Y, b.Y) Then Return False
        If c.Y < Min(a.Y, b.Y) Then Return False
        Return True

    End Function

    Private Function Max(a As Integer, b As Integer) As Integer
        If a > b Then
            Return a
        End If
        Return b
    End Function
    Private Function Min(a As Integer, b As Integer) As Integer
        If a < b Then
            Return a
        End If
        Return b
    End Function
End Class
End Namespace
