' Remembers each dialog's bounds under its form name and restores them the next time it opens.
' LoadSetting must run before the other methods, since it creates the dictionary from the
' DialogPosition2 setting. SavePosition updates one entry and writes the whole dictionary back at
' once.
Namespace MELLANEX
Friend Class DialogPositionManager
    Private _positions As Dictionary(Of String, Rectangle)

    Public Sub LoadPosition(ByRef dialog As Form)
        ' Holding Alt alone while the dialog loads skips restoring, so the dialog keeps its
        ' default place.
        If Control.ModifierKeys = Keys.Alt Then
            Return
        End If
        If Not _positions.ContainsKey(dialog.Name) Then
            Return
        End If

        Dim rect As Rectangle = _positions(dialog.Name)
        Dim originalLocation As Point = dialog.Location
        dialog.Left = rect.X
        dialog.Top = rect.Y
        dialog.Width = rect.Width
        dialog.Height = rect.Height
        ' Checked after moving, against the screen the dialog now lies on. If the saved rectangle
        ' is wholly outside that working area, such as on a removed monitor, only the location is
        ' put back and the saved size stays.
        If Not Screen.GetWorkingArea(dialog).IntersectsWith(rect) Then
            dialog.Location = originalLocation
        End If
    End Sub

    Public Sub SavePosition(ByRef dialog As Form)

        Dim rect As New Rectangle
        rect.X = dialog.Left
        rect.Y = dialog.Top
        rect.Width = dialog.Width
        rect.Height = dialog.Height
        If _positions.ContainsKey(dialog.Name) Then
            _positions(dialog.Name) = rect
        Else
            _positions.Add(dialog.Name, rect)
        End If
        SaveSetting()
    End Sub
    Sub LoadSetting()
        My.Settings.Reload()
        _positions = New Dictionary(Of String, Rectangle)
        ' Entries have the form name,x,y,width,height and are separated by semicolons; any entry
        ' without exactly five fields is skipped.
        Dim poses() As String = My.Settings.DialogPosition2.Split(";")
        For Each pos As String In poses
            If pos = "" Then
                Continue For
            End If
            Dim sets() As String = pos.Split(",")
            If sets.Length <> 5 Then
                Continue For
            End If
            Dim rect As Rectangle
            rect.X = CInt(sets(1))
            rect.Y = CInt(sets(2))
            rect.Width = CInt(sets(3))
            rect.Height = CInt(sets(4))
            _positions.Add(sets(0), rect)
        Next
    End Sub
    Sub SaveSetting()
        Dim setting As String = ""
        For Each key As String In _positions.Keys
            Dim rect As Rectangle = _positions(key)
            setting &= String.Format("{0},{1},{2},{3},{4};", key, rect.X, rect.Y, rect.Width, rect.Height)
        Next
        My.Settings.DialogPosition2 = setting.Trim(";")
        My.Settings.Save()
    End Sub

End Class
End Namespace
