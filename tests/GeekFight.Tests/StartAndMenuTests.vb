Imports AgateLib.InputLib
Imports NUnit.Framework

''' <summary>
''' Each test acts as the player by setting Keyboard.Keys from a callback passed to Every, and
''' asserts on the resulting window, map or welcome-screen state after the run.
''' </summary>
Public Class StartAndMenuTests
    Inherits GameTest

    <Test>
    Public Sub TheChosenModeOpensAGameWindowOfThatSize()
        Dim Start As New MainForm
        Start.Show()
        ' The listed mode asks for fullscreen, but the checked box makes the game windowed, so the
        ' game window's client area should still be exactly 800x600.
        Start.ModesList.SelectedItem = "800x600 Fullscreen"
        Start.WindowedCheckBox.Checked = True
        Dim WindowSize As Drawing.Size
        ' The game window is taken as the newest open form that is not a MainForm, and its size is
        ' captured before Escape is pressed.
        Every(300, Function()
                       WindowSize = Application.OpenForms.Cast(Of Form).Last(Function(Window) Not TypeOf Window Is MainForm).ClientSize
                       Keyboard.Keys(KeyCode.Escape) = True
                       Return False
                   End Function)
        ' The assertions below read state right after this call, so PerformClick must start the
        ' game and return only once it has ended.
        Start.PlayButton.PerformClick()
        Assert.AreEqual(New Drawing.Size(800, 600), WindowSize)
        Assert.IsTrue(Start.IsDisposed, "ESC on the welcome screen ends the program")
    End Sub

    ''' <summary>
    ''' Runs once with Enter and once with D1, passed in as the key that leaves the welcome screen.
    ''' </summary>
    <TestCase(KeyCode.Enter), TestCase(KeyCode.D1)>
    Public Sub ClosingTheGameWindowDuringPlayEndsTheProgram(play As KeyCode)
        Dim Start As New MainForm
        Start.Show()
        Start.WindowedCheckBox.Checked = True
        ' Enter plays the first listed map and 1 the adventure, and the window is closed once the
        ' map's size has replaced the welcome screen's, which LoadMap sets last.
        Dim Welcome As Long
        Every(300, Function()
                       ' Demo mode marks the welcome screen, so the chosen key is held on every
                       ' pass made while it lasts.
                       If GameCreaturesObject.UserCharacter1.IsInDemoMode Then
                           Welcome = GameMapObject.GameMapWidthDiv16
                           Keyboard.Keys(play) = True
                       ElseIf Welcome > 0 AndAlso GameMapObject.GameMapWidthDiv16 <> Welcome Then
                           Application.OpenForms.Cast(Of Form).Last(Function(Window) Not TypeOf Window Is MainForm).Close()
                           Return False
                       End If
                       Return True
                   End Function)
        Start.PlayButton.PerformClick()
        ' The game window counts as closed here only because the callback closed it while a map
        ' was loaded.
        Assert.IsTrue(GameDisplayObject.GameWindow.IsClosed)
        Assert.IsTrue(Start.IsDisposed, "the program ends with its game window")
    End Sub

    <Test>
    Public Sub TheWelcomeScreenPlaysTheMapChosenWithDownAndEnter()
        ' One Down from the first entry should select Listed(1), so the test relies on the welcome
        ' screen listing the .map files in this same order.
        Dim Listed As List(Of String) = IO.Directory.GetFiles(IO.Path.Combine(Application.StartupPath, "maps")).Where(Function(File) File.EndsWith(".map")).ToList()
        Dim Played As String = Nothing
        Dim Welcome As Long
        ' LoadMap lets the window handle its events before it sets the new map's size, so the map
        ' counts as played once its size has replaced the welcome screen's. ESC is then pressed at
        ' each step until the welcome screen ends.
        Dim Steps As New Queue(Of Func(Of Boolean))({
            Function()
                If Not GameCreaturesObject.UserCharacter1.IsInDemoMode Then Return False
                Welcome = GameMapObject.GameMapWidthDiv16
                Return Press(KeyCode.Down)
            End Function,
            Function() Press(KeyCode.Enter),
            Function()
                If GameCreaturesObject.UserCharacter1.IsInDemoMode OrElse GameMapObject.GameMapWidthDiv16 = Welcome Then Return False
                ' Recorded in the same "width x height" text that is built from the file header
                ' below.
                Played = GameMapObject.GameMapWidthDiv16 & "x" & GameMapObject.GameMapHeightDiv16
                Return True
            End Function,
            Function() Not Press(KeyCode.Escape)})
        ' Each tick runs only the front step and removes it once it returns True, so the steps run
        ' strictly in order and a False result retries that step on the next tick.
        Every(400, Function()
                       If Steps.Peek()() Then Steps.Dequeue()
                       Return True
                   End Function)
        Assert.AreEqual("End", RenderWelcomeScreen())
        Dim Expected As New GameMapClass
        Using File As IO.FileStream = IO.File.OpenRead(Listed(1))
            ' The map file starts with two little-endian 16-bit values, width and then height; for
            ' example, the bytes 40 and 1 give 40 + 1 * 256 = 296.
            Expected.GameMapWidthDiv16 = File.ReadByte() + File.ReadByte() * 256
            Expected.GameMapHeightDiv16 = File.ReadByte() + File.ReadByte() * 256
        End Using
        Assert.AreEqual(Expected.GameMapWidthDiv16 & "x" & Expected.GameMapHeightDiv16, Played)
    End Sub

    <Test>
    Public Sub TheAdventureGoesOnThroughLoadActionsAndBackToTheWelcomeScreen()
        Dim Seen As New List(Of String)
        ' D1 is released on the first tick, so the adventure is started only once.
        Keyboard.Keys(KeyCode.D1) = True
        Every(300, Function()
                       Keyboard.Keys(KeyCode.D1) = False
                       ' Once both expected actions are seen, Escape is held on every tick to end
                       ' the welcome screen.
                       If Seen.Count = 2 Then
                           Keyboard.Keys(KeyCode.Escape) = True
                           Return True
                       End If
                       Dim Hero As Hero = GameCreaturesObject.UserCharacter1
                       ' The hero is moved onto the first queued action's map position, which
                       ' triggers it without walking there. Seen adds an action type only when it
                       ' differs from the last one, so repeated ticks on one action record it
                       ' once.
                       If GameCreaturesObject.ActionList.Count > 0 AndAlso Hero IsNot Nothing AndAlso Not Hero.IsInDemoMode Then
                           Dim Goal As Action = CType(GameCreaturesObject.ActionList(0), Action)
                           If Seen.LastOrDefault() <> Goal.ActionType Then Seen.Add(Goal.ActionType)
                           Hero.MapX = Goal.MapX
                           Hero.MapY = Goal.MapY
                       End If
                       Return True
                   End Function)
        Assert.AreEqual("End", RenderWelcomeScreen())
        Assert.AreEqual({"load" & vbLf & "Advanture - jungle 2", "You escaped the jungle!" & vbLf & "The end"}, Seen.ToArray())
    End Sub
End Class
