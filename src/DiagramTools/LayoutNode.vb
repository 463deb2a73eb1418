Namespace DiagramTools
''' <summary>
''' Einzelner Eintrag im LayoutCache
''' </summary>
Friend Class LayoutNode

    Public Sub New()

    End Sub

    Private _x As Integer
    Public Property X As Integer
        Get
            Return _x
        End Get
        Set(value As Integer)
            _x = value
        End Set
    End Property

    Private _y As Integer
    Public Property Y As Integer
        Get
            Return _y
        End Get
        Set(value As Integer)
            _y = value
        End Set
    End Property

    Private _offsetX As Integer
    Public Property OffsetX As Integer
        Get
            Return _offsetX
        End Get
        Set(value As Integer)
            _offsetX = value
        End Set
    End Property

    Private _offsetY As Integer
    Public Property OffsetY As Integer
        Get
            Return _offsetY
        End Get
        Set(value As Integer)
            _offsetY = value
        End Set
    End Property

    ''' <summary>
    ''' Faktor, um das die Breite kleiner ist, als die Gesamtsumme der Anforderungselemente (im Verhältnis) bei Quadrantendiagrammen
    ''' </summary>
    Private _scaleX As Double
    Public Property ScaleX As Double
        Get
            Return _scaleX
        End Get
        Set(value As Double)
            _scaleX = value
        End Set
    End Property
    ''' <summary>
    ''' Faktor, um das die Höhe des Diagramms kleiner ist, als die Gesamtsumme der Anforderungselemente (im Verhältnis) bei Quadrantendiagrammen
    ''' </summary>
    Private _scaleY As Double
    Public Property ScaleY As Double
        Get
            Return _scaleY
        End Get
        Set(value As Double)
            _scaleY = value
        End Set
    End Property
    ''' <summary>
    ''' Prüft, ob Offset und Position Default sind
    ''' </summary>
    ''' <returns>True, wenn Offset und Position 0 sind, oder False alles andere</returns>
    Public Function IsEmpty() As Boolean
        ' Scale factors are ignored, so a stored node at 0,0 with zero offsets also counts as
        ' empty.
        If _offsetX = 0 And _offsetY = 0 And _x = 0 And _y = 0 Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Koordinaten aller Punkte einer Assoziation um den Offset verschieben
    ''' </summary>
    ''' <param name="orgValue">OriginalString</param>
    ''' <returns>String mit veränderten Koordinaten</returns>
    Public Function ShiftCoordinates(ByVal orgValue As String) As String
        ' Shifts every "x:y" part by the offsets and copies other non-empty parts unchanged. With
        ' OffsetX 3 and OffsetY -2, "10:20;A" becomes "13:18;A;". The result always ends with ";".
        If orgValue = "" Then
            Return ""
        End If

        Dim result As String = ""
        Dim parts() As String = orgValue.Split(";"c)
        For Each teil As String In parts
            If teil.Contains(":") Then
                ' Only the first two fields of a colon split are used, and non-numeric text
                ' throws. The left value must be an Integer, while the right one may be
                ' fractional.
                Dim linkeSeite As Integer = CType(teil.Split(":"c)(0), Integer)
                Dim rechteSeite As Double = CType(teil.Split(":"c)(1), Double)
                result = result & (String.Format("{0}:{1};", linkeSeite + _offsetX, rechteSeite + _offsetY))
            ElseIf teil <> "" Then
                result = result & (String.Format("{0};", teil))
            End If

        Next

        Return result
    End Function


 
End Class
End Namespace
