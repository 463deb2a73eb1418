Namespace DiagramTools
''' <summary>
''' Save the position and the size of windows in the settings.
''' </summary>
Class WindowLayoutStore

#Region "Variables"

    ''' <summary>
    ''' Filled only by LoadPositions, which must run before RestorePosition or SavePosition.
    ''' </summary>
    Private _positions As Dictionary(Of String, Rectangle)

#End Region

#Region "Function"

#Region "1) Public Functions"

    ''' <summary>
    ''' Apply the saved position and size to the window if any.
    ''' </summary>

    Public Sub RestorePosition(ByRef as_this As Form)
        ' Holding Alt while the form opens skips the saved layout and keeps the form's default
        ' position and size.
        If Control.ModifierKeys = Keys.Alt Then
            Return
        End If

        ' Forms are keyed by Name, so two forms with the same Name share one saved layout.
        If Not _positions.ContainsKey(as_this.Name) Then
            Return
        End If

        'apply the position and the size
        Dim rect As Rectangle = _positions(as_this.Name)
        ' The current location is kept so it can be put back if the saved rectangle is off every
        ' working area. The saved size is applied either way.
        Dim pos As Point = as_this.Location
        as_this.Left = rect.X
        as_this.Top = rect.Y
        as_this.Width = rect.Width
        as_this.Height = rect.Height

        'verify that the window is visible, if not the position is restored
        If Not Screen.GetWorkingArea(as_this).IntersectsWith(rect) Then
            as_this.Location = pos
        End If

    End Sub

    ''' <summary>
    ''' Save the position and size of the window in _positions and in the settings
    ''' </summary>

    Public Sub SavePosition(ByRef as_this As Form)
        Dim rect As New Rectangle

        rect.X = as_this.Left
        rect.Y = as_this.Top
        rect.Width = as_this.Width
        rect.Height = as_this.Height

        If _positions.ContainsKey(as_this.Name) Then
            _positions(as_this.Name) = rect
        Else
            _positions.Add(as_this.Name, rect)
        End If

        SavePositions()

    End Sub

    ''' <summary>
    ''' Loaded the data from Settings
    ''' </summary>

    Public Sub LoadPositions()
        My.Settings.Reload()

        _positions = New Dictionary(Of String, Rectangle)

        ' Entries are separated by ";" and each reads "Name,X,Y,Width,Height", e.g.
        ' "MainForm,10,20,300,200". Entries without exactly five fields are skipped. A non-numeric
        ' field makes CInt throw, and a repeated name makes Add throw.
        For Each buf As String In My.Settings.DialogPosition2.Split(";"c)
            If buf = "" Then
                Continue For
            End If

            Dim tab() As String = buf.Split(","c)

            If tab.Length <> 5 Then
                Continue For
            End If

            Dim rect As New Rectangle
            rect.X = CInt(tab(1))
            rect.Y = CInt(tab(2))
            rect.Width = CInt(tab(3))
            rect.Height = CInt(tab(4))

            _positions.Add(tab(0), rect)
        Next

    End Sub

    ''' <summary>
    ''' Save in Settings the content of _positions
    ''' </summary>

    Public Sub SavePositions()
        Dim buf As String = ""

        For Each key As String In _positions.Keys
            Dim rect As Rectangle = _positions(key)
            buf += String.Format("{0},{1},{2},{3},{4};", key, rect.X, rect.Y, rect.Width, rect.Height)
        Next

        ' Trim drops the trailing ";" left by the loop.
        My.Settings.DialogPosition2 = buf.Trim(";"c)
        My.Settings.Save()
    End Sub

#End Region

#End Region

End Class
End Namespace
