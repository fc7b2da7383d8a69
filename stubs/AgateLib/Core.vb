' Stand-in for AgateLib's setup and main-loop helpers: the library needs no drivers here, so
' setting up never fails, and keeping alive lets Windows Forms handle the window's events.
Public Class AgateSetup
    Implements IDisposable

    Public Sub InitializeAll()
    End Sub

    Public ReadOnly Property WasCanceled As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>Closes the game window that the library opened.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If DisplayLib.Display.Window IsNot Nothing Then DisplayLib.Display.Window.Close()
    End Sub
End Class

Public Class Core
    ''' <summary>Lets the window handle its events, so keys and closing reach the game.</summary>
    Public Shared Sub KeepAlive()
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
