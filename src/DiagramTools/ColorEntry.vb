Namespace DiagramTools
Class ColorEntry
    Private ReadOnly _name As String

#Region "Variables"


    Private _idPrefix As String

#End Region

#Region "Properties"
 

    Public Property DisplayName() As String
        Get
            Return _displayName
        End Get
        Set(ByVal value As String)
            _displayName = value
        End Set
    End Property
    Private _displayName As String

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

    Public Property IdPrefix() As String
        Get
            ' Nothing compares equal to "" in Visual Basic, so an unset display name also falls
            ' back to the type name.
            If _idPrefix = "" Then
                Return _name
            Else
                Return _idPrefix
            End If
        End Get
        Set(ByVal value As String)
            _idPrefix = value
        End Set
    End Property

#End Region


    ''' <summary>
    ''' Constructor, create a requirement type with the default color
    ''' </summary>
    ''' <param name="as_this">Name of the requirement type</param>

    Public Sub New(ByVal as_this As String)
        'intialize variables
        _name = as_this
        ' Each entry gets its own ColorValue holding Color.Empty, so ParseDefinition can call
        ' Color.Parse right after construction.
        Color = New ColorValue()
    End Sub
End Class

End Namespace
