' Describes a requirement stereotype with its display name, color and ID prefix; ID returns the
' stereotype until a non-empty value is set, since Nothing compares equal to "" here.
Namespace MELLANEX
Friend Class RequirementType

    Private ReadOnly _stereotype As String

    Public Sub New(ByVal stereotype As String)
        _stereotype = stereotype
        Me.Color = New MyColor
    End Sub

    Private _id As String
    Public Property ID As String
        Get
            If _id = "" Then
                Return _stereotype
            Else
                Return _id
            End If
        End Get
        Set(value As String)
            _id = value
        End Set
    End Property
    Public Property DisplayName As String
    Public Property Color As MyColor
End Class
End Namespace
