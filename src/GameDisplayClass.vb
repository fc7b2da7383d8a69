' Creates the game's AgateLib display window at a caller-chosen size, either windowed or full
' screen, and records that size on the shared display object reached through GeneralOperations.
Imports AgateLib
Imports AgateLib.InputLib
Imports AgateLib.DisplayLib
Imports AgateLib.Geometry
Imports AgateLib.BitmapLib
Imports System.Windows.Forms
Imports System
Public Class GameDisplayClass
    Public MyDisplayWidth As Integer = 1024
    Public MyDisplayHeight As Integer = 768
    Public GameWindow As DisplayWindow
    Public MidDisplayX As Integer
    Public MidDisplayY As Integer
    Public EyeX As Integer = 0
    Public EyeY As Integer = 0
    ''' <summary>
    ''' Writes W and H to GeneralOperations.GameDisplayObject rather than to Me, then builds the
    ''' window from those stored values. For example, (False, 800, 600) gives an 800 by 600 window.
    ''' The result is True on every path.
    ''' </summary>
    Public Function InitGameWindow(ByVal FullScreen As Boolean, ByVal W As Integer, ByVal H As Integer) As Boolean
        GeneralOperations.GameDisplayObject.MyDisplayWidth = W
        GeneralOperations.GameDisplayObject.MyDisplayHeight = H
        If FullScreen = False Then
            GeneralOperations.GameDisplayObject.GameWindow = DisplayWindow.CreateWindowed("Geek fight", GeneralOperations.GameDisplayObject.MyDisplayWidth, GeneralOperations.GameDisplayObject.MyDisplayHeight)
        End If
        If FullScreen = True Then
            GeneralOperations.GameDisplayObject.GameWindow = DisplayWindow.CreateFullScreen("Geek fight", GeneralOperations.GameDisplayObject.MyDisplayWidth, GeneralOperations.GameDisplayObject.MyDisplayHeight)
        End If
        ' The pointer is hidden only for full screen; windowed mode leaves it visible.
        If FullScreen = True Then
            Mouse.Hide()
        End If
        Return True
    End Function
End Class
