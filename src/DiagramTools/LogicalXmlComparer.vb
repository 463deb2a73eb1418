Imports System.Xml
Imports System.Runtime.InteropServices

Namespace DiagramTools
''' <summary>
''' Vergleicht zwei Elemente miteinander
''' </summary>
Friend Class LogicalXmlComparer
    Implements IComparer, IComparer(Of XmlElement)

    ''' <summary>
    ''' Both keys must name child elements present in every compared element. A missing child makes
    ''' the indexer return Nothing, and reading InnerText then throws.
    ''' </summary>
    Public PrimaryKey As String
    Public SecondaryKey As String
    <DllImport("shlwapi.dll", CharSet:=CharSet.Unicode)>
    Private Shared Function StrCmpLogicalW(ByVal p0 As String, ByVal p1 As String) As Integer
    End Function

    ''' <summary>
    ''' Vergleich zweier Elemente mit Angabe der Elemente
    ''' </summary>
    ''' <param name="xmlX">Element X</param>
    ''' <param name="xmlY">Element Y</param>
    ''' <returns>0 wenn identisch, 1 wenn größer, -1 wenn kleiner</returns>
    Public Function Compare(ByVal xmlX As XmlElement, ByVal xmlY As XmlElement) As Integer Implements IComparer(Of XmlElement).Compare

        ' Elements with an empty primary key sort after all others and are ordered among
        ' themselves by SecondaryKey. SecondaryKey is ignored when both primary keys are filled.
        If xmlX(PrimaryKey).InnerText = "" And xmlY(PrimaryKey).InnerText = "" Then
            Return StrCmpLogicalW(xmlX(SecondaryKey).InnerText, xmlY(SecondaryKey).InnerText)
        End If
        If xmlX(PrimaryKey).InnerText = "" Then
            Return 1
        End If
        If xmlY(PrimaryKey).InnerText = "" Then
            Return -1
        End If
        ' StrCmpLogicalW compares digit runs by numeric value, so "Req2" sorts before "Req10".
        Return StrCmpLogicalW(xmlX(PrimaryKey).InnerText, xmlY(PrimaryKey).InnerText)

    End Function

    ''' <summary>
    ''' Vergleich zweier Daten-Objekte
    ''' </summary>
    ''' <param name="x">Element X</param>
    ''' <param name="y">Element Y</param>
    ''' <returns>0 wenn identisch, 1 wenn größer, -1 wenn kleiner</returns>
    Public Function Compare(ByVal x As [Object], ByVal y As [Object]) As Integer Implements IComparer.Compare
        ' Arguments that are not XmlElement throw an InvalidCastException.
        Return Compare(CType(x, XmlElement), CType(y, XmlElement))
    End Function

End Class
End Namespace
