' Holds a requirement group type's display name, color and ID; the ID falls back to the display
' name while unset or empty.
Namespace MELLANEX
Friend Class RequirementGroupType
    Public Sub New(ByVal name As String)
        Me.DisplayName = name
        Me.Color = New MyColor
    End Sub

    Private _id As String
    Public Property ID As String
        Get
            ' Visual Basic compares Nothing as equal to "", so an unassigned field also falls
            ' back.
            If _id = "" Then
                Return Me.DisplayName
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
