Imports System.Reflection

Namespace Example
    ''' <summary>
    ''' Answers the windows that the add-in opens as a user would: it prints each window's caption and
    ''' message, fills the controls named in Values (by control name, by the text of the label beside
    ''' them, or by the first cell of a grid row; a tree gets its nodes of those texts ticked or
    ''' selected), then, when Confirm is set, presses the button named in Values, else OK (the
    ''' window's accept button, else its first button). A window still open after that is closed.
    ''' Without Confirm the windows wait for the user.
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
        Private Shared ReadOnly pressed As New Dictionary(Of Form, Date)
        Private Shared ReadOnly docked As New List(Of Form)
        <ThreadStatic> Private Shared timer As Timer

        Public Shared Sub Start()
            If timer IsNot Nothing Then Return
            timer = New Timer With {.Interval = 100}
            AddHandler timer.Tick, AddressOf Tick
            timer.Start()
        End Sub

        Private Shared Sub Tick(sender As Object, e As EventArgs)
            Dim modal As List(Of Form) = Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal AndAlso x.Visible).ToList()
            For Each f As Form In modal
                If Not opened.ContainsKey(f) Then
                    opened(f) = Date.Now
                    ' Forgotten once closed, so that the host's clean-up at file close collects it.
                    AddHandler f.FormClosed, Sub()
                                                 opened.Remove(f)
                                                 pressed.Remove(f)
                                             End Sub
                    Dim text As String = f.Text & ": " & MessageOf(f)
                    Seen.Add(text)
                    Console.WriteLine("[window] " & text)
                ElseIf Hook Is Nothing AndAlso Not Confirm Then
                    Continue For
                ElseIf pressed.ContainsKey(f) Then
                    ' Still open a second after its button, with no window above it: it is closed.
                    If Hook Is Nothing AndAlso f Is modal.Last() AndAlso (Date.Now - pressed(f)).TotalMilliseconds > 1000 Then f.Close()
                ElseIf (Date.Now - opened(f)).TotalMilliseconds >= Delay Then
                    pressed(f) = Date.Now
                    If Hook IsNot Nothing Then
                        Hook(f)
                    Else
                        ' Filled after this tick, so a window that a filled control opens is answered too.
                        f.BeginInvoke(New Action(Sub()
                                                     Fill(f)
                                                     Press(f)
                                                 End Sub))
                    End If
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
                Dim label As Label = AllControls(f).OfType(Of Label)().FirstOrDefault(Function(l) l.Text = pair.Key)
                If found.Length > 0 Then
                    SetControl(found(0), pair.Value)
                ElseIf label IsNot Nothing Then
                    AllControls(f).Where(Function(c) TypeOf c Is ComboBox OrElse TypeOf c Is TextBox).OrderBy(Function(c) Math.Abs(c.Top - label.Top)).First().Text = pair.Value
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
            If TypeOf c Is Button Then
                Return ' pressed instead of OK
            ElseIf TypeOf c Is CheckBox Then
                CType(c, CheckBox).Checked = CBool(value)
            ElseIf TypeOf c Is RadioButton Then
                CType(c, RadioButton).Checked = CBool(value)
            ElseIf TypeOf c Is CheckedListBox Then
                Dim list As CheckedListBox = CType(c, CheckedListBox)
                For i As Integer = 0 To list.Items.Count - 1
                    list.SetItemChecked(i, value.Split(","c).Contains(list.Items(i).ToString()))
                Next
            ElseIf TypeOf c Is TreeView Then
                Dim tree As TreeView = CType(c, TreeView)
                For Each node As TreeNode In Nodes(tree.Nodes).Where(Function(n) value.Split(","c).Contains(n.Text))
                    If tree.CheckBoxes Then node.Checked = True Else tree.SelectedNode = node
                Next
            ElseIf TypeOf c Is ListBox Then
                CType(c, ListBox).SelectedItem = CType(c, ListBox).Items.Cast(Of Object).FirstOrDefault(Function(o) o.ToString() = value)
            ElseIf TypeOf c Is TabControl Then
                CType(c, TabControl).SelectedTab = CType(c, TabControl).TabPages.Cast(Of TabPage).FirstOrDefault(Function(p) p.Text = value OrElse p.Name = value)
            ElseIf TypeOf c Is ComboBox AndAlso CType(c, ComboBox).Items.Count > 0 Then
                CType(c, ComboBox).SelectedIndex = CType(c, ComboBox).FindStringExact(value)
            Else
                c.Text = value
            End If
        End Sub

        ''' <summary>Fills each window docked in the host since the last call, as a user would, and clicks its button named in Values.</summary>
        Public Shared Sub FillDocked()
            For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) Not x.Modal AndAlso Not docked.Contains(x)).ToList()
                docked.Add(f)
                Fill(f)
                AllControls(f).OfType(Of Button)().FirstOrDefault(Function(b) Values.Any(Function(v) v.Key = b.Name))?.PerformClick()
            Next
        End Sub

        ''' <summary>Clicks after the current timer tick, so the windows the click opens are answered too.</summary>
        Public Shared Sub Press(f As Form)
            Dim accept As IButtonControl = AllControls(f).OfType(Of Button)().FirstOrDefault(Function(b) b.Visible AndAlso Values.Any(Function(v) v.Key = b.Name))
            If accept Is Nothing Then accept = f.AcceptButton
            If accept Is Nothing Then accept = AllControls(f).OfType(Of Button)().OrderBy(Function(b) b.TabIndex).FirstOrDefault()
            If accept IsNot Nothing Then
                f.BeginInvoke(New Action(AddressOf accept.PerformClick))
            Else
                f.DialogResult = DialogResult.OK
            End If
        End Sub

        Private Shared Function Nodes(list As TreeNodeCollection) As IEnumerable(Of TreeNode)
            Return list.Cast(Of TreeNode)().SelectMany(Function(n) {n}.Concat(Nodes(n.Nodes)))
        End Function

        Public Shared Function AllControls(c As Control) As IEnumerable(Of Control)
            Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(AllControls(x)))
        End Function
    End Class
End Namespace
