Imports System.Runtime.InteropServices
Imports EA

Namespace DiagramTools
''' <summary>
''' Builds an ID from an optional parent code, a prefix and the number after the highest existing ID
''' with the same stereotype.
''' </summary>
Friend Class RequirementIdGenerator

#Region "Component Fields & Server Variables..."

    Private _targetElement As Element                     ' Item we are adding the requirement to
    Private _prefix As String                     ' Requirement prefix
    Private _parentPrefix As String                     ' Parent ID with its separator

#End Region

#Region "Public Functions & Methods..."

    Public Function TryAssignNumber(ByRef element As Element) As Boolean
        If Not AppState.Project.AutoNumber Then Return False
        _targetElement = element

        'We can only check if we have an associated tagged prefix
        Dim entry = AppState.Project.SrTypes(_targetElement.Stereotype)
        If entry Is Nothing Then Return False
        ' The separator is appended before the empty check, so this fails only when both parts are
        ' empty.
        _prefix = entry.IdPrefix & AppState.Project.PrefixSeparator
        If _prefix = "" Then Return False

        Dim wrapper As New ElementWrapper(element)

        wrapper.Id = GetNextId(GetParentCode())

        Return wrapper.Save(True)
    End Function

    Private Function GetNextId(parentPrefix As String) As String
        ' Record the parent prefix, if any
        _parentPrefix = parentPrefix

        ' Select the requirements for this diagram
        Dim selQuery As String = "SELECT op.Value " +
            $"FROM t_object o, t_objectproperties op " +
            $"WHERE o.Object_ID = op.Object_ID AND " +
            $"o.Stereotype = '{_targetElement.Stereotype.Replace("'", "''")}' AND " +
            $"op.Property = 'ID' AND " +
            $"NOT o.Object_ID = {_targetElement.ElementID}"

        ' If we have a saved name, select where it exists
        If _parentPrefix.Contains(_prefix) Then
            ' Both filters contain the prefix, so every returned value holds it when NormaliseName
            ' searches for it.
            selQuery += $" AND op.Value LIKE '%{_parentPrefix.Replace("'", "''")}%'"
        Else
            selQuery += $" AND op.Value LIKE '%{_prefix.Replace("'", "''")}%'"
        End If

        ' Check if we have any
        Dim myQ As New QueryResult(selQuery)
        ' With no match, a parent code ending in the prefix gets the next number across all
        ' parents. For example, "P1.R-" with highest "R-007" gives "P1.R-008". The inner call
        ' clears _parentPrefix.
        If myQ.IsEmpty Then Return If(_parentPrefix <> "", If(Not _parentPrefix.EndsWith(_prefix), GetFirstId(), _parentPrefix + GetNextId("").Replace(_prefix, "")), GetFirstId())

        ' We have at least one requirement. Need to find the highest value and increment by 1.
        ' May need to strip off the prefix

        ' Create an array to hold the names so we can sort them easily
        Dim theList As New ArrayList

        ' Add each name to the list
        For Each nextReq As Xml.XmlNode In myQ
            theList.Add(NormaliseName(nextReq.InnerText))
        Next nextReq

        ' Sort the list - note that the numbers may need leading zeros for the sort to be reliable (S4-001 to S4-120 would sort incorrectly for example)
        theList.Sort(New NaturalStringComparer())

        ' Get the highest listed requirement name
        Dim highestName As String = CStr(theList(theList.Count - 1))
        ' An empty value becomes "0", which parses and yields 1.
        If highestName = "" Then highestName = "0"

        ' Split the name from the number
        Dim nextNum As Integer = 1
        Dim curNum As Integer
        ' "R-007" leaves "007", giving 8. A remainder that is not an integer starts again at 1.
        If Integer.TryParse(highestName.Replace(_prefix, ""), curNum) Then nextNum = CInt(highestName.Replace(_prefix, "")) + 1

        ' Return the number of this new Name = last Name + 1 or if no previous ones blank
        If _parentPrefix <> "" Then
            If Not _parentPrefix.Contains(_prefix) Then _parentPrefix += _prefix
            Return FormatId(_parentPrefix, nextNum)
        End If
        Return FormatId(_prefix, nextNum)
    End Function

    Private Function FormatId(prefix As String, number As Integer) As String
        ' Zero digits means no padding. Otherwise the number is padded to at least Level digits,
        ' so with 3 digits 8 becomes "008" and 1234 stays whole.
        If AppState.Project.NumberDigits = 0 Then Return prefix & number
        Return prefix & number.ToString(New String("0"c, AppState.Project.NumberDigits))
    End Function

    Private Function GetFirstId() As String
        If Not AppState.Project.UseParentIds Or _parentPrefix = "" Then Return FormatId(_prefix, 1)
        If Not _parentPrefix.Contains(_prefix) Then _parentPrefix += _prefix
        Return FormatId(_parentPrefix, 1)
    End Function

    ''' <summary>
    ''' Returns the ID of the requirement at the end of a Nesting connector from this element,
    ''' followed by ParentSeparator. Returns "" when the option is off or there is no such
    ''' requirement.
    ''' </summary>
    Private Function GetParentCode() As String
        If Not AppState.Project.UseParentIds Then Return ""

        ' Check for a parent requirement
        Dim parentQ As New QueryResult($"SELECT op.Value " +
            $"FROM t_objectproperties op, t_connector c, t_object o " +
            $"WHERE op.Property = 'ID' AND " +
            $"op.Object_ID = c.End_Object_ID AND " +
            $"c.Connector_Type = 'Nesting' AND " +
            $"o.Object_Type = 'Requirement' AND " +
            $"o.Object_ID = op.Object_ID AND " +
            $"c.Start_Object_ID = {_targetElement.ElementID}")

        ' If no Req, exit
        If parentQ.IsEmpty Then Return ""
        ' If we have null, not sure why this is needed, exit
        If parentQ.ToString = "" Then Return ""

        ' Get parent code
        Dim parentCode As String = $"{parentQ.GetValue("Row")}{AppState.Project.ParentSeparator}"

        ' Remove all but last parent if preferred
        If Not AppState.Project.KeepAllParents Then parentCode = TrimParents(parentCode)

        ' Return the string
        Return parentCode
    End Function

    ''' <summary>
    ''' Reduces an ID to prefix and number. With prefix "R-" and separator ".", "S4.R-012.2" gives
    ''' "R-012". The placeholder stops a separator inside the prefix from splitting it.
    ''' </summary>
    Private Function NormaliseName(name As String) As String
        ' Replace any temporary Name
        If _parentPrefix.Contains(_prefix) Then name = name.Replace(_parentPrefix, _prefix)

        ' Remove any indication of parents if present
        ' The prefix is found in any letter case, as the LIKE in GetNextId matches it.
        name = Replace(name.Substring(name.IndexOf(_prefix, StringComparison.OrdinalIgnoreCase)), _prefix, "REQID", Compare:=CompareMethod.Text)

        ' Check if we have parents remaining
        If Not name.Contains(AppState.Project.ParentSeparator) Then Return name.Replace("REQID", _prefix)

        ' Return the part before the first parent separator
        Return Split(name, AppState.Project.ParentSeparator, , CompareMethod.Binary)(0).Replace("REQID", _prefix)
    End Function

    ''' <summary>
    ''' Keeps the last parent and any earlier parts that are integers or the prefix without hyphens.
    ''' For example, "R-3.R-5." with prefix "R-" gives "R-5.". Only the first character of
    ''' ParentSeparator splits.
    ''' </summary>
    Private Function TrimParents(name As String) As String
        ' Must have at least a parent, start with the name
        Dim allParents As String() = name.Split(CChar(AppState.Project.ParentSeparator))
        Dim theFinalName As String = allParents(allParents.Length - 1)

        ' Can exit if we have just one parent
        Dim lastParentIndex As Integer = allParents.Length - 2

        ' Iterate from last parent
        For i As Integer = lastParentIndex To 0 Step -1

            theFinalName = allParents(i) + AppState.Project.ParentSeparator + theFinalName

            ' Exit if not numeric and not the prefix
            Dim curNum As Integer
            If Not Integer.TryParse(allParents(i), curNum) AndAlso allParents(i) <> _prefix.Replace("-", "") Then Exit For
        Next i

        ' Return the name
        Return theFinalName
    End Function

    Public Function GenerateId(ByRef element As Element, groupName As String) As String
        ' Get the prefix for this stereotype
        _targetElement = element
        _prefix = AppState.Project.GroupTypes(groupName).IdPrefix
        ' The prefix is checked before the separator is appended, and no parent code is used.
        If _prefix = "" Then Return ""
        _prefix += AppState.Project.PrefixSeparator

        Return GetNextId("")
    End Function



#End Region

End Class

Friend Class NaturalStringComparer
    Implements IComparer, IComparer(Of String)

    ''' <summary>
    ''' Orders digit runs by value, so "R-9" sorts before "R-10".
    ''' </summary>
    <DllImport("shlwapi.dll", EntryPoint:="StrCmpLogicalW", ExactSpelling:=True, CharSet:=CharSet.Unicode)>
    Private Shared Function StrCmpLogicalW(ByVal p0 As String, ByVal p1 As String) As Integer
    End Function

    ' Call this with just two strings.
    Public Function Compare(ByVal x As String, ByVal y As String) As Integer Implements IComparer(Of String).Compare

        Return StrCmpLogicalW(x, y)

    End Function

    ' Call this with any object.
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

        Return Compare(x.ToString(), y.ToString())

    End Function

End Class

End Namespace
