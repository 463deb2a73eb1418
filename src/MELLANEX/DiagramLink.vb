' Wraps an EA diagram link and works out where it meets its client and supplier shapes on a
' diagram. The constructor has to run its steps in order: first it reads the SX/SY/EX/EY offsets
' from Geometry, then it clears Path for a Mode=1 style, and only then does it compute the start
' and end points from the diagram's objects. Y values in path points ("x:y;" pairs) and in
' Geometry offsets are negated on read, so they match the points kept here. The computed points
' feed path cleanup and the EDGE entry that ReplaceEdgeInformation builds.
Imports EA

Namespace MELLANEX
Friend Class DiagramLink
    Private ReadOnly _eaDiagramLink As EA.DiagramLink
    ''' <summary>
    ''' Set once by SetStartAndEndPoint. They stay at the default (0,0) when the link has no
    ''' connector or the client shape is not on the diagram.
    ''' </summary>
    Private _startPoint As Point
    Private _endPoint As Point
    ''' <summary>
    ''' Offsets taken from the SX/SY and EX/EY Geometry entries, with Y negated. An offset stays
    ''' (0,0) when its entry is missing, empty or not an integer.
    ''' </summary>
    Private _startDiff As Point = New Point
    Private _endDiff As Point = New Point

    'constructor
    Public Sub New(dgmLink As EA.DiagramLink, dgm As Diagram)
        'Store a link information
        _eaDiagramLink = dgmLink

        'Analyze the "geometry"
        AnalyzeGeometry()

        'To avoid the trouble that Objects changes the route of a link according to the objects moved...
        If Style.Contains("Mode=1;") Then Path = ""

        'Set the start and end point of a link
        SetStartAndEndPoint(dgm)
    End Sub

    'property
    Public Property ConnectorID As Integer
        Get
            Return _eaDiagramLink.ConnectorID
        End Get
        Set(value As Integer)
            _eaDiagramLink.ConnectorID = value
        End Set
    End Property

    Public Property Path As String
        Get
            Return _eaDiagramLink.Path
        End Get
        Set(value As String)
            _eaDiagramLink.Path = value
        End Set
    End Property

    Public Property Style As String
        Get
            Return _eaDiagramLink.Style
        End Get
        Set(value As String)
            _eaDiagramLink.Style = value
        End Set
    End Property

    Public Property Geometry As String
        Get
            Return _eaDiagramLink.Geometry
        End Get
        Set(value As String)
            _eaDiagramLink.Geometry = value
        End Set
    End Property

    Public Property IsHidden As Boolean
        Get
            Return _eaDiagramLink.IsHidden
        End Get
        Set(value As Boolean)
            _eaDiagramLink.IsHidden = value
        End Set
    End Property

    ''' <summary>
    ''' Copies only the display state and keeps this link's ConnectorID. The setters write to the
    ''' wrapped EA link, so call Update afterwards to save the changes.
    ''' </summary>
    Public Sub CopyFrom([original] As DiagramLink)
        Geometry = [original].Geometry
        IsHidden = [original].IsHidden
        Path = [original].Path
        Style = [original].Style
    End Sub

    Public Sub Update()
        _eaDiagramLink.Update()
    End Sub

    'Get information about start/end point
    Public Function GetStartPoint() As Point
        Return New Point(_startPoint.X, _startPoint.Y)
    End Function

    Public Function GetEndPoint() As Point
        Return New Point(_endPoint.X, _endPoint.Y)
    End Function

    Public Function GetFirstPathPoint() As Point
        ' An empty path means a straight line, so the point after the start is the end point
        ' itself.
        If Path = "" Then
            Return New Point(_endPoint.X, _endPoint.Y)
        ElseIf Not Path.Contains(";") Then
            Return CreatePointFromPathString(Path)
        Else
            Return CreatePointFromPathString(Path.Split(";"c)(0))
        End If
    End Function

    Private Function GetLastPathPoint() As Point
        If Path = "" Then
            Return New Point(_startPoint.X, _startPoint.Y)
        ElseIf Not _eaDiagramLink.Path.Contains(";") Then
            Return CreatePointFromPathString(Path)
        Else
            ' Path strings end with ';', so Split leaves an empty last item and Length - 2 picks
            ' the last real point. For example, "10:-20;30:-40;" gives (30, 40).
            Return CreatePointFromPathString(Path.Split(";"c)(Path.Split(";"c).Length - 2))
        End If
    End Function

    ''' <summary>
    ''' Text of the form "x:y" becomes (x, -y). Text without ':' gives (0,0).
    ''' </summary>
    Public Function CreatePointFromPathString(pathInfo As String) As Point
        Dim pointToGet As New Point()
        If Not pathInfo.Contains(":") Then
            Return pointToGet
        Else
            pointToGet.X = CInt(pathInfo.Split(":"c)(0))
            pointToGet.Y = (-CInt(pathInfo.Split(":"c)(1)))
            Return pointToGet
        End If
    End Function

    ''' <summary>
    ''' Drops blank entries and any bend closer than 10 units to the start or end point. Each kept
    ''' point is written back to Path followed by a ';'.
    ''' </summary>
    Public Sub RemoveUnnecessaryPathPoint()
        Dim newPath As String = ""
        For Each pathPoint As String In Path.Split(";"c)
            If Trim(pathPoint) = "" Then
                Continue For
            End If
            Dim point As Point = CreatePointFromPathString(pathPoint)
            If GetDistance(point, GetStartPoint()) < 10 Then
                Continue For
            ElseIf GetDistance(point, GetEndPoint()) < 10 Then
                Continue For
            End If
            newPath &= String.Format("{0};", pathPoint)
        Next

        Path = newPath
    End Sub

    Private Function GetDistance(p1 As Point, p2 As Point) As Integer
        ' Euclidean distance rounded by CInt. For example, (0,0) to (3,4) gives 5.
        Return CInt(Math.Sqrt(Math.Pow(Math.Abs(p1.X - p2.X), 2) + Math.Pow(Math.Abs(p1.Y - p2.Y), 2)))
    End Function

    ''' <summary>
    ''' Rebuilds Geometry and replaces each EDGE= entry with the edge from the start point toward
    ''' the first path point. If there was no EDGE= entry, one is appended. The result is only
    ''' returned and is not written to Geometry.
    ''' </summary>
    Public Function ReplaceEdgeInformation() As String
        Dim newGeometry As String = ""
        Dim edgeReplaced = False
        Dim edgeString As String = GetEdgeString(GetStartPoint().X, GetStartPoint().Y, GetFirstPathPoint().X, GetFirstPathPoint().Y)
        For Each geometryElement As String In Geometry.Split(";"c)
            If Trim(geometryElement) = "" Then
                Continue For
            Else
                If Not geometryElement.StartsWith("EDGE=") Then
                    newGeometry &= String.Format("{0};", geometryElement)
                Else
                    newGeometry &= edgeString
                    edgeReplaced = True
                End If
            End If
        Next
        If edgeReplaced = False Then
            newGeometry &= edgeString
        End If

        Return newGeometry
    End Function

    Private Sub AnalyzeGeometry()
        For Each parsed As String In Geometry.Split(";"c)
            If Not parsed.Contains("=") Then
                Continue For
            Else
                Dim parameter As String = parsed.Split("="c)(0)
                ' Only the text between the first and second '=' is read as the value. Empty and
                ' non-integer values are skipped.
                If parsed.Split("="c)(1) = "" Then
                    Continue For
                End If
                Dim value As Integer
                If Not Integer.TryParse(parsed.Split("="c)(1), value) Then
                    Continue For
                End If

                Select Case parameter
                    Case "SX"
                        _startDiff.X = value
                        Continue For
                    Case "SY"
                        _startDiff.Y = -value
                        Continue For
                    Case "EX"
                        _endDiff.X = value
                        Continue For
                    Case "EY"
                        _endDiff.Y = -value
                        Continue For
                    Case Else
                        Continue For
                End Select
            End If
        Next
    End Sub

    Private Sub SetStartAndEndPoint(dgm As Diagram)
        'If this object does not have connector, it is useless
        If _eaDiagramLink.ConnectorID = 0 Or _eaDiagramLink.ConnectorID = -1 Then
            ' Both points stay at (0,0) here.
            Return
        End If
        'Prepare two variables that represent the client and the supplier
        Dim clientObj As New MyRectangle()
        Dim supplierObj As New MyRectangle()
        'Get the information about client and supplier from the connector id
        Dim conn As New Connector(ConnectorID)
        ' Both checks run for every object, so a link whose client and supplier are the same
        ' element fills both rectangles.
        For Each dgmObj As DiagramObject In dgm.DiagramObjects
            If dgmObj.ID = conn.ClientID Then
                clientObj = New MyRectangle(dgmObj)
            End If
            If dgmObj.ID = conn.SupplierID Then
                supplierObj = New MyRectangle(dgmObj)
            End If
        Next
        ' Without the client shape nothing is computed and both points stay at (0,0).
        If clientObj.IsEmpty Then
            Exit Sub
        End If

        'Get start point and end point
        _startPoint = clientObj.SetPoint(_startDiff)
        ' This must be set before the cross-point step below, because GetFirstPathPoint returns
        ' _endPoint when Path is empty.
        _endPoint = supplierObj.SetPoint(_endDiff)

        'If cross points exists, start point and the end point is changed
        _startPoint = clientObj.FindAndSetCrossPoint(_startPoint, GetFirstPathPoint())
        ' An empty cross point falls back to the first path point.
        If _startPoint.IsEmpty Then
            _startPoint = GetFirstPathPoint()
        End If
        ' This runs after the start point is final, because GetLastPathPoint returns _startPoint
        ' when Path is empty.
        _endPoint = supplierObj.FindAndSetCrossPoint(GetLastPathPoint(), _endPoint)
        If _endPoint.IsEmpty Then
            _endPoint = GetLastPathPoint()
        End If
    End Sub

    ''' <summary>
    ''' Picks the edge from deltaX and the flipped deltaY. EDGE=2 when deltaX &gt;= |deltaY|, EDGE=4
    ''' when deltaX &lt; -|deltaY|, and otherwise EDGE=1 or EDGE=3 depending on the sign of deltaY.
    ''' For example, source (0,0) and target (100,20) give deltaX=100 and deltaY=-20, so the result
    ''' is EDGE=2.
    ''' </summary>
    Public Function GetEdgeString(sourceX As Integer, sourceY As Integer, targetX As Integer, targetY As Integer) As String
        Dim deltaX As Integer = targetX - sourceX
        Dim deltaY As Integer = -(targetY - sourceY)    'Caution: Positive/Negative is opposite in EA/GDI

        'From the bottom to the top
        If deltaX >= deltaY Then
            If deltaX >= -deltaY Then
                Return "EDGE=2;"
            Else
                Return "EDGE=3;"
            End If
        Else
            If deltaX >= -deltaY Then
                Return "EDGE=1;"
            Else
                Return "EDGE=4;"
            End If
        End If
    End Function
End Class
End Namespace
