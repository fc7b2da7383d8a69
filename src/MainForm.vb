''' <summary>
''' The program's start: the player picks a display mode, windowed or full screen, and then plays
''' or opens the map editor in a game window of that size. The form steps aside meanwhile.
''' </summary>
Public Class MainForm
    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ModesList.Items.AddRange(GetAllDisplayModes().ToArray())
        ModesList.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' A mode reads like "800x600 Fullscreen", which opens an 800 by 600 window.
    ''' </summary>
    Private Sub OpenGameWindow()
        Dim Mode() As String = ModesList.SelectedItem.ToString.Split("x"c, " "c)
        Hide()
        InitializeGlobalGameObjects(Not WindowedCheckBox.Checked, CInt(Mode(0)), CInt(Mode(1)))
    End Sub

    Private Sub PlayButton_Click(sender As Object, e As EventArgs) Handles PlayButton.Click
        OpenGameWindow()
        If RenderWelcomeScreen() = "End" Then Close()
    End Sub

    ''' <summary>
    ''' The editor starts on an empty map with no hero placed; 128 by 48 tiles leave room for its
    ''' random map, which needs at least 21 by 20. It ends the program itself on ESC, and returns
    ''' only when its window is closed.
    ''' </summary>
    Private Sub EditorButton_Click(sender As Object, e As EventArgs) Handles EditorButton.Click
        OpenGameWindow()
        GameCreaturesObject.ClearAll()
        GameMapObject.CreateEmptyMap(128, 48)
        RenderingMapSub()
        Close()
    End Sub
End Class
