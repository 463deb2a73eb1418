' Holds one shape's placement on a diagram, either copied from an EA.DiagramObject or built empty,
' and writes it to the t_diagramobjects table. The setters of stored fields record a change only
' when the value differs. Update turns that flag into an INSERT or UPDATE and clears it.
' ApplyOffset moves and rescales the rectangle from an OffsetItem and returns what it actually
' applied, while CreatePathInfo builds connector path text between this shape and a parent. Name,
' ElementType and ModelID are filled from outside and are never written by Update.
Namespace MELLANEX
Class DiagramObject
    Private _top As Integer
    Private _bottom As Integer
    Private _left As Integer
    Private _right As Integer
    Private _sequence As Integer
    Private _diagramID As Integer
    Private _elementID As Integer
    Private _instanceID As Integer
    Private _classifierID As Integer
    Private _style As String
    ''' <summary>
    ''' Set by the stored-field setters and by ApplyOffset, then read and cleared by Update; the
    ''' ClassifierID, Name, ElementType and ModelID setters never set it.
    ''' </summary>
    Private _modified As Boolean

    ' Loaded from XML
    Private _name As String
    Private _elementType As String
    Private _modelID As String

    Public Property Top() As Integer
        Get
            Return _top
        End Get
        Set(ByVal value As Integer)
            ' Assigning an equal value returns early, so it does not mark the shape for writing;
            ' the same holds in each stored-field setter below.
            If _top = value Then Return
            _top = value
            _modified = True
        End Set
    End Property

    Public Property Bottom() As Integer
        Get
            Return _bottom
        End Get
        Set(ByVal value As Integer)
            If _bottom = value Then Return
            _bottom = value
            _modified = True
        End Set
    End Property

    Public Property Left() As Integer
        Get
            Return _left
        End Get
        Set(ByVal value As Integer)
            If _left = value Then Return
            _left = value
            _modified = True
        End Set
    End Property

    Public Property Right() As Integer
        Get
            Return _right
        End Get
        Set(ByVal value As Integer)
            If _right = value Then Return
            _right = value
            _modified = True
        End Set
    End Property

    Public Property DiagramID() As Integer
        Get
            Return _diagramID
        End Get
        Set(ByVal value As Integer)
            If _diagramID = value Then Return
            _diagramID = value
            _modified = True
        End Set
    End Property

    Public Property ID() As Integer
        Get
            Return _elementID
        End Get
        Set(ByVal value As Integer)
            If _elementID = value Then Return
            _elementID = value
            _modified = True
        End Set
    End Property

    Public Property Style() As String
        Get
            Return _style
        End Get
        Set(ByVal value As String)
            If _style = value Then Return
            _style = value
            _modified = True
        End Set
    End Property

    Public Property Sequence() As Integer
        Get
            Return _sequence
        End Get
        Set(ByVal value As Integer)
            If _sequence = value Then Return
            _sequence = value
            _modified = True
        End Set
    End Property

    Public ReadOnly Property Height() As Integer
        Get
            ' Top minus Bottom, so it is positive only while Top is numerically greater than
            ' Bottom; for example, Top -50 and Bottom -110 give 60.
            Return (_top - _bottom)
        End Get
    End Property

    Public ReadOnly Property Width() As Integer
        Get
            Return (_right - _left)
        End Get
    End Property

    ''' <summary>
    ''' Not part of the SQL in Update, and its setter leaves _modified alone; DiagramObjects matches
    ''' shapes on this value.
    ''' </summary>
    Public Property ClassifierID() As Integer
        Get
            Return _classifierID
        End Get
        Set(ByVal value As Integer)
            _classifierID = value
        End Set
    End Property

    ' Following properties are not stored in the database
    ' They are loaded from xmi
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    Public Property ElementType() As String
        Get
            Return _elementType
        End Get
        Set(ByVal value As String)
            _elementType = value
        End Set
    End Property

    Public Property ModelID() As String
        Get
            Return _modelID
        End Get
        Set(ByVal value As String)
            _modelID = value
        End Set
    End Property

    ' Constructors
    Public Sub New()
        ' An _instanceID of 0 marks a shape with no table row yet, so its first Update inserts
        ' one.
        _instanceID = 0
        _modified = False
    End Sub

    ''' <summary>
    ''' Copies the stored fields directly rather than through the setters, so a freshly loaded shape
    ''' is unmodified and Update returns False until something changes; ClassifierID and the
    ''' XML-loaded fields stay unset.
    ''' </summary>
    Public Sub New(ByRef dgmObj As EA.DiagramObject)
        With dgmObj
            _top = .top
            _bottom = .bottom
            _left = .left
            _right = .right
            _diagramID = .DiagramID
            _elementID = .ElementID
            _style = .Style
            _sequence = .Sequence
            _instanceID = .InstanceID
        End With
    End Sub

    Public Function Update() As Boolean
        ' Returns False with no database call when nothing changed; the flag is cleared before the
        ' statement runs.
        If Not _modified Then Return False
        _modified = False
        Dim sqlString As String
        If _instanceID = 0 Then
            ' Doubling single quotes keeps the style text a valid SQL string literal; the numeric
            ' fields are formatted in directly.
            sqlString = String.Format("INSERT INTO t_diagramobjects (Diagram_ID, Object_ID, RectTop, RectLeft, RectRight, RectBottom, Sequence, ObjectStyle) VALUES ({0},{1},{2},{3},{4},{5},{6},'{7}')", _diagramID, _elementID, _top, _left, _right, _bottom, _sequence, Replace(_style, "'", "''"))
        Else
            sqlString = String.Format("UPDATE t_diagramobjects SET Diagram_ID = {0}, Object_ID = {1}, RectTop = {2}, RectLeft = {3}, RectRight = {4}, RectBottom = {5}, Sequence = {6}, ObjectStyle = '{7}' WHERE Instance_ID = {8}", _diagramID, _elementID, _top, _left, _right, _bottom, _sequence, Replace(_style, "'", "''"), _instanceID)
        End If

        SQLExecute.Run(sqlString)
        ' The new row's ID is kept, so the next Update of this shape updates that row.
        If _instanceID = 0 Then _instanceID = CInt(New SQLQuery("SELECT MAX(Instance_ID) AS Instance_ID FROM t_diagramobjects").GetValue("Row"))
        Return True
    End Function

    ' Return type is OffsetItem
    Public Function ApplyOffset(ByVal offset As OffsetItem) As OffsetItem
        Dim ret As New OffsetItem
        ' A zero factor on either axis leaves the shape untouched and returns an all-zero
        ' OffsetItem, whose IsEmpty is True; OffsetList's left-only items have zero factors and so
        ' take this path.
        If offset.FactorX = 0 Or offset.FactorY = 0 Then Return ret
        ret.OriginalX = _left
        ret.OriginalY = _top
        Dim oldWidth As Integer = Width
        Dim oldHeight As Integer = Height

        ' Calculates new DiagramObject dimensions
        If offset.OriginalX <> 0 Then
            ' Scales the distance from the origin, then shifts. For example, origin 100, Left 160,
            ' factor 0.5 and offset 20 give 150. The Double is rounded into the Integer field.
            _left = offset.OriginalX + (_left - offset.OriginalX) * offset.FactorX + offset.OffsetX
            _top = offset.OriginalY + (_top - offset.OriginalY) * offset.FactorY + offset.OffsetY
        Else
            ' Without an origin the shape is only shifted, so Left 160 with OffsetX 20 becomes
            ' 180; the size is still handled below.
            _left += offset.OffsetX
            _top += offset.OffsetY
        End If

        ' The returned offsets are the movement actually applied to the top-left corner, in the
        ' form that OffsetItem.AddOffsetToPath adds to path points.
        ret.OffsetX = (_left - ret.OriginalX)
        ret.OffsetY = (_top - ret.OriginalY)
        ' Here _right - OriginalX is the old width and _bottom - OriginalY is old Bottom minus old
        ' Top. When both are at most 60, the size is kept and the shape only moves; for example,
        ' width 40 with Top 200 and Bottom 170 keeps width 40. Otherwise both extents are
        ' multiplied by the factors.
        If ((_right - ret.OriginalX) <= 60 And (_bottom - ret.OriginalY) <= 60) Then
            _right = _left + (_right - ret.OriginalX)
            _bottom = _top + (_bottom - ret.OriginalY)
        Else
            _right = _left + (_right - ret.OriginalX) * offset.FactorX
            _bottom = _top + (_bottom - ret.OriginalY) * offset.FactorY
        End If

        ' A moved or resized shape is marked modified, so Update writes it.
        If ret.OffsetX <> 0 Or ret.OffsetY <> 0 Or Width <> oldWidth Or Height <> oldHeight Then _modified = True
        ' The returned factors are new size over old size, so an unscaled shape reports 1.
        ret.FactorX = Width / oldWidth
        ret.FactorY = Height / oldHeight
        Return ret
    End Function

    ' Note: this code assumes that the required element 'parent' is to the left of the current element
    Public Function CreatePathInfo(ByRef parent As DiagramObject) As String
        ' Both returned points lie on x = parent.Right + 50. With a parent at Right 300, Top 100,
        ' Bottom 60 and this shape at Top 200, Bottom 160, the result is "350:180;350:80;"; when
        ' both tops are equal, both points use the parent's middle, 80.
        Dim pathInfoX As Integer = parent.Right + 50
        Dim pathInfoY As Integer = CInt((parent.Top + parent.Bottom) / 2)
        Dim pathInfoY2 As Integer = CInt((_top + _bottom) / 2)

        If parent.Top = _top Then Return String.Format("{0}:{1};{2}:{3};", pathInfoX, pathInfoY, pathInfoX, pathInfoY)
        Return String.Format("{0}:{1};{2}:{3};", pathInfoX, pathInfoY2, pathInfoX, pathInfoY)
    End Function
End Class
End Namespace
