Imports System.Globalization
Imports System.Drawing


Namespace MELLANEX
''' <summary>
''' Classe permettant un accès direct aux couleurs de projet
''' </summary>
Friend Class MyColor

#Region "Propriétés"
    Public Property Color As Color
#End Region


#Region "Constructeur"
    Public Sub New()
        'Initialise l'objet
        Color = color.Empty
    End Sub
#End Region


#Region "Méthode surchargée"
    Public Overrides Function ToString() As String

        'Initialise la variable
        Dim converter As New ColorConverter
        Dim colorText As String = converter.ConvertToString(Color)
        ' ColorConverter separates components with the current culture's list separator, for
        ' example "255; 128; 0"; replacing it with "," makes the stored text independent of
        ' culture.
        Return colorText.Replace(CultureInfo.CurrentCulture.TextInfo.ListSeparator, ",")

    End Function
#End Region


#Region "Méthodes"
    Public Sub SetFromString(ByVal colorText As String)

        'Initialise la variable
        colorText = colorText.Replace(",", CultureInfo.CurrentCulture.TextInfo.ListSeparator)
        ' Reverses the separator change of ToString; known colour names such as "Red" are also
        ' accepted, and unreadable text throws.
        Dim converter As New ColorConverter
        Color = CType(converter.ConvertFromString(colorText), Color)

    End Sub

    ''' <summary>
    ''' Transformation de la couleur en nombre (Inverse dans EA))
    ''' </summary>
    ''' <returns>Nombre approprié; -1 si la couleur est vide ou noire</returns>
    Public Function ToInteger() As Integer
        ' The value is in BGR order: R=255, G=128, B=0 gives 128*256+255 = 33023. Color equality
        ' also compares the known-colour name, so an unnamed black made with FromArgb gives 0, not
        ' -1.
        If Me.Color = Color.Empty Or Me.Color = Drawing.Color.Black Then Return -1
        'Transformation
        Return (Me.Color.B * 65536) + (Me.Color.G * 256) + Me.Color.R
    End Function
#End Region


#Region "Opérateurs de conversion"
    ''' <summary>
    ''' Conversion de MyColor vers Drawing.Color
    ''' </summary>
    ''' <param name="myCol">Color à convertir</param>
    Public Shared Widening Operator CType(ByVal myCol As MyColor) As Drawing.Color
        'Retour
        Return myCol.Color
    End Operator

    ''' <summary>
    ''' Conversion de Drawing.color vers MyColor
    ''' </summary>
    ''' <param name="col">Color à convertir</param>
    Public Shared Widening Operator CType(ByVal col As Drawing.Color) As MyColor
        'Initialise la variable
        Dim result As New MyColor

        'Rempli l'objet
        result.Color = col

        'Retour
        Return result
    End Operator
#End Region

End Class
End Namespace
