' Holds one attribute definition and converts it to and from a text record of the form
' name:target:value:type followed by "#". The Name, Value and Type setters throw when the text
' contains a colon, semicolon or hash, and Name also refuses blank text, while Target is not
' checked. The constructor parses through those setters, so a bad record raises the same errors.
Namespace DiagramTools

Class AttributeItem
    Private _name As String
    Private _value As String
    Private _datatype As String

    Public Property Target As String

    Public Property Name As String
        Get
            Return _name
        End Get
        Set(value As String)
            If value.Trim().Length = 0 Then
                Throw New Exception(My.Resources.ErrorEmptyName)
            End If
            If System.Text.RegularExpressions.Regex.IsMatch(value, "[:;#]") Then
                Throw New Exception(My.Resources.ErrorInvalidCharName)
            End If
            _name = value
        End Set
    End Property

    Public Property Value As String
        Get
            Return _value
        End Get
        Set(newValue As String)
            If System.Text.RegularExpressions.Regex.IsMatch(newValue, "[:;#]") Then
                Throw New Exception(My.Resources.ErrorInvalidCharDefault)
            End If
            _value = newValue
        End Set
    End Property

    Public Property [Type] As String
        Get
            Return _datatype
        End Get
        Set(value As String)
            If System.Text.RegularExpressions.Regex.IsMatch(value, "[:;#]") Then
                Throw New Exception(My.Resources.ErrorInvalidCharOptions)
            End If
            _datatype = value
        End Set
    End Property

    Public Sub New(s As String)
        If s.Length = 0 Then
            Exit Sub
        End If

        ' Text without a colon is taken as a bare name, and Target, Value and Type stay Nothing.
        If s.Contains(":") = False Then
            ' Support for old Format
            Me.Name = s
        Else
            Dim t() As String = s.Split(":"c)
            ' A record with other than four fields, such as "a:b:c", or with an empty first field
            ' leaves every field Nothing rather than failing.
            If t.Length <> 4 Then
                Exit Sub
            End If
            If t(0).Length = 0 Then
                Exit Sub
            End If

            Name = t(0)
            Target = t(1)
            Value = t(2)
            [Type] = t(3)
        End If
    End Sub

    ''' <summary>
    ''' Returns a String Definition of the Attribute
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("{0}:{1}:{2}:{3}#", _name, Target, _value, _datatype)
    End Function
End Class
End Namespace
