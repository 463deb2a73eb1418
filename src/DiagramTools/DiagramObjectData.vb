' Holds a diagram object's rectangle, ids, style and sequence in memory and writes them back to
' t_diagramobjects with hand-built SQL. A constructor either fills it from an EA.DiagramObject or
' leaves it blank for a new row. The property setters and ApplyTransform set the shared _changed
' flag, and Save uses that flag and _instanceId to choose between doing nothing, an INSERT and an
' UPDATE. ApplyTransform moves and scales the rectangle and reports the shift it applied, and
' BuildParentPath turns two objects' positions into a link path string.
Namespace DiagramTools
''' <summary>
''' Local copy of one t_diagramobjects row. Only the tracked setters (position, ids, style,
''' sequence) and ApplyTransform mark it changed, and only when the value actually differs.
''' ClassifierId, Name, Stereotype and TaggedId are never saved.
''' </summary>
Friend Class DiagramObjectData

    Private _top As Integer
    Private _bottom As Integer
    Private _left As Integer
    Private _right As Integer
    Private _sequence As Integer
    Private _diagramId As Integer
    Private _elementId As Integer

    ''' <summary>
    ''' Zero means no database row yet: Save then inserts instead of updating and reads the row's id
    ''' into this field.
    ''' </summary>
    Private _instanceId As Integer

    Private _classifierId As Integer

    Private _style As String

    ''' <summary>
    ''' Save clears this before it builds its query, so each change is written at most once.
    ''' </summary>
    Private _changed As Boolean

    Private _name As String
    Private _stereotype As String
    Private _taggedId As String

    Public Property Top As Integer
        Get
            Return _top
        End Get
        Set(value As Integer)
            If _top = value Then
                Exit Property
            End If
            _top = value
            _changed = True
        End Set
    End Property

    Public Property Bottom As Integer
        Get
            Return _bottom
        End Get
        Set(value As Integer)
            If _bottom = value Then
                Exit Property
            End If
            _bottom = value
            _changed = True
        End Set
    End Property

    Public Property Left As Integer
        Get
            Return _left
        End Get
        Set(value As Integer)
            If _left = value Then
                Exit Property
            End If
            _left = value
            _changed = True
        End Set
    End Property

    Public Property Right As Integer
        Get
            Return _right
        End Get
        Set(value As Integer)
            If _right = value Then
                Exit Property
            End If
            _right = value
            _changed = True
        End Set
    End Property

    Public Property DiagramId As Integer
        Get
            Return _diagramId
        End Get
        Set(value As Integer)
            If _diagramId = value Then
                Exit Property
            End If
            _diagramId = value
            _changed = True
        End Set
    End Property

    Public Property ElementId As Integer
        Get
            Return _elementId
        End Get
        Set(value As Integer)
            If _elementId = value Then
                Exit Property
            End If
            _elementId = value
            _changed = True
        End Set
    End Property

    Public Property Style As String
        Get
            Return _style
        End Get
        Set(value As String)
            If _style = value Then
                Exit Property
            End If
            _style = value
            _changed = True
        End Set
    End Property

    Public Property Sequence As Integer
        Get
            Return _sequence
        End Get
        Set(value As Integer)
            If _sequence = value Then
                Exit Property
            End If
            _sequence = value
            _changed = True
        End Set
    End Property

    ''' <summary>
    ''' Top minus bottom, so it is positive only while Top is numerically greater than Bottom, e.g.
    ''' Top -100 and Bottom -250 give 150.
    ''' </summary>
    Public ReadOnly Property Height As Integer
        Get
            Return _top - _bottom
        End Get
    End Property
    Public ReadOnly Property Width As Integer
        Get
            Return _right - _left
        End Get
    End Property

    Public Property ClassifierId As Integer
        Get
            Return _classifierId
        End Get
        Set(value As Integer)
            _classifierId = value
        End Set
    End Property

    Public Property Name As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
        End Set
    End Property

    Public Property Stereotype As String
        Get
            Return _stereotype
        End Get
        Set(value As String)
            _stereotype = value
        End Set
    End Property

    Public Property TaggedId As String
        Get
            Return _taggedId
        End Get
        Set(value As String)
            _taggedId = value
        End Set
    End Property

    'Constructor for objects that are new and not yet synced to the database
    Public Sub New()
        ' Mark this object as new
        _instanceId = 0
        ' With _instanceId zero and _changed False, Save does nothing until a tracked setter
        ' changes a value, and then it inserts a new row.
        _changed = False
    End Sub

    'Constructor for objects that already exist on a diagram
    Public Sub New(ByRef diagramObject As EA.DiagramObject)
        ' Fields are assigned directly, bypassing the setters, so a freshly loaded object counts
        ' as unchanged and Save returns False for it.
        With diagramObject
            _top = .top
            _bottom = .bottom
            _left = .left
            _right = .right
            _diagramId = .DiagramID
            _elementId = .ElementID
            _style = CStr(.Style)
            _sequence = .Sequence
            _instanceId = .InstanceID
        End With
    End Sub


    'Sync with the Database
    Public Function Save() As Boolean

        ' False tells the caller no SQL was sent; True means an INSERT or UPDATE was executed.
        If Not _changed Then
            Return False
        End If

        'Create Sync string
        _changed = False

        Dim SyncString As String
        If _instanceId = 0 Then
            ' Single quotes in the style are doubled for the SQL literal; the numeric fields are
            ' formatted straight into the statement.
            SyncString = String.Format("INSERT INTO t_diagramobjects (Diagram_ID, Object_ID, RectTop, RectLeft, RectRight, RectBottom, Sequence, ObjectStyle) VALUES ({0},{1},{2},{3},{4},{5},{6},'{7}')", _diagramId, _elementId, _top, _left, _right, _bottom, _sequence, Replace(_style, "'", "''"))
        Else
            SyncString = String.Format("UPDATE t_diagramobjects SET Diagram_ID = {0}, Object_ID = {1}, RectTop = {2}, RectLeft = {3}, RectRight = {4}, RectBottom = {5}, Sequence = {6}, ObjectStyle = '{7}' WHERE Instance_ID = {8}", _diagramId, _elementId, _top, _left, _right, _bottom, _sequence, Replace(_style, "'", "''"), _instanceId)
        End If

        'send the query
        Database.ExecuteSql(SyncString)
        ' The new row's id is kept, so the next save of this object updates that row.
        If _instanceId = 0 Then _instanceId = CInt(New QueryResult("SELECT MAX(Instance_ID) AS Instance_ID FROM t_diagramobjects").ToString())
        Return True

    End Function

    'Scale the object
    Public Function ApplyTransform(transform As LayoutNode) As LayoutNode

        Dim shift As LayoutNode = New LayoutNode()

        ' A zero scale on either axis leaves the object untouched and returns an empty LayoutNode
        ' instead of a shift.
        If transform.ScaleX = 0 Or transform.ScaleY = 0 Then
            Return shift
        End If

        ' The old top-left corner is kept in shift.X and shift.Y so the offsets and the size
        ' arithmetic below can refer to it.
        shift.X = _left
        shift.Y = _top

        Dim oldWidth As Integer = Width
        Dim oldHeight As Integer = Height

        'Scale the upper left point
        If transform.X <> 0 Then
            ' Scales the corner about (transform.X, transform.Y) and then adds the offset, e.g. X
            ' 100, ScaleX 2, OffsetX 10 and _left 150 give 100 + 50*2 + 10 = 210.
            _left = CInt(transform.X + (_left - transform.X) * transform.ScaleX + transform.OffsetX)
            _top = CInt(transform.Y + (_top - transform.Y) * transform.ScaleY + transform.OffsetY)
        Else
            'Moving
            _left += transform.OffsetX
            ' With transform.X zero the corner is only moved by the offsets, but the scale factors
            ' can still reach the right and bottom edges below.
            _top += transform.OffsetY
        End If
        'Set the new shift
        shift.OffsetX = _left - shift.X
        ' These hold how far the corner actually moved, e.g. 210 - 150 = 60.
        shift.OffsetY = _top - shift.Y


        'Scale the lower/right point
        'Avoid rounding problems with small objects.
        If _right - shift.X <= 60 And _bottom - shift.Y <= 60 Then
            ' Keeps the old extents measured from the old corner, so a corner moved from 150 to
            ' 210 with an old right edge of 200 gives a new right edge of 260, and the width stays
            ' 50.
            _right = _left + (_right - shift.X)
            _bottom = _top + (_bottom - shift.Y)
        Else
            ' Otherwise the extents are multiplied by the scale, e.g. new left 210, old width 150
            ' and ScaleX 2 give a right edge of 510.
            _right = CInt(_left + (_right - shift.X) * transform.ScaleX)
            _bottom = CInt(_top + (_bottom - shift.Y) * transform.ScaleY)
        End If

        ' A moved or resized object is marked changed, so Save writes it.
        If shift.OffsetX <> 0 Or shift.OffsetY <> 0 Or Width <> oldWidth Or Height <> oldHeight Then _changed = True

        'Get the factor
        shift.ScaleX = Width / oldWidth
        ' The / operator divides in floating point, so the ratio of new to old size is kept, e.g.
        ' 300 over 150 gives 2.
        shift.ScaleY = Height / oldHeight

        'Return
        Return shift

    End Function

    Public Function BuildParentPath(ByRef parent As DiagramObjectData) As String

        ' Point 1
        Dim pathX As Integer = parent.Right + 50
        ' CInt rounds halves to even, so Top -100 and Bottom -201 give a middle of -150.
        Dim parentY As Integer = CInt((parent.Top + parent.Bottom) / 2)

        ' Point 2
        Dim childY As Integer = CInt((_top + _bottom) / 2)

        If parent.Top = _top Then
            Return String.Format("{0}:{1};{2}:{3};", pathX, parentY, pathX, parentY)
        End If
        Return String.Format("{0}:{1};{2}:{3};", pathX, childY, pathX, parentY)
    End Function

End Class
End Namespace
