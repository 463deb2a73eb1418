' Orders XmlElements by the text of their child element named sortKey1, using the Windows
' natural-order string comparison so that embedded numbers compare by value, for example "2"
' before "10". Elements with empty sortKey1 text go after all others and are ordered among
' themselves by sortKey2. Both keys must be set before sorting, and each element needs those child
' elements.
Imports System.Xml
Imports System.Collections
Imports System.Collections.Generic

Namespace MELLANEX
Class MyXMLComparer
    Implements IComparer, IComparer(Of XmlElement)

    Sub New()
    End Sub

    <System.Runtime.InteropServices.DllImport("shlwapi.dll", CharSet:=System.Runtime.InteropServices.CharSet.Unicode)> _
    Private Shared Function StrCmpLogicalW(ByVal x As String, ByVal y As String) As Integer
    End Function

    Public Function Compare(ByVal x As XmlElement, ByVal y As XmlElement) As Integer Implements System.Collections.Generic.IComparer(Of System.Xml.XmlElement).Compare
        If x.Item(sortKey1).InnerText = "" And y.Item(sortKey1).InnerText = "" Then
            ' Try char comparison on Name attributes for Component and UseCase
            Return StrCmpLogicalW(x.Item(sortKey2).InnerText, y.Item(sortKey2).InnerText)
        End If
        If x.Item(sortKey1).InnerText = "" Then Return 1  ' x > y
        If y.Item(sortKey1).InnerText = "" Then Return -1 ' x < y
        ' We have to do numeric comparison
        Return StrCmpLogicalW(x.Item(sortKey1).InnerText, y.Item(sortKey1).InnerText) ' Do numeric comparison on SortKey1 attributes
    End Function

    ''' <summary>
    ''' Casts both arguments, so anything other than an XmlElement throws InvalidCastException.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim compareXml1 As XmlElement = CType(x, XmlElement)
        Dim compareXml2 As XmlElement = CType(y, XmlElement)
        Return Compare(compareXml1, compareXml2)
    End Function

    Public sortKey1 As String
    Public sortKey2 As String
End Class
End Namespace
