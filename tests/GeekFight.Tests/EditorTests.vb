Imports AgateLib.InputLib
Imports NUnit.Framework

''' <summary>
''' Drives the map editor through its own window: a timer feeds keys and dialog answers while the
''' editor's loop runs, and the assertions then read the map and creatures the editor left in the
''' global game objects.
''' </summary>
Public Class EditorTests
    Inherits GameTest

    <Test>
    Public Sub TheEditorPlacesTilesTheHeroAndNamedObjectsSavesAndLoadsTheMap()
        ' Deleting first makes the File.Exists check below depend on this run's save; File.Delete
        ' does nothing when the file is missing.
        Dim FileName As String = IO.Path.Combine(IO.Path.GetTempPath(), "editor test.map")
        IO.File.Delete(FileName)
        Dim Start As New MainForm
        Start.Show()
        Start.WindowedCheckBox.Checked = True
        ' A step that answers the open TextReadWindow; while none is open it returns False, so the
        ' step stays at the head of the queue and is tried again on the next tick.
        Dim Answer = Function(reply As System.Action(Of TextReadWindow)) As Boolean
                         Dim Dialog As TextReadWindow = Application.OpenForms.OfType(Of TextReadWindow).FirstOrDefault()
                         If Dialog Is Nothing Then Return False
                         reply(Dialog)
                         Return True
                     End Function
        ' Each step runs on one 300 ms tick and is dequeued only when it returns True, so the
        ' steps advance in order, one per tick, and a dialog step waits for its dialog to open.
        ' Press lets go of every key before pressing its own, so one key is down at a time.
        Dim Steps As New Queue(Of Func(Of Boolean))({
            Function() Press(KeyCode.D2),
            Function() Press(KeyCode.Right),
            Function() Press(KeyCode.D3),
            Function() Answer(Sub(Dialog)
                                  ' The reply uses CR LF, but the Info is expected to hold LF
                                  ' only, so the line ending is expected to change between the
                                  ' dialog and the stored message.
                                  Dialog.TextBox1.Text = "two" & vbCrLf & "lines"
                                  Dialog.OK_Button.PerformClick()
                              End Sub),
            Function() Press(KeyCode.D4),
            Function() Answer(Sub(Dialog) Dialog.Cancel_Button.PerformClick()),
            Function() Press(KeyCode.D1),
            Function() Press(KeyCode.D1),
            Function() Press(KeyCode.D1),
            Function() Press(KeyCode.D1),
            Function() Press(KeyCode.H),
            Function() Press(KeyCode.D1),
            Function() Press(KeyCode.D1),
            Function() Press(KeyCode.D3),
            Function() AnswerFileDialog("Save As", "Save", FileName),
            Function()
                ' Emptying the creature list before the load means the single Info found
                ' afterwards can only have come from the saved file.
                GameCreaturesObject.AllCreatureList.Clear()
                Return Press(KeyCode.D4)
            End Function,
            Function() AnswerFileDialog("Open", "Open", FileName),
            Function() Press(KeyCode.Right),
            Function()
                ' Closes the last open form other than MainForm; the assertion after the editor
                ' button expects this to end the program.
                Application.OpenForms.OfType(Of Form).Last(Function(Window) Not TypeOf Window Is MainForm).Close()
                Return True
            End Function})
        ' Returning Steps.Count > 0 disposes the timer once the last step has been dequeued.
        Every(300, Function()
                       If Steps.Peek()() Then Steps.Dequeue()
                       Return Steps.Count > 0
                   End Function)
        ' PerformClick returns only when the editor finishes, so every step must be scheduled
        ' before it; the ticks arrive while the game loops let the window handle its events.
        Start.EditorButton.PerformClick()
        Assert.IsTrue(Start.IsDisposed, "closing the editor's window ends the program")

        Dim Hero As Hero = GameCreaturesObject.UserCharacter1
        Assert.IsTrue(Hero.IsRendered)
        Assert.AreEqual({40, 64}, {Hero.MapX, Hero.MapY})
        Dim Placed As Info = GameCreaturesObject.AllCreatureList.OfType(Of Info).Single()
        Assert.AreEqual("two" & vbLf & "lines", Placed.Message)
        Assert.AreEqual({56, 64}, {Placed.MapX, Placed.MapY})
        Assert.AreEqual(1, GameCreaturesObject.AllCreatureList.Count, "the cancelled action is not placed")
        Assert.AreEqual(MapBlockType.ArmRoboWheelV2, GameMapObject.GameMap(3, 2), "factory tiles, H: the vertical wheel arm 2")
        Assert.IsTrue(IO.File.Exists(FileName))
        Assert.IsFalse(GameCreaturesObject.UserCharacter2.IsRendered, "the loaded map has no heroine")
        ' EyeX is read after the Right press that follows the load, so this checks that the editor
        ' still takes keys after opening a map.
        Assert.AreEqual(64, GameDisplayObject.EyeX, "the editor goes on after loading")
    End Sub

    ''' <summary>Types the file name into the file dialog and presses its button.</summary>
    Private Shared Function AnswerFileDialog(title As String, button As String, fileName As String) As Boolean
        ' The dialog is found by its window title; returning False keeps the step queued until the
        ' dialog is open.
        Dim Dialog As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(Window) Window.Text = title)
        If Dialog Is Nothing Then Return False
        ' The name box and buttons may sit inside nested containers, so the search goes through
        ' every level.
        Dim Parts As List(Of Control) = AllControls(Dialog)
        ' The first combo box with the editable DropDown style is taken as the file name box.
        Parts.OfType(Of ComboBox).First(Function(Box) Box.DropDownStyle = ComboBoxStyle.DropDown).Text = fileName
        Parts.OfType(Of Button).First(Function(Part) Part.Text = button).PerformClick()
        Return True
    End Function

    ''' <summary>
    ''' Depth first: each child comes before its own descendants. The parent itself is not in the
    ''' result, and a control without children gives an empty list.
    ''' </summary>
    Private Shared Function AllControls(parent As Control) As List(Of Control)
        Dim Found As New List(Of Control)
        For Each Child As Control In parent.Controls
            Found.Add(Child)
            Found.AddRange(AllControls(Child))
        Next
        Return Found
    End Function
End Class
