Namespace DiagramTools
''' <summary>
''' Store the inverted interface and their correspondence
''' </summary>
Class IdRemap

#Region "Variables"

    'key : id of inverted interface
    'value : id of origin interface
    Private ReadOnly _map As Dictionary(Of Integer, Integer)

#End Region

#Region "Constructor"

    Public Sub New()
        'initialize the variable
        _map = New Dictionary(Of Integer, Integer)
    End Sub

#End Region

#Region "Function"

#Region "1) Public Functions"

    Default Public Property Item(ByVal as_this As Integer) As Integer
        Get
            ' Unmapped IDs map to themselves, so callers can pass any interface ID.
            If HasMapping(as_this) Then
                Return _map(as_this)
            Else
                Return as_this
            End If

        End Get
        Set(ByVal value As Integer)
            ' The setter goes through SetMapping, so assigning to an ID that is already mapped is
            ' ignored.
            SetMapping(as_this, value)

        End Set
    End Property

    ''' <summary>
    ''' Returns the live key collection, so changing the map while enumerating it throws.
    ''' </summary>
    Public ReadOnly Property Keys() As Dictionary(Of Integer, Integer).KeyCollection
        Get
            Return _map.Keys
        End Get
    End Property

    ''' <summary>
    ''' Add the information in the object
    ''' </summary>

    Public Sub SetMapping(ByVal as_this As Integer, ByVal as_value As Integer)
        ' The first mapping stored for an inverted interface is kept.
        If _map.ContainsKey(as_this) Then
            Return
        End If
        'add the association with the initial interface id
        _map.Add(as_this, as_value)
    End Sub

    ''' <summary>
    ''' Indicate if a correspondence is stored for the interface
    ''' </summary>

    Public Function HasMapping(ByVal as_this As Integer) As Boolean
        Return _map.ContainsKey(as_this)
    End Function

#End Region

#End Region
End Class
End Namespace
