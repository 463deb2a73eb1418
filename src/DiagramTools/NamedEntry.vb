Namespace DiagramTools
''' <summary>
''' Benannter Eintrag mit Einstellungen und optionalem Anzeigenamen
''' </summary>
Friend Class NamedEntry

    Private _displayName As String

    Public Property Name As String
    Public Property Settings As ColorValue

    Public Sub New(ByVal entryName As String)
        Name = entryName
        ' Settings is never Nothing after construction.
        Settings = New ColorValue
    End Sub

    ''' <summary>
    ''' Anzeigename, wenn leer der Name
    ''' </summary>
    Public Property DisplayName As String
        Get
            ' Falls back to Name when the display name is unset, Nothing or empty.
            If _displayName = "" Then
                Return Name
            End If
            Return _displayName
        End Get
        Set(value As String)
            _displayName = value
        End Set
    End Property
End Class
End Namespace
