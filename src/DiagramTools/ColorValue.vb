Imports System.Globalization
Namespace DiagramTools
''' <summary>
''' Manage the color definition of type of block and the converpondence between color and number
''' </summary>
Class ColorValue

#Region "Properties"

    Public Property Color() As Color
        Get
            Return _color
        End Get
        Set(ByVal value As Color)
            _color = value
        End Set
    End Property
    Private _color As Color = Color.Empty

#End Region

#Region "Function"

    ''' <summary>
    ''' return the string representing the coulour
    ''' </summary>

    Public Overrides Function ToString() As String
        Dim coulConv As New ColorConverter

        ' For colours without a known name, the converter joins components with the culture's list
        ' separator. It is replaced by "," so stored strings read the same on every machine.
        Dim str As String = coulConv.ConvertToString(Color)

        'replace the list separator who depends of  the system settings  
        Return str.Replace(CultureInfo.CurrentCulture.TextInfo.ListSeparator, ",")

    End Function

    ''' <summary>
    ''' Initialize the color form the string
    ''' </summary>

    Public Sub Parse(ByVal as_this As String)
        ' initilise color
        as_this = as_this.Replace(",", CultureInfo.CurrentCulture.TextInfo.ListSeparator)
        ' Commas were turned back into the culture's separator above because the converter splits
        ' on it. A string it cannot read makes ConvertFromString throw.
        Dim coulConv As New ColorConverter
        Color = CType(coulConv.ConvertFromString(as_this), Color)

    End Sub

    ''' <summary>
    ''' Define the value of the number associted with the color
    ''' </summary>

    Public Function ToBgr() As Integer
        ' Empty and black both give -1, so pure black cannot be told apart from no colour.
        If Color = Color.Empty Or Color = Color.Black Then 'no color is given -> -1
            Return -1
        End If
        ' Packs as 0x00BBGGRR, e.g. R=255, G=128, B=0 gives 0x0080FF = 33023.
        Return (Color.B * &H10000) + (Color.G * &H100) + Color.R
    End Function

    Public Shared Widening Operator CType(ByVal as_this As ColorValue) As Color
        Return as_this.Color
    End Operator

    Public Shared Widening Operator CType(ByVal as_this As Color) As ColorValue
        Dim result As New ColorValue()
        result.Color = as_this
        Return result
    End Operator

#End Region

End Class

End Namespace
