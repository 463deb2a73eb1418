Imports System.Drawing.Drawing2D

Namespace DiagramTools
''' <summary>
''' Wraps one EA.DiagramLink. Property setters write straight through to the link, and nothing
''' reaches the repository until Save calls Update.
''' </summary>
Friend Class DiagramLinkWrapper
    Private ReadOnly _link As EA.DiagramLink

    'The current startpoint of the to-be edited Datafield
    Private _dataStart As Point

    'The current endpoint of the to-be edited Datafield
    Private _dataEnd As Point

    'The startpoint of the Link
    Private _startPoint As Point

    'The endpoint of the Link
    Private _endPoint As Point

    ''' <summary>
    ''' ReadDataFields must run before SetRealPoints, because the box centers are computed from the
    ''' SX/SY/EX/EY values it reads.
    ''' </summary>
    Public Sub New(link As EA.DiagramLink, diagram As MellanexDiagram)
        _link = link

        'Read in the current datafields
        ReadDataFields()

        ' Test if this link is on a different mode, if then clear the path
        If Style.Contains("Mode=1;") Then
            ' The path is cleared before SetRealPoints, so clipping aims each end at the opposite
            ' endpoint instead of at old bends.
            Path = ""
        End If

        'Set the startpoint and endpoint
        SetRealPoints(diagram)

    End Sub

    Public Property ConnectorId As Integer
        Get
            Return _link.ConnectorID
        End Get
        Set(value As Integer)
            _link.ConnectorID = value
        End Set
    End Property

    Public Property Path As String
        Get
            Return _link.Path
        End Get
        Set(value As String)
            _link.Path = value
        End Set
    End Property

    Public Property Style As String
        Get
            Return _link.Style
        End Get
        Set(value As String)
            _link.Style = value
        End Set
    End Property

    Public Property Geometry As String
        Get
            Return _link.Geometry
        End Get
        Set(value As String)
            _link.Geometry = value
        End Set
    End Property

    Public Property IsHidden As Boolean
        Get
            Return _link.IsHidden
        End Get
        Set(value As Boolean)
            _link.IsHidden = value
        End Set
    End Property

    ' Sets the editable values to the values from the link parameter
    Public Sub CopyFrom(link As DiagramLinkWrapper)
        Geometry = link.Geometry
        IsHidden = link.IsHidden
        Path = link.Path
        Style = link.Style
    End Sub

    'Commit all changes into the link
    Public Sub Save()
        _link.Update()
    End Sub

    'Gets a Startpoint for the Label of the link
    Public Function GetStartPoint() As Point

        Return New Point(_startPoint.X, _startPoint.Y)
    End Function

    'Gets the Endpoint for the Label of the link

    Public Function GetEndPoint() As Point

        Return New Point(_endPoint.X, _endPoint.Y)

    End Function

    ' Get the first point in the realpath, always relative to the startpoint
    Public Function GetFirstPathPoint() As Point
        ' An empty path falls back to the link's own end point. For "10:-20;30:-40;" the first
        ' token gives (10,20).
        Dim point As Point

        If Path = "" Then
            point = New Point(_endPoint.X, _endPoint.Y)
        ElseIf Not Path.Contains(";") Then
            point = ParsePoint(Path)
        Else
            point = ParsePoint(Path.Split(";"c)(0))
        End If

        Return point
    End Function

    ' Get the last point in the realpath, always relative to the endpoint
    Private Function GetLastPathPoint() As Point
        Dim point As Point

        If Path = "" Then
            point = New Point(_startPoint.X, _startPoint.Y)
        ElseIf Not _link.Path.Contains(";") Then
            point = ParsePoint(Path)
        Else
            ' A stored path ends with ";", so the split's last entry is empty and Length - 2 is
            ' the last real point. For "10:-20;30:-40;" that is index 1, giving (30,40).
            point = ParsePoint(Path.Split(";"c)(Path.Split(";"c).Length - 2))
        End If

        Return point
    End Function

    'Convert a string to a point object
    Public Function ParsePoint(pointString As String) As Point

        ' Y is negated, so "10:-20" becomes (10,20). Text without ":" gives (0,0), and a
        ' non-numeric part makes CInt throw.
        Dim returnpoint As New Point()
        If Not pointString.Contains(":") Then
            Return returnpoint
        End If
        returnpoint.X = CInt(pointString.Split(":"c)(0))
        returnpoint.Y = -CInt(pointString.Split(":"c)(1))

        Return returnpoint

    End Function

    'clean-up routine for the real path
    Public Sub RemoveNearPoints()
        ' Drops bends closer than 10 units to either end point. Every kept point is written back
        ' with a trailing ";", and an empty path stays "".
        Dim newPath As String = ""
        For Each part As String In Path.Split(";"c)

            If Trim(part) = "" Then
                Continue For
            End If
            Dim actualpoint As Point = ParsePoint(part)

            If GetDistance(actualpoint, GetStartPoint()) < 10 Then
                Continue For
            End If
            If GetDistance(actualpoint, GetEndPoint()) < 10 Then
                Continue For
            End If
            newPath += String.Format("{0};", part)
        Next
        Path = newPath
    End Sub

    ''' <summary>
    ''' The distance is rounded by CInt. For example, (0,0) to (3,4) gives 5.
    ''' </summary>
    Private Function GetDistance(point1 As Point, point2 As Point) As Integer
        Return CInt(Math.Sqrt(Math.Pow(Math.Abs(point1.X - point2.X), 2) + Math.Pow(Math.Abs(point1.Y - point2.Y), 2)))
    End Function

    'Clean-up routine for the new Geometry
    Public Function BuildGeometry() As String

        ' Every EDGE= entry is replaced by the edge computed from the start point toward the first
        ' bend. One is appended if none exists, and every other entry gets a trailing ";".
        Dim newGeometry As String = ""
        'Loop through the current paths and calculate the new ones

        Dim edgeFound As Boolean = False
        Dim Edge As String = BuildEdgeStyle(GetStartPoint().X, GetStartPoint().Y, GetFirstPathPoint().X, GetFirstPathPoint().Y)

        For Each part As String In Geometry.Split(";"c)

            If Trim(part) = "" Then
                Continue For
            End If
            If Not part.StartsWith("EDGE=") Then
                newGeometry += String.Format("{0};", part)
            Else
                newGeometry += Edge
                edgeFound = True
            End If

        Next
        If Not edgeFound Then
            newGeometry += Edge
        End If

        Return newGeometry

    End Function

    ''' <summary>
    ''' Y values are negated to match ParsePoint. Entries without "=", with an empty value or with a
    ''' non-integer value are skipped, so missing fields stay 0.
    ''' </summary>
    Private Sub ReadDataFields()
        'Set the generic values of the starts and enpoints
        'Get their values from the current values
        For Each part As String In Geometry.Split(";"c)
            If Not part.Contains("=") Then
                Continue For
            End If
            Dim dataField As String = part.Split("="c)(0)
            If part.Split("="c)(1) = "" Then
                Continue For
            End If
            Dim value As Integer
            If Not Integer.TryParse(part.Split("="c)(1), value) Then
                Continue For
            End If
            Select Case dataField
                Case "SX"
                    _dataStart.X = value
                Case "SY"
                    _dataStart.Y = -value
                Case "EX"
                    _dataEnd.X = value
                Case "EY"
                    _dataEnd.Y = -value
            End Select
        Next
    End Sub

    Private Sub SetRealPoints(diagram As MellanexDiagram)
        ' For ConnectorID 0 or -1 both real points stay at (0,0).
        If _link.ConnectorID = 0 Or _link.ConnectorID = -1 Then
            'We are not dealing with a connector
            Exit Sub
        End If


        Dim startShape As New SegmentIntersector()

        Dim endShape As New SegmentIntersector()
        Dim connector As New ConnectorWrapper(ConnectorId)

        For Each diagramObject As DiagramObjectData In diagram.DiagramObjects

            ' A connector from an object to itself takes both shapes from that object.
            If diagramObject.ElementId = connector.ClientId Then
                startShape = New SegmentIntersector(diagramObject)
            End If
            If diagramObject.ElementId = connector.SupplierId Then
                endShape = New SegmentIntersector(diagramObject)
            End If
        Next

        'Do not return the link
        If startShape.IsZeroWidth Then
            Exit Sub
        End If

        ' Calculate the real start and endpoints.
        _startPoint = startShape.Center(_dataStart)
        ' Both centers are set before any clipping. With an empty path the start clip aims at
        ' _endPoint, and the end clip then aims at the already clipped _startPoint.
        _endPoint = endShape.Center(_dataEnd)

        'fix the real start and endpoints at the outside of the boxes
        _startPoint = startShape.ClipToBorder(_startPoint, GetFirstPathPoint())
        ' If the clip returns an empty point, the start falls back to the first path point.
        If _startPoint.IsEmpty Then _startPoint = GetFirstPathPoint()

        _endPoint = endShape.ClipToBorder(GetLastPathPoint(), _endPoint)
        If _endPoint.IsEmpty Then _endPoint = GetLastPathPoint()
    End Sub

    ''' <summary>
    ''' ydiff is negated to undo the flipped Y. The direction is picked by comparing xdiff with
    ''' ±ydiff, and ties go to EDGE=2. For example, (0,0) to (10,2) gives xdiff 10 and ydiff -2,
    ''' which is EDGE=2.
    ''' </summary>
    Public Function BuildEdgeStyle(ix As Integer, iy As Integer, ex As Integer, ey As Integer) As String
        Dim xdiff As Integer = ex - ix
        Dim ydiff As Integer = -(ey - iy)
        If xdiff >= ydiff Then
            If xdiff >= -ydiff Then
                Return "EDGE=2;"
            Else
                Return "EDGE=3;"
            End If
        Else
            If xdiff >= -ydiff Then
                Return "EDGE=1;"
            Else
                Return "EDGE=4;"
            End If
        End If
    End Function

End Class
End Namespace
