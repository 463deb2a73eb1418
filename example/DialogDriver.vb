Imports System.Reflection

Namespace Example
    ''' <summary>
    ''' Answers the windows that the add-in opens as a user would: it prints each window's caption and
    ''' message, fills the controls named in Values, then, when Confirm is set, presses OK (the
    ''' window's accept button, else its first button). Without Confirm the windows wait for the user.
    ''' </summary>
    Public Class DialogDriver
        Public Shared ReadOnly Values As New List(Of KeyValuePair(Of String, String))
        Public Shared Confirm As Boolean
        ''' <summary>Milliseconds a window stays open before it is answered.</summary>
        Public Shared Delay As Integer = 300
        ''' <summary>When set, called for each new modal window instead of filling and confirming it.</summary>
        Public Shared Hook As Action(Of Form)
        Public Shared ReadOnly Seen As New List(Of String)
        Private Shared ReadOnly opened As New Dictionary(Of Form, Date)
        <ThreadStatic> Private Shared timer As Timer

        Public Shared Sub Start()
            If timer IsNot Nothing Then Return
            timer = New Timer With {.Interval = 100}
            AddHandler timer.Tick, AddressOf Tick
            timer.Start()
        End Sub

        Private Shared Sub Tick(sender As Object, e As EventArgs)
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                If Not f.Modal OrElse Not f.Visible Then Continue For
                If Not opened.ContainsKey(f) Then
                    opened(f) = Date.Now
                    Dim text As String = f.Text & ": " & MessageOf(f)
                    Seen.Add(text)
                    Console.WriteLine("[window] " & text)
                    Continue For
                End If
                If opened(f) = Date.MaxValue OrElse (Date.Now - opened(f)).TotalMilliseconds < Delay Then Continue For
                opened(f) = Date.MaxValue
                If Hook IsNot Nothing Then
                    Hook(f)
                ElseIf Confirm Then
                    Fill(f)
                    Press(f)
                End If
            Next
        End Sub

        ''' <summary>The text of a message box, which Mono's box keeps in a field and paints.</summary>
        Private Shared Function MessageOf(f As Form) As String
            For Each fi As FieldInfo In f.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic)
                If fi.FieldType Is GetType(String) AndAlso fi.Name.ToLower().Contains("text") Then Return CStr(fi.GetValue(f))
            Next
            Return ""
        End Function

        ''' <summary>Sets each named control, or the value cell of the grid row with that name.</summary>
        Public Shared Sub Fill(f As Form)
            For Each pair In Values
                Dim found As Control() = f.Controls.Find(pair.Key, True)
                If found.Length > 0 Then
                    SetControl(found(0), pair.Value)
                Else
                    For Each grid As DataGridView In AllControls(f).OfType(Of DataGridView)()
                        For Each row As DataGridViewRow In grid.Rows.Cast(Of DataGridViewRow)().ToList()
                            If CStr(row.Cells(0).Value) = pair.Key Then
                                grid.CurrentCell = row.Cells(1)
                                row.Cells(1).Value = pair.Value
                            End If
                        Next
                    Next
                End If
            Next
        End Sub

        Private Shared Sub SetControl(c As Control, value As String)
            If TypeOf c Is CheckBox Then
                CType(c, CheckBox).Checked = CBool(value)
            ElseIf TypeOf c Is RadioButton Then
                CType(c, RadioButton).Checked = CBool(value)
            ElseIf TypeOf c Is CheckedListBox Then
                Dim list As CheckedListBox = CType(c, CheckedListBox)
                For i As Integer = 0 To list.Items.Count - 1
                    list.SetItemChecked(i, value.Split(","c).Contains(list.Items(i).ToString()))
                Next
            ElseIf TypeOf c Is ListBox Then
                CType(c, ListBox).SelectedItem = CType(c, ListBox).Items.Cast(Of Object).FirstOrDefault(Function(o) o.ToString() = value)
            ElseIf TypeOf c Is ComboBox AndAlso CType(c, ComboBox).Items.Count > 0 Then
                CType(c, ComboBox).SelectedIndex = CType(c, ComboBox).FindStringExact(value)
            Else
                c.Text = value
            End If
        End Sub

        Public Shared Sub Press(f As Form)
            Dim accept As IButtonControl = f.AcceptButton
            If accept Is Nothing Then accept = AllControls(f).OfType(Of Button)().OrderBy(Function(b) b.TabIndex).FirstOrDefault()
            If accept IsNot Nothing Then
                accept.PerformClick()
            Else
                f.DialogResult = DialogResult.OK
            End If
        End Sub

        Public Shared Function AllControls(c As Control) As IEnumerable(Of Control)
            Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(AllControls(x)))
        End Function
    End Class
End Namespace
