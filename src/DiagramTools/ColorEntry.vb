Namespace DiagramTools
Class ColorEntry
    Private ReadOnly _name As String

#Region "Variables"


    Private _displayName As String

#End Region

#Region "Properties"
 

    Public Property ColorName() As String
        Get
            Return _colorName
        End Get
        Set(ByVal value As String)
            _colorName = value
        End Set
    End Property
    Private _colorName As String

    ''' <summary>
    ''' The stored object itself is returned, and calling Parse on it changes this entry's colour.
    ''' </summary>
    Public Property Color() As ColorValue
        Get
            Return _color
        End Get
        Set(ByVal value As ColorValue)
            _color = value
        End Set
    End Property
    Private _color As ColorValue

    Public Property DisplayName() As String
        Get
            ' Nothing compares equal to "" in Visual Basic, so an unset display name also falls
            ' back to the type name.
            If _displayName = "" Then ' Set the default regex value, it's the name
                Return _name
            Else
                Return _displayName
            End If
        End Get
        Set(ByVal value As String)
            _displayName = value
        End Set
    End Property

#End Region


    ''' <summary>
    ''' Constructor, create a ZType with default color
    ''' </summary>
    ''' <param name="as_this">Name of ZType</param>

    Public Sub New(ByVal as_this As String)
        'intialize variables
        _name = as_this
        ' Each entry gets its own ColorValue holding Color.Empty, so ParseColors can call
        ' Color.Parse right after construction.
        Color = New ColorValue()
    End Sub
End Class

End Namespace
