Imports AgateLib.InputLib
Imports NUnit.Framework

Public Class EditorTests
    Inherits GameTest

    <Test>
    Public Sub TheEditorPlacesTilesTheHeroAndNamedObjectsAndACancelledDialogPlacesNothing()
        Dim Start As New MainForm
        Start.Show()
        Start.WindowedCheckBox.Checked = True
        Dim Answer = Function(reply As System.Action(Of TextReadWindow)) As Boolean
                         Dim Dialog As TextReadWindow = Application.OpenForms.OfType(Of TextReadWindow).FirstOrDefault()
                         If Dialog Is Nothing Then Return False
                         reply(Dialog)
                         Return True
                     End Function
        Dim Steps As New Queue(Of Func(Of Boolean))({
            Function() Press(KeyCode.D2),
            Function() Press(KeyCode.Right),
            Function() Press(KeyCode.D3),
            Function() Answer(Sub(Dialog)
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
            Function()
                Application.OpenForms.OfType(Of Form).Last(Function(Window) Not TypeOf Window Is MainForm).Close()
                Return True
            End Function})
        Every(300, Function()
                       If Steps.Peek()() Then Steps.Dequeue()
                       Return Steps.Count > 0
                   End Function)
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
    End Sub

    Private Shared Function Press(key As KeyCode) As Boolean
        GameInputObject.ResetAllKeyboardKeyState()
        Keyboard.Keys(key) = True
        Return True
    End Function
End Class
