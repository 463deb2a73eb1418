' Stands in for the modelling host's API (namespace EA) over a SQLite model file: one table row
' behind an EA object. The row is read once (a snapshot); setters mark their columns, and Save
' inserts a new row (with a new ID and GUID) or writes only the marked columns back.
Namespace EA

    Friend Class RowData
        Friend ReadOnly Rep As Repository
        Friend ReadOnly Table As String
        Friend ReadOnly KeyColumn As String
        Friend ReadOnly GuidColumn As String
        Private _values As Dictionary(Of String, Object)
        Private ReadOnly _changed As New List(Of String)
        ''' <summary>For a new row: a column that takes its owner's ID when the row is first saved.</summary>
        Friend OwnerColumn As String
        Friend Owner As Func(Of Integer)

        Friend Sub New(rep As Repository, table As String, keyColumn As String, guidColumn As String, row As Dictionary(Of String, Object))
            Me.Rep = rep
            Me.Table = table
            Me.KeyColumn = keyColumn
            Me.GuidColumn = guidColumn
            _values = If(row, New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase))
        End Sub

        Friend ReadOnly Property Id As Integer
            Get
                Return GetInt(KeyColumn)
            End Get
        End Property

        Friend Function GetValue(column As String) As Object
            Dim value As Object = Nothing
            If _values.TryGetValue(column, value) AndAlso Not TypeOf value Is DBNull Then Return value
            Return Nothing
        End Function

        Friend Function GetStr(column As String) As String
            Dim value As Object = GetValue(column)
            If value Is Nothing Then Return ""
            Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
        End Function

        Friend Function GetInt(column As String) As Integer
            Dim value As Object = GetValue(column)
            If value Is Nothing Then Return 0
            Return Convert.ToInt32(value, Globalization.CultureInfo.InvariantCulture)
        End Function

        Friend Sub SetValue(column As String, value As Object)
            _values(column) = If(value, DBNull.Value)
            If Not _changed.Contains(column, StringComparer.OrdinalIgnoreCase) Then _changed.Add(column)
        End Sub

        ''' <summary>Stereotypes are kept bare ("MELLANEX::X" as "X"), an empty one as NULL.</summary>
        Friend Sub SetStereotype(value As String)
            Dim bare As String = Repository.BareName(value)
            SetValue("Stereotype", If(bare = "", Nothing, bare))
        End Sub

        Friend Function IsNew() As Boolean
            Return Id = 0
        End Function

        Friend Function IsChanged(column As String) As Boolean
            Return _changed.Contains(column, StringComparer.OrdinalIgnoreCase)
        End Function

        Friend Sub Save()
            If IsNew() Then
                If OwnerColumn IsNot Nothing AndAlso GetInt(OwnerColumn) = 0 AndAlso Owner IsNot Nothing Then SetValue(OwnerColumn, Owner())
                If GuidColumn IsNot Nothing AndAlso GetStr(GuidColumn) = "" Then SetValue(GuidColumn, Repository.NewGuid())
                Dim names As New List(Of String), args As New List(Of Object)
                For Each column As String In _changed
                    If String.Equals(column, KeyColumn, StringComparison.OrdinalIgnoreCase) Then Continue For
                    names.Add(column)
                    args.Add(_values(column))
                Next
                Dim sql As String
                If names.Count = 0 Then
                    sql = $"INSERT INTO {Table} DEFAULT VALUES"
                Else
                    sql = $"INSERT INTO {Table} ({String.Join(", ", names)}) VALUES ({String.Join(", ", names.Select(Function(n, i) "@p" & i))})"
                End If
                Rep.Run(sql, args.ToArray())
                Dim newId As Integer = CInt(Rep.Scalar("SELECT last_insert_rowid()"))
                _values = Rep.Rows($"SELECT * FROM {Table} WHERE {KeyColumn} = @p0", newId).First()
            ElseIf _changed.Count > 0 Then
                Dim args As New List(Of Object)
                Dim sets As New List(Of String)
                For Each column As String In _changed
                    sets.Add($"{column} = @p{args.Count}")
                    args.Add(_values(column))
                Next
                args.Add(Id)
                Rep.Run($"UPDATE {Table} SET {String.Join(", ", sets)} WHERE {KeyColumn} = @p{args.Count - 1}", args.ToArray())
            End If
            _changed.Clear()
        End Sub
    End Class

End Namespace
