' Wraps the current process's main window handle as an IWin32Window, read fresh on each access.
Imports System.Windows.Forms

Namespace DiagramTools
Friend Class ProcessWindow
    Implements IWin32Window

    Public ReadOnly Property Handle() As IntPtr Implements IWin32Window.Handle
        Get
            Handle = Process.GetCurrentProcess.MainWindowHandle
        End Get
    End Property
End Class
End Namespace
