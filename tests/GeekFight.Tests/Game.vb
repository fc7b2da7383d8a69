Imports AgateLib.InputLib
Imports NUnit.Framework

''' <summary>
''' Opens the game window as MainForm does and builds small test maps: a floor of grass blocks whose
''' top is at y 320, and a hero standing on it at x 100.
''' </summary>
Public MustInherit Class GameTest
    Protected Const Floor As Single = 320
    Private Shared ReadOnly Clocks As New List(Of Timer)

    <SetUp>
    Public Sub OpenGameWindow()
        If GameDisplayObject Is Nothing OrElse GameDisplayObject.GameWindow.IsClosed Then
            GetAllDisplayModes()
            InitializeGlobalGameObjects(False, 640, 480)
        End If
        GameInputObject.ResetAllKeyboardKeyState()
        GameInputObject.UpdateControlInputStatusFromKeyboard()
    End Sub

    <TearDown>
    Public Sub StopClocks()
        For Each Clock As Timer In Clocks
            Clock.Dispose()
        Next
        Clocks.Clear()
    End Sub

    Protected Shared Function NewMap() As Hero
        GameCreaturesObject.ClearAll()
        GameMapObject.CreateEmptyMap(60, 30)
        For X As Integer = 4 To 55
            For Y As Integer = 20 To 25
                GameMapObject.GameMap(X, Y) = MapBlockType.GrassBlock
            Next
        Next
        GameCreaturesObject.UserCharacter1 = New Hero With {.MapX = 100, .MapY = Floor, .Unaffected = 0}
        Return GameCreaturesObject.UserCharacter1
    End Function

    Protected Shared Function Place(Of T As BaseCreature)(creature As T, x As Single, y As Single) As T
        creature.MapX = x
        creature.MapY = y
        GameCreaturesObject.AllCreatureList.Add(creature)
        Return creature
    End Function

    Protected Shared Function PlaceBox(content As Box.BoxContent, x As Integer) As Box
        Dim NewBox As New Box(content, x, CInt(Floor))
        GameCreaturesObject.BoxList.Add(NewBox)
        Return NewBox
    End Function

    ''' <summary>Lets go of every key and presses one; True, so a step can return it.</summary>
    Protected Shared Function Press(key As KeyCode) As Boolean
        GameInputObject.ResetAllKeyboardKeyState()
        Keyboard.Keys(key) = True
        Return True
    End Function

    ''' <summary>
    ''' Plays one frame of the map: ESC is down, so RenderingSub returns after it, before it reads
    ''' Space.
    ''' </summary>
    Protected Shared Function PlayFrame(ParamArray keys As KeyCode()) As String
        For Each Key As KeyCode In keys
            Keyboard.Keys(Key) = True
        Next
        Keyboard.Keys(KeyCode.Escape) = True
        Return RenderingSub()
    End Function

    ''' <summary>Plays the map with the keys held until ESC goes down after the given time.</summary>
    Protected Shared Function PlayFor(milliseconds As Integer, ParamArray keys As KeyCode()) As String
        Dim Waited As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        Return PlayUntil(Function() Waited.ElapsedMilliseconds >= milliseconds, keys)
    End Function

    ''' <summary>Plays the map with the keys held until the condition holds, ten seconds at most.</summary>
    Protected Shared Function PlayUntil(condition As Func(Of Boolean), ParamArray keys As KeyCode()) As String
        For Each Key As KeyCode In keys
            Keyboard.Keys(Key) = True
        Next
        Dim Waited As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        Every(50, Function()
                      If Not condition() AndAlso Waited.ElapsedMilliseconds < 10000 Then Return True
                      Keyboard.Keys(KeyCode.Escape) = True
                      Return False
                  End Function)
        Return RenderingSub()
    End Function

    ''' <summary>
    ''' Runs a step every interval from inside the game loops, which let the window handle its
    ''' events each frame, until the step returns False.
    ''' </summary>
    Protected Shared Sub Every(milliseconds As Integer, [step] As Func(Of Boolean))
        Dim Clock As New Timer With {.Interval = milliseconds}
        Clocks.Add(Clock)
        AddHandler Clock.Tick, Sub()
                                   If Not [step]() Then Clock.Dispose()
                               End Sub
        Clock.Start()
    End Sub
End Class
