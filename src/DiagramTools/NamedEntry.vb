Namespace DiagramTools
''' <summary>
''' Benannter Eintrag mit Einstellungen und optionalem Anzeigenamen
''' </summary>
Friend Class NamedEntry

    Private _idPrefix As String

    Public Property Name As String
    Public Property Color As ColorValue

    Public Sub New(ByVal entryName As String)
        Name = entryName
        ' Color is never Nothing after construction.
        Color = New ColorValue
    End Sub

    ''' <summary>
    ''' Anzeigename, wenn leer der Name
    ''' </summary>
    Public Property IdPrefix As String
        Get
            ' Falls back to Name when the display name is unset, Nothing or empty.
            If _idPrefix = "" Then
                Return Name
            End If
            Return _idPrefix
        End Get
        Set(value As String)
            _idPrefix = value
        End Set
    End Property
End Class
End Namespace
