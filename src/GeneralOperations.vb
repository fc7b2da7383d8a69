''' <summary>
''' Module-level fields hold every shared game service, and three frame loops work on them: a
''' welcome screen, the play loop and a map editor. InitializeGlobalGameObjects opens the window
''' first and then creates each remaining service only while its field is still Nothing, so all
''' loops draw and update the same map, creature lists and input state. RenderWelcomeScreen runs a
''' demo on the opening map and lists the playable maps. On a key press it loads a map and calls
''' RenderingSub, whose string result ("ESC", "DEAD", an action text or Nothing) decides whether to
''' chain into another map or go back to the menu. RenderingMapSub is a separate editing loop over
''' the same map and creature lists. InitializeAgateLib must have set Setup before the welcome
''' screen or the editor exits, because both dispose it.
''' </summary>
Public Module GeneralOperations
    ''' <summary>
    ''' Each of these fields starts as Nothing and is filled by InitializeGlobalGameObjects; every
    ''' loop below reads them directly, so replacing one instance changes what all loops see on
    ''' their next frame.
    ''' </summary>
    Public GameSoundsObject As GameSoundsClass
    Public GameInputObject As GameInputClass
    Public GameSpritesObject As GameSpritesClass
    Public GameDisplayObject As GameDisplayClass
    Public GameMapObject As GameMapClass
    Public GameStatusObject As GameStatusClass
    ''' <summary>
    ''' One small bold font is shared by every loop; the welcome screen recolors it each frame, so
    ''' whatever color was set last stays in effect until someone sets it again.
    ''' </summary>
    Public GameTextSufaceObject As AgateLib.DisplayLib.FontSurface
    Public GameTimeObject As GameTimeClass
    Public GameCreaturesObject As GameCreaturesClass
    ''' <summary>
    ''' A single Random instance drives the demo character's wandering target and its random jumps
    ''' on the welcome screen.
    ''' </summary>
    Public GameRandomNumberObject As New Random

    'This function creates all required global objects which is necessary to run the game loop
    Public Function InitializeGlobalGameObjects(ByVal FullScreenMode As Boolean, ByVal Width As Integer, ByVal Height As Integer) As Boolean
        ' The window is created before anything else, and each later object is built only when its
        ' field is still Nothing, so calling this again keeps the existing instances. A failure in
        ' window, sprite or sound setup returns False at once, and every field after the failing
        ' step stays Nothing.
        Dim Res As Boolean
        If GameDisplayObject Is Nothing Then
            GameDisplayObject = New GameDisplayClass
        End If
        ' The requested size and mode go straight to the display object; on False the function
        ' stops before any sprite or sound is loaded.
        Res = GameDisplayObject.InitGameWindow(FullScreenMode, Width, Height)
        If Res = False Then
            Return False
        End If

        'Initialize rest of objects
        If GameInputObject Is Nothing Then
            GameInputObject = New GameInputClass
        End If
        If GameSpritesObject Is Nothing Then
            GameSpritesObject = New GameSpritesClass
            ' Sprites load right after the sprite object is built, and only on the call that
            ' creates it, so a second call does not load them again.
            Res = GameSpritesObject.LoadAllSprites()
            If Res = False Then
                Return False
            End If
        End If
        If GameSoundsObject Is Nothing Then
            GameSoundsObject = New GameSoundsClass
            ' Sounds are loaded into memory once, on creation; a False result ends initialization
            ' here and the map, status, font, time and creature objects are not created.
            Res = GameSoundsObject.LoadAllSoundsToMemory()
            If Res = False Then
                Return False
            End If
        End If
        If GameMapObject Is Nothing Then
            GameMapObject = New GameMapClass
            ' The brick shapes are built once, when the map object is first created, before any
            ' map is loaded into it.
            GameMapObject.CreateBrickShapes()
        End If
        If GameStatusObject Is Nothing Then
            GameStatusObject = New GameStatusClass
        End If
        If GameTextSufaceObject Is Nothing Then
            ' The font is requested by family name, size 10 and bold; the welcome screen draws its
            ' smaller text with it.
            GameTextSufaceObject = New AgateLib.DisplayLib.FontSurface("Times", 10, AgateLib.DisplayLib.FontStyle.Bold)
        End If
        If GameTimeObject Is Nothing Then
            GameTimeObject = New GameTimeClass
        End If
        If GameCreaturesObject Is Nothing Then
            GameCreaturesObject = New GameCreaturesClass
        End If

        ' True is reached only when the window, sprites and sounds all reported success.
        Return True
    End Function

    'This function is used at first run to allow user to set the desired resolution
    Public Function GetAllDisplayModes() As List(Of String)
        ' The engine must be set up before screen modes can be enumerated; the result of the setup
        ' call is not checked, so enumeration runs even if setup was canceled.
        InitializeAgateLib()

        Dim DisplayModes As AgateLib.DisplayLib.ScreenMode()
        ' The engine returns every mode it supports, and several may share one width and height.
        DisplayModes = AgateLib.DisplayLib.Display.EnumScreenModes
        Dim DisplayModesList As List(Of String)
        DisplayModesList = New List(Of String)
        For Each DisplayMode As AgateLib.DisplayLib.ScreenMode In DisplayModes
            ' Modes that share a width and height collapse into one entry: two 1024 by 768 modes
            ' both give the text "1024x768 Fullscreen", and only the first is added.
            If DisplayModesList.Contains(DisplayMode.Width & "x" & DisplayMode.Height & " Fullscreen") = False Then
                DisplayModesList.Add(DisplayMode.Width & "x" & DisplayMode.Height & " Fullscreen")
            End If

        Next
        ' The strings come out in the order the engine listed the modes; if it listed none, the
        ' list is empty.
        Return DisplayModesList

    End Function


    'This function is used to initialzie Aglelib Framework
    Dim Setup As AgateLib.AgateSetup
    ''' <summary>
    ''' Setup is kept in a module field rather than a local so that the welcome screen and the
    ''' editor can dispose it when the game ends. Each call replaces any earlier Setup object with a
    ''' new one.
    ''' </summary>
    Public Function InitializeAgateLib() As Boolean
        Setup = New AgateLib.AgateSetup
        ' All engine subsystems are set up in one call; the user can cancel it, which is checked
        ' next.
        Setup.InitializeAll()
        ' A canceled setup returns False, and the caller decides whether to continue.
        If Setup.WasCanceled = True Then
            Return False
        End If
        Return True
    End Function

    'This function renders the opening screen of the game
    Public Function RenderWelcomeScreen() As String
        ' Each pass reloads the opening map and the map list, so maps added while the game runs
        ' appear after returning from play. The loop ends through the ESC return or when the game
        ' window is closed.
        Do
            ' These locals are declared inside the outer loop, so each return from a game starts
            ' with a fresh map list and a fresh title font.
            Dim MapFileList() As String
            Dim MapFile As String

            Dim Splash As AgateLib.DisplayLib.FontSurface
            ' The large title font is rebuilt on every pass of the outer loop and used only for
            ' the pulsing title text.
            Splash = New AgateLib.DisplayLib.FontSurface("Times", 30, AgateLib.DisplayLib.FontStyle.Bold)


            'update edit view
            Dim ViewHeight As Integer
            Dim ViewWidth As Integer
            ' The horizontal view is reset before the opening map is loaded; from the first frame
            ' on the camera follows the demo character.
            GameDisplayObject.EyeX = 0
            GameTimeObject.UpdateGameTime()
            ' The opening map is read from the application folder on every pass, which resets any
            ' state the last game left in the shared map and creature objects.
            GameMapObject.LoadMap(Application.StartupPath & "\opening.map", False)

            ' The first character is handed to the friendly AI and put in demo mode, so the
            ' player's keys do not move it; Unaffected is cleared so it starts without immunity.
            GameCreaturesObject.UserCharacter1.ControlMode = CreatureControlModeEnum.ControlModeFriendAI
            GameCreaturesObject.UserCharacter1.IsInDemoMode = True
            GameCreaturesObject.UserCharacter1.Unaffected = 0
            ' Center is the first walking target for the demo character, set to half the map's
            ' pixel width before any widening below.
            Dim Center As Integer = GameMapObject.GameMapActualWidth / 2
            'Making sure that the map is larger than the view height and view width
            If GameMapObject.GameMapActualWidth < GameDisplayObject.MyDisplayWidth Then
                Dim Extend As Integer
                Dim NewWidth As Integer
                Dim NewHeight As Integer
                ' Extend adds the missing width in 16-pixel tiles plus 20: a 1024-pixel screen
                ' with a 640-pixel map gives (1024 - 640) \ 16 + 20 = 44 extra tiles in each
                ' direction.
                Extend = (GameDisplayObject.MyDisplayWidth - GameMapObject.GameMapActualWidth) \ 16 + 20
                NewWidth = GameMapObject.GameMapWidthDiv16
                NewHeight = GameMapObject.GameMapHeightDiv16
                Dim NewMap(,) As MapBlockType
                ' ReDim takes upper bounds, so each dimension ends up one longer than the sum: a
                ' 40 by 30 tile map with Extend 44 becomes 85 by 75 tiles.
                ReDim NewMap(NewWidth + Extend, NewHeight + Extend)
                For X As Integer = 0 To NewMap.GetLength(0) - 1
                    ' The loop runs upward over the bottom 30 rows and writes the row above as
                    ' Grass before the next pass overwrites it with GrassBlock. The result is 30
                    ' solid rows with one Grass row on top.
                    For Y As Integer = NewMap.GetLength(1) - 1 To NewMap.GetLength(1) - 30 Step -1
                        NewMap(X, Y - 1) = MapBlockType.Grass
                        NewMap(X, Y) = MapBlockType.GrassBlock
                    Next
                Next

                ' The first and last 9 columns are filled from top to bottom with GrassBlock,
                ' giving the widened map solid walls on both sides.
                For X As Integer = 0 To 8
                    For Y As Integer = NewMap.GetLength(1) - 1 To 0 Step -1
                        NewMap(X, Y) = MapBlockType.GrassBlock
                        NewMap(NewMap.GetLength(0) - 1 - X, Y) = MapBlockType.GrassBlock
                    Next
                Next

                ' The original tiles are copied last, offset by Extend \ 2 tiles right and down,
                ' so they overwrite any grass or wall placed at the same spot. With Extend 44,
                ' tile (0,0) lands at (22,22).
                For X As Integer = 0 To GameMapObject.GameMapWidthDiv16 - 1
                    For Y As Integer = 0 To GameMapObject.GameMapHeightDiv16 - 1
                        NewMap(X + Extend \ 2, Y + Extend \ 2) = GameMapObject.GameMap(X, Y)
                    Next
                Next
                ' The widened grid replaces the loaded one, and both the pixel sizes and the tile
                ' counts are updated from it, so drawing and scrolling use the new bounds.
                GameMapObject.GameMap = NewMap
                'Calculate new height and width
                GameMapObject.GameMapActualWidth = NewMap.GetLength(0) * 16
                GameMapObject.GameMapActualHeight = NewMap.GetLength(1) * 16
                GameMapObject.GameMapWidthDiv16 = NewMap.GetLength(0)
                GameMapObject.GameMapHeightDiv16 = NewMap.GetLength(1)
            End If

            ' The view starts at the full display size and is reduced below when the map is
            ' smaller in either direction.
            ViewWidth = GameDisplayObject.MyDisplayWidth
            ViewHeight = GameDisplayObject.MyDisplayHeight


            ' The screen midpoint is stored for the map and creature drawing code to use as the
            ' point where the camera sits.
            GameDisplayObject.MidDisplayX = GameDisplayObject.MyDisplayWidth / 2
            GameDisplayObject.MidDisplayY = GameDisplayObject.MyDisplayHeight / 2

            '*** Make sure view size is not larger than the game view size
            If GameMapObject.GameMapActualWidth < ViewWidth Then
                ViewWidth = GameMapObject.GameMapActualWidth
            End If
            If GameMapObject.GameMapActualHeight < ViewHeight Then
                ViewHeight = GameMapObject.GameMapActualHeight
            End If

            Dim MapFileNameList As New List(Of String)
            'Get all files available in the maps directory and add it to the MapFileList
            MapFileList = IO.Directory.GetFiles(Application.StartupPath & "\maps")
            For Each MapFile In MapFileList
                ' EndsWith here compares case-sensitively, so a file named with an upper-case
                ' ".MAP" is not listed; only the file name, without folder, is shown.
                If MapFile.EndsWith(".map") = True Then
                    MapFileNameList.Add(IO.Path.GetFileName(MapFile))
                End If
            Next

            ' The highlighted entry in the map list starts at the top on every visit to the menu.
            Dim InstructionSelectedMapIndex As Integer = 0
            ' The demo character starts at the horizontal middle of the map.
            GameCreaturesObject.UserCharacter1.MapX = GameMapObject.GameMapActualWidth \ 2
            ' Multiplication binds tighter than integer division, so this is the height divided by
            ' 6: a 960-pixel map gives 960 \ 6 = 160.
            GameCreaturesObject.UserCharacter1.MapY = GameMapObject.GameMapActualHeight \ 3 * 2
            ' Per-frame loop of the menu; it ends on a menu choice, on ESC, or when the window
            ' closes.
            While Not GameDisplayObject.GameWindow.IsClosed
                GameTimeObject.UpdateGameTime()
                '*** Start rendering graphics to display ***
                AgateLib.DisplayLib.Display.BeginFrame()
                AgateLib.DisplayLib.Display.Clear(255, 51, 153, 204)


                ' The character moves first; the steering below runs after this update, so the
                ' accelerations it sets are in place when the next frame's update runs.
                GameCreaturesObject.UpdateUserCharacterLocation(GameInputObject, True, False)
                GameCreaturesObject.UpdateAllCreatures(GameCreaturesObject.UserCharacter1, Nothing)

                '*** provide AI for hero's walk
                If GameCreaturesObject.UserCharacter1.MapX < Center Then
                    GameCreaturesObject.UserCharacter1.AccX = 1.2
                End If
                If GameCreaturesObject.UserCharacter1.MapX > Center Then
                    GameCreaturesObject.UserCharacter1.AccX = -1.2
                End If

                ' Within 10 pixels of the target a new one is drawn between half the map width
                ' minus 200 and plus 199: a 2000-pixel map gives a target from 800 to 1199.
                If Math.Abs(GameCreaturesObject.UserCharacter1.MapX - Center) < 10 Then
                    Center = GameRandomNumberObject.Next(0, 400) + (GameMapObject.GameMapActualWidth / 2 - 200)
                End If
                ' Next(0, 1000) returns 0 to 999, so values 986 to 999 make a standing character
                ' jump on 14 of every 1000 frames.
                If GameCreaturesObject.UserCharacter1.IsStanding = True AndAlso GameRandomNumberObject.Next(0, 1000) > 985 Then
                    GameCreaturesObject.UserCharacter1.AccY = -3.5
                End If

                ' The camera follows the demo character, with the eye 240 pixels above it so the
                ' character appears in the lower part of the screen.
                GameDisplayObject.EyeX = GameCreaturesObject.UserCharacter1.MapX
                GameDisplayObject.EyeY = GameCreaturesObject.UserCharacter1.MapY - 240

                ' Draw order puts the map behind the characters, and water and street lamps are
                ' drawn last so they lie on top of the characters.
                GameMapObject.RenderMap(False)
                GameCreaturesObject.RenderHero()
                GameCreaturesObject.RenderEnemies()
                GameMapObject.RenderWaterAndStreetLampInMap()

                ' Only the blue channel moves: 100 plus the elapsed tenths of a second modulo 150,
                ' so it runs from 100 to 249 and wraps every 15 seconds. At 12345 ms, 123 Mod 150
                ' = 123 gives blue 223. Masking with Integer.MaxValue keeps the tick value
                ' non-negative.
                Splash.Color = AgateLib.Geometry.Color.FromArgb(100, 100, 100 + (System.Environment.TickCount And Integer.MaxValue) \ 100 Mod 150)
                Splash.DrawText(100, 10, "The Escape")
                ' The credit lines copy the title's pulsing color, so all header text pulses
                ' together.
                GameTextSufaceObject.Color = Splash.Color
                GameTextSufaceObject.DrawText(100, 60, "Developed by: melnonix, http://www.dorberix.com")
                GameTextSufaceObject.DrawText(100, 80, "This game is written in VB.NET and uses AgateLib game engine.")
                GameTextSufaceObject.DrawText(100, 100, "Send your feed back to notes@dorberix.com")

                Dim X As Double
                Dim Y As Integer
                ' The instruction panel is placed 380 pixels left of the screen center: on a
                ' 1024-pixel screen X = 512 - 380 = 132.
                X = GameDisplayObject.MyDisplayWidth / 2 - 380
                ' A half-transparent black box, 300 by 270 pixels from Y = 150, sits behind the
                ' instruction lines.
                AgateLib.DisplayLib.Display.FillRect(X, 150, 300, 270, AgateLib.Geometry.Color.FromArgb(128, 0, 0, 0))
                GameTextSufaceObject.Color = AgateLib.Geometry.Color.White
                ' Y counts text rows; each row is 20 pixels apart, starting at pixel 160, so row 3
                ' is drawn at 220.
                Y = 0
                GameTextSufaceObject.DrawText(X + 10, (Y * 20) + 160, "Press [1] to start an advanture")
                Y += 1
                GameTextSufaceObject.DrawText(X + 10, (Y * 20) + 160, "Press [2] or [enter] to select a map to play")
                Y += 1
                GameTextSufaceObject.DrawText(X + 10, (Y * 20) + 160, "Press [ESC] to exit")
                Y += 1

                ' An extra increment leaves one empty row between the menu keys and the control
                ' help.
                Y += 1
                GameTextSufaceObject.DrawText(X + 10, (Y * 20) + 160, "Player controls")
                Y += 1
                GameTextSufaceObject.DrawText(X + 10, (Y * 20) + 160, "Use arrow keys to move your character")
                Y += 1
                GameTextSufaceObject.DrawText(X + 10, (Y * 20) + 160, "Use [1] to select dynamite as a weapon")
                Y += 1
                GameTextSufaceObject.DrawText(X + 10, (Y * 20) + 160, "Use [2] to select bouncing bombs as a weapon")
                Y += 1
                GameTextSufaceObject.DrawText(X + 10, (Y * 20) + 160, "Use [3] to transfer control to the heroine")
                Y += 1
                GameTextSufaceObject.DrawText(X + 10, (Y * 20) + 160, "Use [4] to transfer control to the hero")
                Y += 1
                GameTextSufaceObject.DrawText(X + 10, (Y * 20) + 160, "Use [5] to instruct the heroine to follow you")
                Y += 1
                GameTextSufaceObject.DrawText(X + 10, (Y * 20) + 160, "Use [space] use the weapon")
                Y += 1

                ' The map list panel starts 370 pixels right of the instruction panel and is 400
                ' by 450 pixels.
                AgateLib.DisplayLib.Display.FillRect(X + 370, 150, 400, 450, AgateLib.Geometry.Color.FromArgb(128, 0, 0, 0))
                Y = 0
                ' The header uses row 0 and row 1 is left blank, so the map names start at row 2;
                ' the highlight box below uses the same offset of 2.
                GameTextSufaceObject.DrawText(X + 380, (Y * 20) + 160, "Available Maps:")
                Y += 1
                Y += 1
                For Each MapFileName As String In MapFileNameList
                    GameTextSufaceObject.DrawText(X + 380, (Y * 20) + 160, MapFileName)
                    Y += 1
                Next

                ' Input is read after this frame's drawing, so a selection change shows on the
                ' next frame.
                GameInputObject.UpdateControlInputStatusFromKeyboard()
                ' With no map files there is nothing to highlight, and the up and down keys are
                ' ignored.
                If MapFileNameList.Count <> 0 Then
                    ' An index of -1 is pulled back to the first entry before the highlight is
                    ' drawn.
                    If InstructionSelectedMapIndex = -1 Then
                        InstructionSelectedMapIndex = 0
                    End If

                    ' The box is drawn around row index + 2: index 1 gives (1 + 2) * 20 + 160 + 2
                    ' = 222. Its red channel is 100 plus the twentieths of a second modulo 155, so
                    ' it pulses from 100 to just under 255 every 3.1 seconds.
                    AgateLib.DisplayLib.Display.DrawRect(X + 375, (InstructionSelectedMapIndex + 2) * 20 + 160 + 2, 380, 15, AgateLib.Geometry.Color.FromArgb(100 + (System.Environment.TickCount And Integer.MaxValue) / 20 Mod 155, 0, 0))
                    ' Up counts only on the frame it goes down, where the old state was up, so
                    ' holding the key moves one entry; the index stops at 0.
                    If GameInputObject.IsUp = True And GameInputObject.OldUp = False Then
                        InstructionSelectedMapIndex -= 1
                        If InstructionSelectedMapIndex < 0 Then
                            InstructionSelectedMapIndex = 0
                        End If
                    End If

                    ' Down moves one entry per press and is stepped back when it would pass the
                    ' last entry: with 3 maps, index 2 plus one becomes 3 and is returned to 2.
                    If GameInputObject.IsDown = True And GameInputObject.OldDown = False Then
                        InstructionSelectedMapIndex += 1
                        If InstructionSelectedMapIndex >= MapFileNameList.Count Then
                            InstructionSelectedMapIndex = InstructionSelectedMapIndex - 1
                        End If
                    End If
                End If

                '*** Stop rendering graphics to display ***
                AgateLib.DisplayLib.Display.EndFrame()
                AgateLib.Core.KeepAlive()
                ' Only a fresh ESC press ends the menu, so an ESC still held from leaving a game
                ' does not close the menu. The engine setup is disposed before "End" is returned.
                If GameInputObject.IsESC = True And GameInputObject.OldEsc = False Then
                    Setup.Dispose()

                    Return "End"
                End If

                ' Key 1 starts the story chain from its first map in the story folder; this test
                ' checks whether the key is down, not whether it was just pressed.
                If GameInputObject.Is1 = True Then
                    Dim MapFileName As String
                    Dim Path As String
                    Dim Res As Boolean
                    MapFileName = Application.StartupPath & "\story\Advanture - jungle.map"
                    ' Each pass plays one map; a "load" result sets Res and loops with the next
                    ' file name, and any other result ends the chain.
                    Do While True
                        ' Maps are loaded with True here, while the menu and the editor pass False
                        ' when loading.
                        GameMapObject.LoadMap(MapFileName, True)
                        Dim Result As String
                        ' RenderingSub returns "ESC", "DEAD", the text of a touched action, or
                        ' Nothing when the window was closed.
                        Result = RenderingSub()
                        Res = False
                        If Result = "ESC" Then
                            'go back to the welcome screen
                        ElseIf Result = "DEAD" Then
                            'do nothing... go back to the welcome screen
                        ElseIf Result IsNot Nothing Then
                            ' The text is split at carriage-return and line-feed characters with
                            ' empty pieces dropped: the action text "load" and "level2" on two
                            ' lines becomes opt(0) = "load" and opt(1) = "level2".
                            Dim opt() As String = Result.Split((vbCr & vbCr & vbLf).ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
                            If opt(0) = "load" Then
                                Res = True
                                ' The next map is looked up in the folder of the map just played,
                                ' so a story chain stays in its own folder.
                                Path = IO.Path.GetDirectoryName(MapFileName)
                                MapFileName = Path & "\" & opt(1)
                                ' A missing extension is added, so "level2" becomes "level2.map",
                                ' while a name already ending in ".MAP" in any case is kept as it
                                ' is.
                                If MapFileName.ToLower.EndsWith(".map") = False Then
                                    MapFileName = MapFileName & ".map"
                                End If
                            End If
                        End If

                        '*** Stop playing background music ***
                        If GameMapObject.MapMusic IsNot Nothing Then
                            ' The music of the finished map is stopped before the next map loads
                            ' or the menu returns, so two tracks never overlap.
                            If GameMapObject.MapMusic.Playing = True Then
                                GameMapObject.MapMusic.Stop()
                            End If
                        End If

                        ' Any result other than a "load" action leaves Res False and ends the
                        ' chain.
                        If Res = False Then
                            Exit Do
                        End If
                    Loop
                    ' Leaving the frame loop returns to the outer loop, which reloads the opening
                    ' map and rereads the map folder.
                    Exit While
                ElseIf (GameInputObject.Is2 = True Or GameInputObject.IsEnter = True) And InstructionSelectedMapIndex <> -1 Then
                    Dim MapFileName As String
                    Dim Path As String
                    Dim Res As Boolean
                    ' The map is taken from the maps folder, using the name at the highlighted
                    ' index in the list shown on screen.
                    MapFileName = Application.StartupPath & "\maps\" & MapFileNameList(InstructionSelectedMapIndex)
                    Do While True
                        GameMapObject.LoadMap(MapFileName, True)
                        Dim Result As String

                        Result = RenderingSub()
                        Res = False
                        If Result = "ESC" Then
                            'go back to the welcome screen
                        ElseIf Result = "DEAD" Then
                            'do nothing... go back to the welcome screen
                        ElseIf Result IsNot Nothing Then
                            ' The same action handling as the story chain: a "load" action
                            ' continues with a map in the same folder as the one just played.
                            Dim opt() As String = Result.Split((vbCr & vbCr & vbLf).ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
                            If opt(0) = "load" Then
                                Res = True
                                Path = IO.Path.GetDirectoryName(MapFileName)
                                MapFileName = Path & "\" & opt(1)
                                If MapFileName.ToLower.EndsWith(".map") = False Then
                                    MapFileName = MapFileName & ".map"
                                End If
                            End If
                        End If
                        '*** Stop playing background music ***
                        If GameMapObject.MapMusic IsNot Nothing Then
                            ' Music is stopped here too, so returning to the menu is silent.
                            If GameMapObject.MapMusic.Playing = True Then
                                GameMapObject.MapMusic.Stop()
                            End If
                        End If

                        If Res = False Then
                            Exit Do
                        End If
                    Loop
                    ' Control goes back to the outer loop, which reloads the opening map for the
                    ' menu.
                    Exit While
                End If
            End While
        Loop Until GameDisplayObject.GameWindow.IsClosed
        ' Reached only when the window has closed, which ends both loops; the setup is disposed
        ' and "End" is returned as on ESC.
        Setup.Dispose()
        Return "End"
    End Function


    ''' <summary>
    ''' One call plays the map already loaded until something ends it: the return is "ESC" on the
    ''' escape key, "DEAD" when the controlled character's health reaches zero, the action text of
    ''' an action the character touches, or Nothing when the window closes. Each frame reads input,
    ''' updates every object group, resolves collisions against the controlled character, draws, and
    ''' then handles the weapon key. Every early return ends the open frame first.
    ''' </summary>
    Public Function RenderingSub() As String
        ' The priority is raised for both the process and the current thread, and nothing here
        ' lowers it again, so it stays raised after this call returns.
        System.Diagnostics.Process.GetCurrentProcess().PriorityClass = System.Diagnostics.ProcessPriorityClass.AboveNormal
        System.Threading.Thread.CurrentThread.Priority = System.Threading.ThreadPriority.AboveNormal

        '*** Start Main Game Loop ***
        GameTimeObject.UpdateGameTime()
        ' TickCounter is only used as the backward index in the drawing pass that removes finished
        ' dynamite and arrows.
        Dim TickCounter As Integer
        ' AccX holds the horizontal speed used to throw dynamite and bombs, taken from the
        ' character's movement or its facing.
        Dim AccX As Single
        ' When both characters exist, the second one starts out waiting for the player rather than
        ' following or being controlled.
        If Not GameCreaturesObject.UserCharacter1 Is Nothing And Not GameCreaturesObject.UserCharacter2 Is Nothing Then
            GameCreaturesObject.UserCharacter2.ControlMode = CreatureControlModeEnum.ControlModeWaitForPlayer
        End If
        ' Each pass is one frame; the loop ends only through one of the returns below or when the
        ' window closes.
        While Not GameDisplayObject.GameWindow.IsClosed

            ' Input is read before the clock update and before any movement, so everything in this
            ' frame sees the same key state.
            GameInputObject.UpdateControlInputStatusFromKeyboard()
            GameTimeObject.UpdateGameTime()

            '*** Start rendering graphics to display ***
            AgateLib.DisplayLib.Display.BeginFrame()
            AgateLib.DisplayLib.Display.Clear(255, 51, 153, 204)

            '*** Update user character location

            Dim User As Hero
            ' The controlled character is the first one when it is in player mode, and otherwise
            ' the second. With no first character, the second is put into player mode on every
            ' frame.
            If Not GameCreaturesObject.UserCharacter1 Is Nothing Then
                If GameCreaturesObject.UserCharacter1.ControlMode = CreatureControlModeEnum.ControlModePlayer Then
                    User = GameCreaturesObject.UserCharacter1
                Else
                    User = GameCreaturesObject.UserCharacter2
                End If
            Else
                User = GameCreaturesObject.UserCharacter2
                GameCreaturesObject.UserCharacter2.ControlMode = CreatureControlModeEnum.ControlModePlayer
            End If

            ' Characters move before enemies, boxes, bombs, arrows and effects update, so those
            ' updates see the controlled character at its position for this frame.
            GameCreaturesObject.UpdateUserCharacterLocation(GameInputObject, True, True)
            GameCreaturesObject.UpdateAllEnemies(User, Nothing)
            GameCreaturesObject.UpdateAllBoxes(User, Nothing)

            GameCreaturesObject.UpdateAllDynamiteAndBomb(User, Nothing)
            GameCreaturesObject.UpdateAllArrows(User, Nothing)
            GameCreaturesObject.UpdateAllEffects(User, Nothing)

            ' Buttons, gates, generators and arrow sources get no character; the generator update
            ' is handed the creature object itself.
            GameCreaturesObject.UpdateAllButtons(Nothing, Nothing)
            GameCreaturesObject.UpdateAllGates(Nothing, Nothing)
            GameCreaturesObject.UpdateAllEnemyGenerators(GameCreaturesObject, Nothing)
            GameCreaturesObject.UpdateAllGates(Nothing, Nothing)
            GameCreaturesObject.UpdateAllArrowSources(Nothing, Nothing)

            ' Aircraft get the input object as well as the controlled character, since a boarded
            ' craft is steered from the keyboard.
            GameCreaturesObject.UpdateAllAirCrafts(User, GameInputObject)

            ' The camera is centered on the controlled character after all updates, so the frame
            ' is drawn around its final position.
            GameDisplayObject.EyeX = User.MapX
            GameDisplayObject.EyeY = User.MapY


            '******************************************************************
            '*** Price time... lets start colliding with each other objects ***
            '******************************************************************

            '***   Do we need to display an information about the current location
            For Each Info As Info In GameCreaturesObject.InfoList
                ' The first frame of contact stamps MsgTimer with the current tick count and turns
                ' the message on. Leaving the area resets MsgTimer to -1, so the timer starts
                ' again on the next visit rather than on every frame.
                If User.DoesObjectCollideWithCreature(Info.MapX, Info.MapY, Info.CreatureWidth, Info.CreatureHeight) = True Then
                    If Info.MsgTimer = -1 Then
                        Info.RenderMsg = True
                        Info.MsgTimer = System.Environment.TickCount
                    End If
                Else
                    Info.RenderMsg = False
                    Info.MsgTimer = -1
                End If
            Next

            '*** Do we need to print a text to the player because he wants to do an action
            For Each Act As Action In GameCreaturesObject.ActionList
                ' Every action's message flag is cleared before the test, and the first action
                ' touched ends play and hands its action text to the caller.
                Act.RenderMsg = False
                If User.DoesObjectCollideWithCreature(Act.MapX, Act.MapY, Act.CreatureWidth, Act.CreatureHeight) = True Then
                    ' BeginFrame was already called this frame, so the frame is closed before
                    ' returning to keep begin and end calls paired.
                    AgateLib.DisplayLib.Display.EndFrame()

                    Return Act.ActionType
                End If
            Next

            '*** Does the user want to collide with a secret path?
            If GameInputObject.IsDown = True And GameInputObject.OldDown = False Then
                Dim Teleport1 As Teleport
                Teleport1 = GameCreaturesObject.GetTeleportCollidingWithCreature(User)
                If Not Teleport1 Is Nothing Then
                    Dim destination As Teleport
                    ' A TeleportTo name with no matching teleport returns Nothing, and the
                    ' character stays where it is.
                    destination = GameCreaturesObject.GetTeleportByName(Teleport1.TeleportTo)
                    If Not destination Is Nothing Then
                        User.MapX = destination.MapX
                        User.MapY = destination.MapY
                        ' The old Down state is set after the jump, so the same press is not taken
                        ' as new if the character lands on another teleport this frame.
                        GameInputObject.OldDown = True
                    End If
                End If
            End If



            '*** collides with block 1
            Dim Gate1 As Gate
            ' A closed gate blocks the controlled character, while an open one, or no gate at all,
            ' lets it pass.
            Gate1 = GameCreaturesObject.GetGate1CollidingWithCreature(User)
            If Not Gate1 Is Nothing AndAlso Gate1.Closed = True Then

                'User collided with gate hehe... now we need to know the speed of the user and set his new location
                If User.MapX < Gate1.MapX Then
                    User.MapX = Gate1.MapX - (Gate1.CreatureWidth + User.CreatureWidth) \ 2

                Else
                    User.MapX = Gate1.MapX + (Gate1.CreatureWidth + User.CreatureWidth) \ 2

                End If
            End If

            '*** make enemies collide ***
            For Each Enemy As BaseCreature In GameCreaturesObject.EnemyList
                ' Enemies are pushed out of a closed gate in the same way as the character.
                Gate1 = GameCreaturesObject.GetGate1CollidingWithCreature(Enemy)
                If Not Gate1 Is Nothing AndAlso Gate1.Closed = True Then

                    'User collided with gate hehe... now we need to know the speed of the user and set his new location
                    If Enemy.MapX < Gate1.MapX Then
                        Enemy.MapX = Gate1.MapX - (Gate1.CreatureWidth + Enemy.CreatureWidth) \ 2

                    Else
                        Enemy.MapX = Gate1.MapX + (Gate1.CreatureWidth + Enemy.CreatureWidth) \ 2

                    End If
                    ' The horizontal acceleration is negated, so an enemy that reaches a closed
                    ' gate turns back instead of pressing against it.
                    Enemy.AccX = -Enemy.AccX
                End If
            Next

            '*** make Ignited Dynamite and Bomb collide ***
            For Each Enemy As BaseCreature In GameCreaturesObject.DynamiteAndBombList
                ' Thrown dynamite and bombs also stop at closed gates and bounce back the way they
                ' came.
                Gate1 = GameCreaturesObject.GetGate1CollidingWithCreature(Enemy)
                If Not Gate1 Is Nothing AndAlso Gate1.Closed = True Then

                    'User collided with gate hehe... now we need to know the speed of the user and set his new location
                    If Enemy.MapX < Gate1.MapX Then
                        Enemy.MapX = Gate1.MapX - (Gate1.CreatureWidth + Enemy.CreatureWidth) \ 2

                    Else
                        Enemy.MapX = Gate1.MapX + (Gate1.CreatureWidth + Enemy.CreatureWidth) \ 2

                    End If
                    Enemy.AccX = -Enemy.AccX
                End If
            Next


            '***  collides with block 2
            Dim Gate2 As Gate2
            ' The second gate type blocks the character, enemies and thrown objects with the same
            ' push-out and bounce rules as the first.
            Gate2 = GameCreaturesObject.GetGate2CollidingWithCreature(User)
            If Not Gate2 Is Nothing AndAlso Gate2.Closed = True Then

                'User collided with gate hehe... now we need to know the speed of the user and set his new location
                If User.MapX < Gate2.MapX Then
                    User.MapX = Gate2.MapX - (Gate2.CreatureWidth + User.CreatureWidth) \ 2
                Else
                    User.MapX = Gate2.MapX + (Gate2.CreatureWidth + User.CreatureWidth) \ 2
                End If

            End If

            '*** make enemies collide ***
            For Each Enemy As BaseCreature In GameCreaturesObject.EnemyList
                Gate2 = GameCreaturesObject.GetGate2CollidingWithCreature(Enemy)
                If Not Gate2 Is Nothing AndAlso Gate2.Closed = True Then

                    'User collided with gate hehe... now we need to know the speed of the user and set his new location
                    If Enemy.MapX < Gate2.MapX Then
                        Enemy.MapX = Gate2.MapX - (Gate2.CreatureWidth + Enemy.CreatureWidth) \ 2

                    Else
                        Enemy.MapX = Gate2.MapX + (Gate2.CreatureWidth + Enemy.CreatureWidth) \ 2

                    End If
                    Enemy.AccX = -Enemy.AccX
                End If
            Next

            '*** make Ignited Dynamite and Bomb collide ***
            For Each Enemy As BaseCreature In GameCreaturesObject.DynamiteAndBombList
                Gate2 = GameCreaturesObject.GetGate2CollidingWithCreature(Enemy)
                If Not Gate2 Is Nothing AndAlso Gate2.Closed = True Then

                    'User collided with gate hehe... now we need to know the speed of the user and set his new location
                    If Enemy.MapX < Gate2.MapX Then
                        Enemy.MapX = Gate2.MapX - (Gate2.CreatureWidth + Enemy.CreatureWidth) \ 2
                    Else
                        Enemy.MapX = Gate2.MapX + (Gate2.CreatureWidth + Enemy.CreatureWidth) \ 2
                    End If
                    Enemy.AccX = -Enemy.AccX
                End If
            Next


            '***  collides with factory gate
            Dim Gate3 As Gate3
            ' Factory gates apply the same rules; they are opened and closed by factory switches
            ' further down.
            Gate3 = GameCreaturesObject.GetGate3CollidingWithCreature(User)
            If Not Gate3 Is Nothing AndAlso Gate3.Closed = True Then

                'User collided with gate hehe... now we need to know the speed of the user and set his new location
                If User.MapX < Gate3.MapX Then
                    User.MapX = Gate3.MapX - (Gate3.CreatureWidth + User.CreatureWidth) \ 2

                Else
                    User.MapX = Gate3.MapX + (Gate3.CreatureWidth + User.CreatureWidth) \ 2

                End If

            End If

            '*** make enemies collide ***
            For Each Enemy As BaseCreature In GameCreaturesObject.EnemyList
                Gate3 = GameCreaturesObject.GetGate3CollidingWithCreature(Enemy)
                If Not Gate3 Is Nothing AndAlso Gate3.Closed = True Then

                    'User collided with gate hehe... now we need to know the speed of the user and set his new location
                    If Enemy.MapX < Gate3.MapX Then
                        Enemy.MapX = Gate3.MapX - (Gate3.CreatureWidth + Enemy.CreatureWidth) \ 2

                    Else
                        Enemy.MapX = Gate3.MapX + (Gate3.CreatureWidth + Enemy.CreatureWidth) \ 2

                    End If
                    Enemy.AccX = -Enemy.AccX
                End If
            Next

            '*** make Ignited Dynamite and Bomb collide ***
            For Each Enemy As BaseCreature In GameCreaturesObject.DynamiteAndBombList
                Gate3 = GameCreaturesObject.GetGate3CollidingWithCreature(Enemy)
                If Not Gate3 Is Nothing AndAlso Gate3.Closed = True Then

                    'User collided with gate hehe... now we need to know the speed of the user and set his new location
                    If Enemy.MapX < Gate3.MapX Then
                        Enemy.MapX = Gate3.MapX - (Gate3.CreatureWidth + Enemy.CreatureWidth) \ 2

                    Else
                        Enemy.MapX = Gate3.MapX + (Gate3.CreatureWidth + Enemy.CreatureWidth) \ 2

                    End If
                    Enemy.AccX = -Enemy.AccX
                End If
            Next


            '***  collides with an intelligent factory gate 4
            Dim Gate4 As Gate4
            ' The fourth gate type, switched by the second push button type, blocks in the same
            ' way.
            Gate4 = GameCreaturesObject.GetGate4CollidingWithCreature(User)
            If Not Gate4 Is Nothing AndAlso Gate4.Closed = True Then

                'User collided with gate hehe... now we need to know the speed of the user and set his new location
                If User.MapX < Gate4.MapX Then
                    User.MapX = Gate4.MapX - (Gate4.CreatureWidth + User.CreatureWidth) \ 2

                Else
                    User.MapX = Gate4.MapX + (Gate4.CreatureWidth + User.CreatureWidth) \ 2

                End If

            End If

            '*** make enemies collide ***
            For Each Enemy As BaseCreature In GameCreaturesObject.EnemyList
                Gate4 = GameCreaturesObject.GetGate4CollidingWithCreature(Enemy)
                If Not Gate4 Is Nothing AndAlso Gate4.Closed = True Then

                    'User collided with gate hehe... now we need to know the speed of the user and set his new location
                    If Enemy.MapX < Gate4.MapX Then
                        Enemy.MapX = Gate4.MapX - (Gate4.CreatureWidth + Enemy.CreatureWidth) \ 2

                    Else
                        Enemy.MapX = Gate4.MapX + (Gate4.CreatureWidth + Enemy.CreatureWidth) \ 2

                    End If
                    Enemy.AccX = -Enemy.AccX
                End If
            Next

            '*** make Dynamite or bomb collide with intelligent factory gate 4 ***
            For Each Enemy As BaseCreature In GameCreaturesObject.DynamiteAndBombList
                Gate4 = GameCreaturesObject.GetGate4CollidingWithCreature(Enemy)
                If Not Gate4 Is Nothing AndAlso Gate4.Closed = True Then

                    'User collided with gate hehe... now we need to know the speed of the user and set his new location
                    If Enemy.MapX < Gate4.MapX Then
                        Enemy.MapX = Gate4.MapX - (Gate4.CreatureWidth + Enemy.CreatureWidth) \ 2

                    Else
                        Enemy.MapX = Gate4.MapX + (Gate4.CreatureWidth + Enemy.CreatureWidth) \ 2

                    End If
                    Enemy.AccX = -Enemy.AccX
                End If
            Next

            '*** make button collide ***
            For Each OnOffButtonObj As BaseCreature In GameCreaturesObject.ButtonList
                ' On/off buttons toggle once for each arrival: LastTimeCollide holds contact from
                ' the previous frame, so standing on the button does not toggle it again every
                ' frame.
                If OnOffButtonObj.CreatureType = CretureTypeEnum.CreatureType_OnOffButton Then
                    Dim ButtonTemp As OnOffButton
                    ButtonTemp = CType(OnOffButtonObj, OnOffButton)
                    If User.DoesObjectCollideWithCreature(OnOffButtonObj.MapX, OnOffButtonObj.MapY, OnOffButtonObj.CreatureWidth, OnOffButtonObj.CreatureHeight) = True Then
                        If ButtonTemp.LastTimeCollide = False Then
                            ButtonTemp.LastTimeCollide = True
                            ButtonTemp.OnState = Not ButtonTemp.OnState
                            GameSoundsObject.OnOffSound.Play()
                            'Perform action, applay the new lstate to the button we need to affact
                            For Each Gate1 In ButtonTemp.GatesToAffact
                                ' Only gates whose ObjectName equals the button's ObjectToAffact
                                ' text follow the button, so one name can link a button to several
                                ' gates.
                                If Gate1.ObjectName = ButtonTemp.ObjectToAffact Then
                                    ' A gate is closed exactly when the button is off: turning the
                                    ' button on opens every matching gate.
                                    Gate1.Closed = Not ButtonTemp.OnState
                                    GameSoundsObject.GateSound.Volume = 0.5
                                    GameSoundsObject.GateSound.Play()
                                End If
                            Next
                        End If
                    Else
                        ButtonTemp.LastTimeCollide = False
                    End If
                End If
            Next

            For Each OnOffButtonObj As BaseCreature In GameCreaturesObject.ButtonList
                ' Factory switches follow the same toggle-on-arrival rule as on/off buttons, but
                ' drive factory gates.
                If OnOffButtonObj.CreatureType = CretureTypeEnum.CreatureType_OnOffButton2 Then
                    Dim ButtonTemp As OnOffButton2
                    ButtonTemp = CType(OnOffButtonObj, OnOffButton2)
                    If User.DoesObjectCollideWithCreature(OnOffButtonObj.MapX, OnOffButtonObj.MapY, OnOffButtonObj.CreatureWidth, OnOffButtonObj.CreatureHeight) = True Then
                        If ButtonTemp.LastTimeCollide = False Then
                            ButtonTemp.LastTimeCollide = True
                            ButtonTemp.OnState = Not ButtonTemp.OnState
                            GameSoundsObject.OnOffSound.Play()
                            'Perform action, applay the new lstate to the button we need to affact
                            For Each FactoryGate As Gate3 In ButtonTemp.GatesToAffact
                                If FactoryGate.ObjectName = ButtonTemp.ObjectToAffact Then
                                    FactoryGate.Closed = Not ButtonTemp.OnState
                                    GameSoundsObject.GateSound.Play()
                                End If
                            Next
                        End If
                    Else
                        ButtonTemp.LastTimeCollide = False
                    End If
                End If
            Next

            '*** make button 1 collide ***
            For Each ButtonObj As BaseCreature In GameCreaturesObject.ButtonList
                ' A push button is on only while one of the two characters stands on it, whichever
                ' is being controlled, so a waiting character can hold a gate open.
                If ButtonObj.CreatureType = CretureTypeEnum.CreatureType_PushButton Then
                    Dim ButtonTemp As PushButton
                    ButtonTemp = CType(ButtonObj, PushButton)
                    Dim OnState As Boolean
                    OnState = False
                    If (Not GameCreaturesObject.UserCharacter1 Is Nothing AndAlso GameCreaturesObject.UserCharacter1.DoesObjectCollideWithCreature(ButtonObj.MapX, ButtonObj.MapY, ButtonObj.CreatureWidth, ButtonObj.CreatureHeight) = True) OrElse (Not GameCreaturesObject.UserCharacter2 Is Nothing AndAlso GameCreaturesObject.UserCharacter2.DoesObjectCollideWithCreature(ButtonObj.MapX, ButtonObj.MapY, ButtonObj.CreatureWidth, ButtonObj.CreatureHeight) = True) Then 'Is the button one of the button that we are affacting
                        OnState = True
                    End If
                    ' The click plays only when the pressed state changes, not on every frame of
                    ' standing on the button.
                    If OnState <> ButtonTemp.OnState Then
                        GameSoundsObject.OnOffSound.Play()
                    End If
                    ButtonTemp.OnState = OnState
                    ' A released button still counts as on while any of its linked buttons is
                    ' pressed, so buttons that share gates keep them open until all are released.
                    If OnState = False Then
                        'The button is turned off.. lets check if any of our dependent buttons are turned on
                        For Each ButtonTemp2 In ButtonTemp.ButtonsToAffact
                            If ButtonTemp2.OnState = True Then
                                OnState = True
                            End If
                        Next
                    End If

                    'Perform action, applay the new state to the button we need to affact
                    For Each AffectedGate As Gate2 In ButtonTemp.GatesToAffact
                        ' A gate is changed, with its sound, only when it is in the wrong state:
                        ' while on, a closed gate opens; once everything is released, an open gate
                        ' closes.
                        If AffectedGate.Closed = OnState Then
                            AffectedGate.Closed = Not OnState
                            GameSoundsObject.GateSound.Volume = 0.5
                            GameSoundsObject.GateSound.Play()
                        End If
                    Next
                End If
            Next

            '*** make button 2 collide ***
            For Each ButtonObj As BaseCreature In GameCreaturesObject.ButtonList
                ' The second push button type uses the same press-and-link rules and drives the
                ' fourth gate type.
                If ButtonObj.CreatureType = CretureTypeEnum.CreatureType_PushButton2 Then
                    Dim ButtonTemp As PushButton2
                    ButtonTemp = CType(ButtonObj, PushButton2)
                    Dim OnState As Boolean
                    OnState = False
                    If (Not GameCreaturesObject.UserCharacter1 Is Nothing AndAlso GameCreaturesObject.UserCharacter1.DoesObjectCollideWithCreature(ButtonObj.MapX, ButtonObj.MapY, ButtonObj.CreatureWidth, ButtonObj.CreatureHeight) = True) OrElse (Not GameCreaturesObject.UserCharacter2 Is Nothing AndAlso GameCreaturesObject.UserCharacter2.DoesObjectCollideWithCreature(ButtonObj.MapX, ButtonObj.MapY, ButtonObj.CreatureWidth, ButtonObj.CreatureHeight) = True) Then 'Is the button one of the button that we are affacting
                        OnState = True
                    End If
                    If OnState <> ButtonTemp.OnState Then
                        GameSoundsObject.OnOffSound.Play()
                    End If
                    ButtonTemp.OnState = OnState
                    If OnState = False Then
                        'The button is turned off.. lets check if any of our dependent buttons are turned on
                        For Each ButtonTemp2 In ButtonTemp.ButtonsToAffact
                            If ButtonTemp2.OnState = True Then
                                OnState = True
                            End If
                        Next
                    End If

                    'Perform action, applay the new state to the button we need to affact
                    For Each AffectedGate As Gate4 In ButtonTemp.GatesToAffact
                        If AffectedGate.Closed = OnState Then
                            AffectedGate.Closed = Not OnState
                            GameSoundsObject.GateSound.Volume = 0.5
                            GameSoundsObject.GateSound.Play()
                        End If
                    Next
                End If
            Next

            '*** make arrow button alarm trigger ***
            For Each ButtonObj As BaseCreature In GameCreaturesObject.ButtonList
                ' An alarm trigger is pressed while either character touches it; its state is
                ' stored but plays no click.
                If ButtonObj.CreatureType = CretureTypeEnum.CreatureType_AlarmTrigger Then
                    Dim ButtonTemp As AlarmTrigger
                    ButtonTemp = CType(ButtonObj, AlarmTrigger)
                    Dim OnState As Boolean
                    OnState = False
                    If (Not GameCreaturesObject.UserCharacter1 Is Nothing AndAlso GameCreaturesObject.UserCharacter1.DoesObjectCollideWithCreature(ButtonObj.MapX, ButtonObj.MapY, ButtonObj.CreatureWidth, ButtonObj.CreatureHeight) = True) OrElse (Not GameCreaturesObject.UserCharacter2 Is Nothing AndAlso GameCreaturesObject.UserCharacter2.DoesObjectCollideWithCreature(ButtonObj.MapX, ButtonObj.MapY, ButtonObj.CreatureWidth, ButtonObj.CreatureHeight) = True) Then 'Is the button one of the button that we are affacting
                        OnState = True
                    End If
                    ButtonTemp.OnState = OnState

                    For Each Generator In ButtonTemp.ObjectsToAffact
                        'Perform action, apply the new state to the button we need to affact
                        If Generator.GenerateRobot = False And ButtonTemp.OnState = True And Generator.RenderStage = 0 Then
                            Generator.GenerateRobot = True
                            Generator.Timer = System.Environment.TickCount
                            GameSoundsObject.AlarmSound.Play()
                        End If
                    Next
                End If
            Next

            '*** make arrow button collide ***
            Dim ArrowButton As ArrowButton
            For Each ButtonObj As BaseCreature In GameCreaturesObject.ButtonList
                ' An arrow button fires on the frame it is first pressed, not while it is held,
                ' because arrows are made only when the stored state differs from the new one.
                If ButtonObj.CreatureType = CretureTypeEnum.CreatureType_ArrowButton Then
                    ArrowButton = CType(ButtonObj, ArrowButton)
                    Dim OnState As Boolean
                    OnState = False
                    If (Not GameCreaturesObject.UserCharacter1 Is Nothing AndAlso GameCreaturesObject.UserCharacter1.DoesObjectCollideWithCreature(ButtonObj.MapX, ButtonObj.MapY, ButtonObj.CreatureWidth, ButtonObj.CreatureHeight) = True) OrElse (Not GameCreaturesObject.UserCharacter2 Is Nothing AndAlso GameCreaturesObject.UserCharacter2.DoesObjectCollideWithCreature(ButtonObj.MapX, ButtonObj.MapY, ButtonObj.CreatureWidth, ButtonObj.CreatureHeight) = True) Then 'Is the button one of the button that we are affacting
                        OnState = True
                    End If
                    ' A change in either direction clicks, but only the change to pressed fires
                    ' arrows.
                    If OnState <> ArrowButton.OnState Then
                        GameSoundsObject.OnOffSound.Play()
                        If OnState = True Then

                            'Perform action, apply the new state to the button we need to affact
                            For Each ArrowToRender In ArrowButton.ArrowSources
                                Dim NewArrow As Arrow
                                NewArrow = Nothing
                                ' Each arrow starts 32 pixels from its source in the source's
                                ' direction, so it does not begin on top of the source.
                                If ArrowToRender.ArrowSourceDirection = ArrowSource.ArrowSourceType.ArrowSourceDown Then
                                    NewArrow = New Arrow(ArrowToRender.MapX, ArrowToRender.MapY + 32, Arrow.ArrowDirection.ArrowDirectionDown)
                                End If
                                If ArrowToRender.ArrowSourceDirection = ArrowSource.ArrowSourceType.ArrowSourceUp Then
                                    NewArrow = New Arrow(ArrowToRender.MapX, ArrowToRender.MapY - 32, Arrow.ArrowDirection.ArrowDirectionUp)
                                End If
                                If ArrowToRender.ArrowSourceDirection = ArrowSource.ArrowSourceType.ArrowSourceLeft Then
                                    NewArrow = New Arrow(ArrowToRender.MapX - 32, ArrowToRender.MapY, Arrow.ArrowDirection.ArrowDirectionLeft)
                                End If
                                If ArrowToRender.ArrowSourceDirection = ArrowSource.ArrowSourceType.ArrowSourceRight Then
                                    NewArrow = New Arrow(ArrowToRender.MapX + 32, ArrowToRender.MapY, Arrow.ArrowDirection.ArrowDirectionRight)
                                End If

                                GameSoundsObject.ArrowSound.Play()
                                ' Every source linked to the button fires once per press, and each
                                ' arrow plays its own sound.
                                GameCreaturesObject.ArrowList.Add(NewArrow)
                            Next
                        End If

                    End If
                    ' The new state is stored after firing, so the next frame compares against it.
                    ArrowButton.OnState = OnState
                End If
            Next

            '*** make User collide with enemy ***
            For Each Enemy As BaseCreature In GameCreaturesObject.EnemyList
                ' Contact hurts only when the character has no immunity left and the enemy's
                ' HPEffect is positive, so harmless creatures can share the enemy list.
                If User.Unaffected = 0 AndAlso User.DoesObjectCollideWithCreature(Enemy.MapX, Enemy.MapY, Enemy.CreatureWidth, Enemy.CreatureHeight) AndAlso Enemy.HPEffect > 0 Then 'Yes we do have a collision...
                    ' Immunity is set to 100 on each hit, so touching several enemies in one frame
                    ' costs health only once.
                    User.Unaffected = 100 'to make sure that the player doesn't die instantly.. set him at instant immunity
                    User.CurrentHP -= Enemy.HPEffect
                    ' Health is kept from going below zero: 25 health hit for 30 becomes 0, which
                    ' ends play on the next check.
                    If User.CurrentHP < 0 Then
                        User.CurrentHP = 0
                    End If
                    GameSoundsObject.HurtSound.Play()
                    If User.CurrentHP = 0 Then
                        ' The frame is closed before "DEAD" is returned, as for every early return
                        ' from this loop.
                        AgateLib.DisplayLib.Display.EndFrame()

                        Return "DEAD"
                    End If
                End If
            Next


            '*** Update oxygen tank if we were under  the water level
            If User.CoveredWithWater = True AndAlso User.Air <= 0 Then
                ' Underwater with no air left, 1000 is added to AirCounter and the hurt sound
                ' plays on every such frame; only the health check below ends play.
                User.AirCounter += 1000
                GameSoundsObject.HurtSound.Play()
                ' Health at or below zero after drowning ends play.
                If User.CurrentHP <= 0 Then
                    AgateLib.DisplayLib.Display.EndFrame()

                    Return "DEAD"
                End If
            End If

            ' The list is walked from its end by index so that entries removed elsewhere in the
            ' pass do not shift the ones still to visit.
            Dim x As Integer
            For x = GameCreaturesObject.DynamiteAndBombList.Count - 1 To 0 Step -1
                ' The entry is late-bound as Object because the list holds both dynamite and
                ' bouncing bombs, and the members used below are reached by name on either type.
                Dim Enemy As Object
                Enemy = GameCreaturesObject.DynamiteAndBombList(x)

                'If yes... check if the object is rendered... if yes then do collision...
                If Enemy.IsRendered = True Then

                    'If the object is rendered then check if exploded... if yes then check if we need to render the explosion sounds
                    If Enemy.Exploded = True Then
                        ' The explosion flag is cleared as soon as it is seen, so sound and damage
                        ' apply on one frame only.
                        Enemy.Exploded = False
                        ' The blast sound plays only when the explosion lies strictly inside the
                        ' visible map area.
                        If Enemy.MapX > GameMapObject.ViewX1 And Enemy.MapX < GameMapObject.ViewX2 Then
                            If Enemy.MapY > GameMapObject.ViewY1 And Enemy.MapY < GameMapObject.ViewY2 Then
                                GameSoundsObject.DynamiteExplodeSound.Play()
                            End If
                        End If

                        'In case of an explosion we need to do collision between the user and the explosion
                        If User.DoesObjectCollideWithCreature(Enemy.MapX, Enemy.MapY, Enemy.CreatureWidth, Enemy.CreatureHeight) = True And User.Unaffected = 0 Then 'Yes we do have a collision...
                            ' A blast hurts the character only without immunity, for a flat 10
                            ' health, and then gives 100 immunity as enemy contact does.
                            User.Unaffected = 100 'to make sure that the player doesn't die instantly.. set him at instant immunity
                            User.CurrentHP -= 10
                            If User.CurrentHP < 0 Then
                                User.CurrentHP = 0
                            End If
                            GameSoundsObject.HurtSound.Play()
                            ' Health reaching zero from a blast ends play.
                            If User.CurrentHP = 0 Then
                                AgateLib.DisplayLib.Display.EndFrame()

                                Return "DEAD"
                            End If
                        End If

                        '*** check collison with enemies also ***
                        Dim z As Integer
                        ' Enemies inside the blast that can be hit by explosions are hidden and
                        ' taken out of both the enemy list and the full creature list; the
                        ' backward index keeps the walk valid as entries go.
                        For z = GameCreaturesObject.EnemyList.Count - 1 To 0 Step -1
                            Dim EnemyCreature As BaseCreature
                            EnemyCreature = GameCreaturesObject.EnemyList(z)
                            If EnemyCreature.IsRendered = True AndAlso EnemyCreature.IsAffactedByExplosion = True AndAlso EnemyCreature.DoesObjectCollideWithCreature(Enemy.MapX, Enemy.MapY, Enemy.CreatureWidth, Enemy.CreatureHeight) = True Then
                                EnemyCreature.IsRendered = False
                                GameCreaturesObject.EnemyList.Remove(EnemyCreature)
                                GameCreaturesObject.AllCreatureList.Remove(EnemyCreature)
                            End If
                        Next
                    Else

                        ' A still-lit charge that can hurt enemies explodes early when it touches
                        ' the first enemy that explosions can affect.
                        If Enemy.AffactEnemy AndAlso Enemy.DynamiteMode = IgnitedDynamite.DynamiteState.DynamiteStillIgnited Then
                            'Now do collision.. enemy with dynamite
                            Dim z As Integer
                            For z = GameCreaturesObject.EnemyList.Count - 1 To 0 Step -1
                                Dim EnemyCreature As BaseCreature
                                EnemyCreature = GameCreaturesObject.EnemyList(z)
                                If EnemyCreature.IsRendered = True AndAlso EnemyCreature.IsAffactedByExplosion = True AndAlso EnemyCreature.DoesObjectCollideWithCreature(Enemy.MapX, Enemy.MapY, Enemy.CreatureWidth, Enemy.CreatureHeight) = True Then
                                    ' Exploding once is enough, so the enemy scan stops at the
                                    ' first hit.
                                    Enemy.ForceExplode()
                                    Exit For
                                End If
                            Next
                        Else
                            ' A still-lit charge that does not hurt enemies explodes when it
                            ' touches the controlled character, but only while that character has
                            ' no immunity.
                            If Not Enemy.AffactEnemy AndAlso Enemy.DynamiteMode = IgnitedDynamite.DynamiteState.DynamiteStillIgnited Then
                                If User.DoesObjectCollideWithCreature(Enemy.MapX, Enemy.MapY, Enemy.CreatureWidth, Enemy.CreatureHeight) = True And User.Unaffected = 0 Then
                                    Enemy.ForceExplode()
                                End If
                            End If
                        End If

                    End If
                End If
            Next


            '*** collide enemy and arrows
            For Each Enemy As Arrow In GameCreaturesObject.ArrowList
                ' An arrow costs the character 10 health and gives 100 immunity, on the same terms
                ' as a blast.
                If User.DoesObjectCollideWithCreature(Enemy.MapX, Enemy.MapY, Enemy.CreatureWidth, Enemy.CreatureHeight) = True And User.Unaffected = 0 Then 'Yes we do have a collision...
                    User.Unaffected = 100 'to make sure that the player doesn't die instantly.. set him at instant immunity
                    User.CurrentHP -= 10
                    If User.CurrentHP < 0 Then
                        User.CurrentHP = 0
                    End If
                    GameSoundsObject.HurtSound.Play()
                    If User.CurrentHP = 0 Then
                        AgateLib.DisplayLib.Display.EndFrame()

                        Return "DEAD"
                    End If
                End If

                Dim z As Integer
                ' Every enemy hit by this arrow that arrows can affect is taken out of both lists.
                ' The arrow is not removed here, so one arrow can remove several enemies.
                For z = GameCreaturesObject.EnemyList.Count - 1 To 0 Step -1
                    Dim EnemyCreature As BaseCreature
                    EnemyCreature = GameCreaturesObject.EnemyList(z)
                    If EnemyCreature.IsRendered = True AndAlso EnemyCreature.IsAffactedByArrow = True Then
                        If EnemyCreature.DoesObjectCollideWithCreature(Enemy.MapX, Enemy.MapY, Enemy.CreatureWidth, Enemy.CreatureHeight) = True Then
                            EnemyCreature.IsRendered = False
                            GameCreaturesObject.EnemyList.Remove(EnemyCreature)
                            GameCreaturesObject.AllCreatureList.Remove(EnemyCreature)
                        End If
                    End If
                Next
            Next

            '***  collide box
            For Each Box As Box In GameCreaturesObject.BoxList
                ' A box is used once: every kind except the axe and the empty box sets IsRendered
                ' False together with its sound, and that flag excludes the box on later frames.
                If Box.IsRendered = True AndAlso User.DoesObjectCollideWithCreature(Box.MapX, Box.MapY, Box.CreatureWidth, Box.CreatureHeight) = True Then 'Yes we do have a collision...
                    ' An empty box only opens, giving nothing.
                    If Box.ItemType = Box.BoxContent.Empty Then
                        Box.IsRendered = False
                        GameSoundsObject.OpenBoxSound.Play()
                    End If
                    If Box.ItemType = Box.BoxContent.Shoe Then
                        ' The shoe raises the default throw speed of dynamite and bombs from 3 to
                        ' 4 while the character stands still.
                        User.HasShoe = True
                        Box.IsRendered = False

                        GameSoundsObject.FoundShoeSound.Play()
                    End If
                    If Box.ItemType = Box.BoxContent.Health Then
                        ' Health rises by 10 and is capped at MaxHP: 95 of 100 becomes 100, not
                        ' 105.
                        User.CurrentHP += 10
                        If User.CurrentHP > User.MaxHP Then
                            User.CurrentHP = User.MaxHP
                        End If
                        Box.IsRendered = False

                        GameSoundsObject.HealthSound.Play()
                    End If

                    If Box.ItemType = Box.BoxContent.Glove Then
                        ' The glove adds tree branches to the blocks this character can stand on,
                        ' once, so later gloves neither add a duplicate nor set the flag again.
                        If User.StandOnBlocks.Contains(MapBlockType.TreeBranches) = False Then
                            User.StandOnBlocks.Add(MapBlockType.TreeBranches)
                            User.HasGlove = True
                        End If
                        Box.IsRendered = False

                        GameSoundsObject.GloveSound.Play()
                    End If
                    If Box.ItemType = Box.BoxContent.Dynamite Then
                        ' Dynamite and bouncing bomb boxes each add three charges of their weapon.
                        User.DynamiteCount += 3
                        Box.IsRendered = False

                        GameSoundsObject.DynamiteSound.Play()
                    End If
                    If Box.ItemType = Box.BoxContent.BounceingBomb Then
                        User.BouncingBombCount += 3
                        Box.IsRendered = False

                        GameSoundsObject.BombsSound.Play()
                    End If
                    If Box.ItemType = Box.BoxContent.Axe Then
                        ' The axe box plays no sound of its own; the axe sound is played when the
                        ' axe is swung.
                        User.HasAxe = True
                        Box.IsRendered = False
                    End If
                End If
            Next

            '*** make user  collide with aircraft
            If User.IsUsingSpaceCraft = False Then
                ' A character not already in a craft boards the first visible craft it touches,
                ' and the scan stops there.
                For Each Box As BaseCreature In GameCreaturesObject.AirCraftList
                    If Box.IsRendered = True AndAlso User.DoesObjectCollideWithCreature(Box.MapX, Box.MapY, Box.CreatureWidth, Box.CreatureHeight) = True Then 'Yes we do have a collision...
                        User.IsUsingSpaceCraft = True
                        User.CurrentSpaceCraft = Box
                        ' When the hero boards while the heroine is following, the heroine is
                        ' switched to player control mode.
                        If User.CreatureType = CretureTypeEnum.CreatureType_Hero Then
                            If Not GameCreaturesObject.UserCharacter2 Is Nothing AndAlso GameCreaturesObject.UserCharacter2.ControlMode = CreatureControlModeEnum.ControlModeFollowPlayer Then
                                GameCreaturesObject.UserCharacter2.ControlMode = CreatureControlModeEnum.ControlModeSwithchedToPlayer
                            End If
                        End If
                        Exit For
                    End If
                Next
            End If

            '*** render map first ***
            GameMapObject.RenderMap(False)

            ' Every creature in the full list is drawn after the map, so all creatures appear on
            ' top of the tiles.
            For Each Enemy As BaseCreature In GameCreaturesObject.AllCreatureList
                Enemy.RenderCreature()
            Next

            For Each Box As Box In GameCreaturesObject.BoxList
                Box.RenderCreature()
            Next

            'Rendering hero and heroine
            If Not GameCreaturesObject.UserCharacter1 Is Nothing AndAlso GameCreaturesObject.UserCharacter1.IsUsingSpaceCraft = False Then
                ' A character inside a craft is not drawn on its own; the craft is drawn below
                ' instead.
                GameCreaturesObject.UserCharacter1.RenderCreature()
            End If

            If Not GameCreaturesObject.UserCharacter2 Is Nothing AndAlso GameCreaturesObject.UserCharacter2.IsUsingSpaceCraft = False Then
                GameCreaturesObject.UserCharacter2.RenderCreature()
            End If

            ' Finished dynamite and bombs are removed here, during drawing, after every collision
            ' pass for this frame has finished walking the list.
            For TickCounter = GameCreaturesObject.DynamiteAndBombList.Count - 1 To 0 Step -1
                If GameCreaturesObject.DynamiteAndBombList(TickCounter).IsRendered = True Then
                    GameCreaturesObject.DynamiteAndBombList(TickCounter).RenderCreature()
                Else
                    GameCreaturesObject.DynamiteAndBombList.RemoveAt(TickCounter)
                End If
            Next

            ' Arrows that are no longer rendered are also removed during drawing, walking backward
            ' so RemoveAt does not skip entries.
            For TickCounter = GameCreaturesObject.ArrowList.Count - 1 To 0 Step -1
                If GameCreaturesObject.ArrowList(TickCounter).IsRendered = True Then
                    GameCreaturesObject.ArrowList(TickCounter).RenderCreature()
                Else
                    GameCreaturesObject.ArrowList.RemoveAt(TickCounter)
                End If
            Next

            ' Aircraft are drawn after the characters and thrown objects.
            For Each SpaceCraft In GameCreaturesObject.AirCraftList
                If SpaceCraft.IsRendered = True Then
                    SpaceCraft.RenderCreature()
                End If
            Next

            '*** render water and street lamp ***
            GameMapObject.RenderWaterAndStreetLampInMap()
            '*** render status bars
            GameStatusObject.RenderStatus(User)

            '*** play background music
            GameMapObject.PlayMapMusic()

            '*** Stop rendering graphics to display ***
            AgateLib.DisplayLib.Display.EndFrame()
            ' Weapon input is handled after the frame has ended, so a new charge first appears in
            ' the next frame.
            AgateLib.Core.KeepAlive()

            'Check if the user want to quit the game
            If GameInputObject.IsESC = True Then
                ' Key states are cleared before handing control back, so the welcome screen does
                ' not start from the ESC still held.
                GameInputObject.ResetAllKeyboardKeyState()

                ' ESC ends play at once; the welcome screen treats "ESC" like "DEAD" and returns
                ' to the menu.
                Return "ESC"
            End If

            '*** check if the user wants to use a weapon
            If GameInputObject.IsSpace = True Then
                'Get the acceleration of the user and based on it we will determine wether to fire in the left direction or right direction
                AccX = User.AccX
                ' A character at rest throws by its facing at 3, or 4 with the shoe; a moving one
                ' throws with its own horizontal acceleration.
                If AccX = 0 Then
                    If User.Direction = CreatueXDirection.LeftDirection Then
                        AccX = -3
                        If User.HasShoe = True Then
                            AccX = -4
                        End If
                    Else
                        AccX = 3
                        If User.HasShoe = True Then
                            AccX = 4
                        End If
                    End If
                End If

                'Does the user want to perform a fire action using dynamite
                If GameInputObject.OldSpace = False AndAlso User.IsUsingAxe = False Then
                    ' Throwing needs a fresh Space press and no axe swing in progress, and each
                    ' throw uses one charge of the selected weapon.
                    If User.CurrentWeapon = Box.BoxContent.Dynamite Then
                        If User.DynamiteCount > 0 Then
                            User.DynamiteCount -= 1
                            Dim Dynamite1 As IgnitedDynamite
                            ' The charge starts 16 pixels above the character, moving at 1.2 times
                            ' the throw speed and -3 upward: at rest, facing left with the shoe,
                            ' it moves at -4.8.
                            Dynamite1 = New IgnitedDynamite(User.MapX, User.MapY - 16, AccX * 1.2, -3)
                            GameCreaturesObject.DynamiteAndBombList.Add(Dynamite1)

                        End If
                    ElseIf User.CurrentWeapon = Box.BoxContent.BounceingBomb Then
                        If User.BouncingBombCount > 0 Then
                            User.BouncingBombCount -= 1
                            Dim Dynamite2 As IgnitedBouncingBomb
                            Dynamite2 = New IgnitedBouncingBomb(User.MapX, User.MapY - 16, AccX * 1.2, -3)
                            GameCreaturesObject.DynamiteAndBombList.Add(Dynamite2)
                        End If
                    ElseIf User.CurrentWeapon = Box.BoxContent.Axe AndAlso User.IsUsingAxe = False AndAlso User.IsStanding = True Then
                        ' The axe needs the character to be standing; the swing start time is
                        ' recorded along with the flag.
                        User.IsUsingAxe = True
                        User.IsUsingAxeTimeStamp = System.Environment.TickCount
                        GameSoundsObject.AxeSound.Play()
                    End If

                End If
            End If
        End While
        ' Reached only when the window is closed; the welcome screen treats Nothing as the end of
        ' play.
        Return Nothing
    End Function


    'This function allows the developer to add objects to the map.
    Public Sub RenderingMapSub()
        ' The editor keeps one cursor at EyeX, EyeY on a 16-pixel grid and places the selected
        ' item under it. LastKey and LastKeyTimeStamp hold which arrow was last moved and for how
        ' many frames it has been held.
        Dim LastKeyTimeStamp As Long = 0
        Dim LastKey As Integer = 0

        Dim GamePage As String
        Dim LastSelectedObject As String
        ' Pages are compared in lower case, so the mixed-case names set by the page cycle still
        ' match.
        GamePage = "Player page"

        ' A missing box list is created empty, so boxes can be placed on a map that has none yet.
        If GameCreaturesObject.BoxList Is Nothing Then
            GameCreaturesObject.BoxList = New List(Of Box)
        End If

        Dim Pointer As AgateLib.DisplayLib.Surface
        ' The pointer image is loaded from the images folder once for each editor session.
        Pointer = New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\pointer.png")
        Dim StatusSurface As AgateLib.DisplayLib.FontSurface
        StatusSurface = New AgateLib.DisplayLib.FontSurface("Times", 10, AgateLib.DisplayLib.FontStyle.Bold)

        ' LastSelectedObject remembers the last item chosen, so holding Space keeps placing it.
        LastSelectedObject = ""

        ' A missing character is created at (32, 160) but hidden until placed; an existing one is
        ' shown. Both start with no immunity.
        If GameCreaturesObject.UserCharacter1 Is Nothing Then
            GameCreaturesObject.UserCharacter1 = New Hero
            GameCreaturesObject.UserCharacter1.MapX = 32
            GameCreaturesObject.UserCharacter1.MapY = 160
            GameCreaturesObject.UserCharacter1.AccX = 0
            GameCreaturesObject.UserCharacter1.AccY = 0
            GameCreaturesObject.UserCharacter1.Unaffected = 0
            GameCreaturesObject.UserCharacter1.IsRendered = False
        Else
            GameCreaturesObject.UserCharacter1.Unaffected = 0
            GameCreaturesObject.UserCharacter1.IsRendered = True
        End If
        If GameCreaturesObject.UserCharacter2 Is Nothing Then
            GameCreaturesObject.UserCharacter2 = New Heroine
            GameCreaturesObject.UserCharacter2.MapX = 32
            GameCreaturesObject.UserCharacter2.MapY = 160
            GameCreaturesObject.UserCharacter2.AccX = 0
            GameCreaturesObject.UserCharacter2.AccY = 0
            GameCreaturesObject.UserCharacter2.Unaffected = 0
            GameCreaturesObject.UserCharacter2.IsRendered = False
        Else
            GameCreaturesObject.UserCharacter2.Unaffected = 0
            GameCreaturesObject.UserCharacter2.IsRendered = True
        End If
        ' A missing full creature list is created empty, since every placed creature and trigger
        ' is added to it.
        If GameCreaturesObject.AllCreatureList Is Nothing Then
            GameCreaturesObject.AllCreatureList = New List(Of BaseCreature)
        End If

        'update edit view
        Dim ViewHeight As Integer
        Dim ViewWidth As Integer

        ' The cursor starts at (32, 32), two tiles in from the top-left corner.
        GameDisplayObject.EyeX = 32
        GameDisplayObject.EyeY = 32
        ViewWidth = GameDisplayObject.MyDisplayWidth
        ViewHeight = GameDisplayObject.MyDisplayHeight

        ' Pixel sizes are recomputed from the grid, 16 pixels per tile, so they match whatever map
        ' is currently loaded.
        GameMapObject.GameMapActualWidth = GameMapObject.GameMap.GetLength(0) * 16
        GameMapObject.GameMapActualHeight = GameMapObject.GameMap.GetLength(1) * 16

        GameDisplayObject.MidDisplayX = GameDisplayObject.MyDisplayWidth / 2
        GameDisplayObject.MidDisplayY = GameDisplayObject.MyDisplayHeight / 2

        '*** Make sure view size is not larger than the game view size
        If GameMapObject.GameMapActualWidth < ViewWidth Then
            ViewWidth = GameMapObject.GameMapActualWidth
        End If
        If GameMapObject.GameMapActualHeight < ViewHeight Then
            ViewHeight = GameMapObject.GameMapActualHeight
        End If

        '*** Start Main Game Loop ***
        GameTimeObject.UpdateGameTime()
        ' Per-frame editor loop; it ends only when the window closes or ESC ends the program.
        While Not GameDisplayObject.GameWindow.IsClosed
            '*** Reset display ***
            GameTimeObject.UpdateGameTime()
            '*** Start rendering graphics to display ***
            AgateLib.DisplayLib.Display.BeginFrame()
            AgateLib.DisplayLib.Display.Clear(255, 51, 153, 204)

            'Render map
            GameMapObject.RenderMap(True)

            'Render heores
            GameCreaturesObject.UserCharacter1.RenderCreature()
            ' Both characters are drawn every frame, placed or not.
            GameCreaturesObject.UserCharacter2.RenderCreature()

            'Render enemies
            For Each Creature As BaseCreature In GameCreaturesObject.AllCreatureList
                Creature.RenderCreature()
            Next

            For Each Box As Box In GameCreaturesObject.BoxList
                Box.RenderCreature()
            Next

            '*** Editing game now... render the status bar ***
            '*** Display all menus

            'Clear background of the status bar
            AgateLib.DisplayLib.Display.FillRect(0, 0, GameDisplayObject.MyDisplayWidth, 100, AgateLib.Geometry.Color.Black)
            ' The status bar shows the cursor's pixel position and the current page.
            StatusSurface.DrawText(0, 0, "X: " & GameDisplayObject.EyeX)
            StatusSurface.DrawText(0, 12, "Y: " & GameDisplayObject.EyeY)
            StatusSurface.DrawText(0, 24, "Page:" & GamePage)
            Dim ClickedItem As String
            ClickedItem = ""
            ' Input is read after drawing the page but before the key tests, so each frame works
            ' from the keys down at this moment.
            GameInputObject.UpdateControlInputStatusFromKeyboard()

            ' Each page draws its key list and maps keys to item names; when several keys are
            ' down, the test written last decides.
            If GamePage.ToLower = "player page" Then
                StatusSurface.DrawText(150, 0, "1: next page")
                StatusSurface.DrawText(150, 12, "2: set hero location")
                StatusSurface.DrawText(150, 24, "3: add information")
                StatusSurface.DrawText(150, 36, "4: add action")
                StatusSurface.DrawText(150, 48, "5: set heroine location")
                If GameInputObject.Is1 = True Then
                    ClickedItem = "next page"
                End If
                If GameInputObject.Is2 = True Then
                    ClickedItem = "set player location"
                End If
                If GameInputObject.Is3 = True Then
                    ClickedItem = "information bubble"
                End If
                If GameInputObject.Is4 = True Then
                    ClickedItem = "action bubble"
                End If
                If GameInputObject.Is5 = True Then
                    ClickedItem = "set player2 location"
                End If

            ElseIf GamePage.ToLower = "weapons and items" Then
                StatusSurface.DrawText(150, 0, "1: next page")
                StatusSurface.DrawText(150, 12, "2: health box")
                StatusSurface.DrawText(150, 24, "3: gloves box")
                StatusSurface.DrawText(150, 36, "4: dynamite box")
                StatusSurface.DrawText(150, 48, "5: bouncing bomb box")
                StatusSurface.DrawText(150, 60, "6: shoe box")
                StatusSurface.DrawText(300, 0, "7: axe box")
                StatusSurface.DrawText(300, 12, "8: hovercraft")
                If GameInputObject.Is1 = True Then
                    ClickedItem = "next page"
                End If
                If GameInputObject.Is2 = True Then
                    ClickedItem = "health box"
                End If
                If GameInputObject.Is3 = True Then
                    ClickedItem = "gloves box"
                End If
                If GameInputObject.Is4 = True Then
                    ClickedItem = "dynamite box"
                End If
                If GameInputObject.Is5 = True Then
                    ClickedItem = "bouncing bomb box"
                End If
                If GameInputObject.Is6 = True Then
                    ClickedItem = "shoe box"
                End If
                If GameInputObject.Is7 = True Then
                    ClickedItem = "axe box"
                End If
                If GameInputObject.Is8 = True Then
                    ClickedItem = "hovercraft"
                End If
            ElseIf GamePage.ToLower = "platforms" Then
                StatusSurface.DrawText(150, 0, "1: next page")
                StatusSurface.DrawText(150, 12, "2: empty block")

                StatusSurface.DrawText(150, 24, "3: brick block")
                StatusSurface.DrawText(150, 36, "4: grass block")
                StatusSurface.DrawText(150, 48, "5: rocks block")
                StatusSurface.DrawText(300, 0, "6: tree branches")
                StatusSurface.DrawText(300, 12, "7: weak brick")
                StatusSurface.DrawText(300, 24, "8: factory brick")
                If GameInputObject.Is1 = True Then
                    ClickedItem = "next page"
                End If
                If GameInputObject.Is2 = True Then
                    ClickedItem = "empty block"
                End If
                If GameInputObject.Is3 = True Then
                    ClickedItem = "brick block"
                End If
                If GameInputObject.Is4 = True Then
                    ClickedItem = "grass block"
                End If
                If GameInputObject.Is5 = True Then
                    ClickedItem = "rocks block"
                End If
                If GameInputObject.Is6 = True Then
                    ClickedItem = "tree branches"
                End If
                If GameInputObject.Is7 = True Then
                    ClickedItem = "weak brick"
                End If
                If GameInputObject.Is8 = True Then
                    ClickedItem = "factory brick"
                End If
            ElseIf GamePage.ToLower = "enemies" Then
                StatusSurface.DrawText(150, 0, "1: next page")
                StatusSurface.DrawText(150, 12, "2: spider enemy")
                StatusSurface.DrawText(150, 24, "3: monkey enemy")
                StatusSurface.DrawText(150, 36, "4: stupid ememy")
                StatusSurface.DrawText(150, 48, "5: presistant enemy")
                StatusSurface.DrawText(150, 60, "6: wolfman enemy")
                StatusSurface.DrawText(300, 0, "7: bat enemy")
                StatusSurface.DrawText(300, 12, "8: robot enemy")
                StatusSurface.DrawText(300, 24, "9: R.G.M.")
                StatusSurface.DrawText(300, 36, "0: Alarm")
                StatusSurface.DrawText(300, 48, "Q: F.R.")
                StatusSurface.DrawText(300, 60, "W: robot 2 enemy")
                StatusSurface.DrawText(450, 0, "A: robot 3 enemy")
                StatusSurface.DrawText(450, 12, "S: Electricity")
                StatusSurface.DrawText(450, 24, "D: F.R.2")
                StatusSurface.DrawText(450, 36, "F: F.R.3")
                If GameInputObject.Is1 = True Then
                    ClickedItem = "next page"
                End If
                If GameInputObject.Is2 = True Then
                    ClickedItem = "spider enemy"
                End If
                If GameInputObject.Is3 = True Then
                    ClickedItem = "monkey enemy"
                End If
                If GameInputObject.Is4 = True Then
                    ClickedItem = "stupid enemy"
                End If
                If GameInputObject.Is5 = True Then
                    ClickedItem = "presistant enemy"
                End If
                If GameInputObject.Is6 = True Then
                    ClickedItem = "wolfman enemy"
                End If
                If GameInputObject.Is7 = True Then
                    ClickedItem = "bat enemy"
                End If
                If GameInputObject.Is8 = True Then
                    ClickedItem = "robot enemy"
                End If
                If GameInputObject.Is9 = True Then
                    ClickedItem = "robot generator"
                End If
                If GameInputObject.Is0 = True Then
                    ClickedItem = "alarm trigger"
                End If
                If GameInputObject.IsQ = True Then
                    ClickedItem = "flying robot enemy"
                End If
                If GameInputObject.IsW = True Then
                    ClickedItem = "robot 2 enemy"
                End If
                If GameInputObject.IsA = True Then
                    ClickedItem = "robot 3 enemy"
                End If
                If GameInputObject.IsS = True Then
                    ClickedItem = "electric"
                End If
                If GameInputObject.IsD = True Then
                    ClickedItem = "F.R.2"
                End If
                If GameInputObject.IsF = True Then
                    ClickedItem = "F.R.3"
                End If
            ElseIf GamePage.ToLower = "other" Then
                StatusSurface.DrawText(150, 0, "1: next page")
                StatusSurface.DrawText(150, 12, "2: water block")
                StatusSurface.DrawText(150, 24, "3: background grass")
                StatusSurface.DrawText(150, 36, "4: leaves")
                StatusSurface.DrawText(150, 48, "5: tree trunk")
                StatusSurface.DrawText(150, 60, "6: small tree")
                StatusSurface.DrawText(300, 0, "7: large tree")
                StatusSurface.DrawText(300, 12, "8: broken space ship")
                StatusSurface.DrawText(300, 24, "9: hut")
                StatusSurface.DrawText(300, 36, "0: space ship")

                StatusSurface.DrawText(300, 48, "Q: smoke")
                StatusSurface.DrawText(300, 60, "Y: door 6x6")
                StatusSurface.DrawText(450, 0, "U: Window 6x6")
                StatusSurface.DrawText(450, 12, "I: Brick 6x6")
                StatusSurface.DrawText(450, 24, "O: Street Lamp")
                StatusSurface.DrawText(450, 36, "W: Window 6x6 transperent")
                StatusSurface.DrawText(450, 48, "P: door 6x6-2")
                StatusSurface.DrawText(450, 60, "A: window 6x6-2")
                StatusSurface.DrawText(600, 0, "S: brick 6x6-2")
                StatusSurface.DrawText(600, 12, "D: brick 6x6-3")
                StatusSurface.DrawText(600, 24, "F: brick small 1")
                StatusSurface.DrawText(600, 36, "G: brick small 2")
                StatusSurface.DrawText(600, 48, "H: brick small 3")
                ' On this page the letter keys are tested before the digits, so a digit held at
                ' the same time decides.
                If GameInputObject.IsP = True Then
                    ClickedItem = "door 6x6-2"
                End If
                If GameInputObject.IsA = True Then
                    ClickedItem = "window 6x6-2"
                End If
                If GameInputObject.IsS = True Then
                    ClickedItem = "brick 6x6-2"
                End If
                If GameInputObject.IsD = True Then
                    ClickedItem = "brick 6x6-3"
                End If
                If GameInputObject.IsF = True Then
                    ClickedItem = "small brick-1"
                End If
                If GameInputObject.IsG = True Then
                    ClickedItem = "small brick-2"
                End If
                If GameInputObject.IsH = True Then
                    ClickedItem = "small brick-3"
                End If
                If GameInputObject.Is1 = True Then
                    ClickedItem = "next page"
                End If
                If GameInputObject.Is2 = True Then
                    ClickedItem = "water block"
                End If
                If GameInputObject.Is3 = True Then
                    ClickedItem = "background grass"
                End If
                If GameInputObject.Is4 = True Then
                    ClickedItem = "background leaves"
                End If
                If GameInputObject.Is5 = True Then
                    ClickedItem = "tree trunk"
                End If
                If GameInputObject.Is6 = True Then
                    ClickedItem = "small tree"
                End If
                If GameInputObject.Is7 = True Then
                    ClickedItem = "large tree"
                End If
                If GameInputObject.Is8 = True Then
                    ClickedItem = "broken space ship"
                End If
                If GameInputObject.Is9 = True Then
                    ClickedItem = "hut"
                End If
                If GameInputObject.Is0 = True Then
                    ClickedItem = "space ship"
                End If


                If GameInputObject.IsQ = True Then
                    ClickedItem = "smoke"
                End If
                If GameInputObject.IsY = True Then
                    ClickedItem = "gray door"
                End If
                If GameInputObject.IsU = True Then
                    ClickedItem = "Window 6x6"
                End If
                If GameInputObject.IsI = True Then
                    ClickedItem = "Brick 6x6"
                End If
                If GameInputObject.IsO = True Then
                    ClickedItem = "Street Lamp"
                End If
                If GameInputObject.IsW = True Then
                    ClickedItem = "Window 6x6 transperent"
                End If


            ElseIf GamePage.ToLower = "other 2" Then
                StatusSurface.DrawText(150, 0, "1: next page")
                StatusSurface.DrawText(150, 12, "2: gen. random map")
                StatusSurface.DrawText(150, 24, "3: save map")
                StatusSurface.DrawText(150, 36, "4: load map")

                If GameInputObject.Is1 = True Then
                    ClickedItem = "next page"
                End If
                If GameInputObject.Is2 = True Then
                    ClickedItem = "gen. random map"
                End If
                If GameInputObject.Is3 = True Then
                    ClickedItem = "save map"
                End If
                If GameInputObject.Is4 = True Then
                    ClickedItem = "load map"
                End If
            ElseIf GamePage.ToLower = "factory tiles" Then
                StatusSurface.DrawText(150, 0, "1: next page")
                StatusSurface.DrawText(150, 12, "2: ArmH")
                StatusSurface.DrawText(150, 24, "3: ArmH2")
                StatusSurface.DrawText(150, 36, "4: ArmV")
                StatusSurface.DrawText(150, 48, "5: ArmV2")
                StatusSurface.DrawText(150, 60, "6: ArmH-Head")
                StatusSurface.DrawText(150, 72, "7: ArmH-Head2")
                StatusSurface.DrawText(150, 84, "8: ArmV-Head")
                StatusSurface.DrawText(300, 0, "9: ArmV-Head2")
                StatusSurface.DrawText(300, 12, "0: ArmH-Body")
                StatusSurface.DrawText(300, 24, "Q: ArmH-Body2")
                StatusSurface.DrawText(300, 36, "W: ArmV-Body")
                StatusSurface.DrawText(300, 48, "S: ArmV-Body2")
                StatusSurface.DrawText(300, 60, "D: ArmH-Wheel")
                StatusSurface.DrawText(300, 72, "F: ArmH-Wheel2")
                StatusSurface.DrawText(300, 84, "G: ArmV-Wheel")
                StatusSurface.DrawText(450, 0, "H: ArmV-Wheel2")
                StatusSurface.DrawText(450, 12, "J: ArmH-Robo")
                StatusSurface.DrawText(450, 24, "K: ArmH-Robo2")
                StatusSurface.DrawText(450, 36, "L: ArmV-Robo")
                StatusSurface.DrawText(450, 48, "X: ArmV-Robo2")
                StatusSurface.DrawText(450, 60, "C: Fusion Machine")
                StatusSurface.DrawText(450, 72, "A: Wheel")
                StatusSurface.DrawText(450, 84, "I: TeleportGate")

                If GameInputObject.Is1 = True Then
                    ClickedItem = "next page"
                End If
                If GameInputObject.IsA = True Then
                    ClickedItem = "wheel"
                End If
                If GameInputObject.Is2 = True Then
                    ClickedItem = "factory arm h"
                End If
                If GameInputObject.Is3 = True Then
                    ClickedItem = "factory arm h2"
                End If
                If GameInputObject.Is4 = True Then
                    ClickedItem = "factory arm v"
                End If
                If GameInputObject.Is5 = True Then
                    ClickedItem = "factory arm v2"
                End If
                If GameInputObject.Is6 = True Then
                    ClickedItem = "factory arm head h"
                End If
                If GameInputObject.Is7 = True Then
                    ClickedItem = "factory arm head h2"
                End If
                If GameInputObject.Is8 = True Then
                    ClickedItem = "factory arm head v"
                End If
                If GameInputObject.Is9 = True Then
                    ClickedItem = "factory arm head v2"
                End If
                If GameInputObject.Is0 = True Then
                    ClickedItem = "factory arm body h"
                End If
                If GameInputObject.IsQ = True Then
                    ClickedItem = "factory arm body h2"
                End If
                If GameInputObject.IsW = True Then
                    ClickedItem = "factory arm body v"
                End If
                If GameInputObject.IsS = True Then
                    ClickedItem = "factory arm body v2"
                End If
                If GameInputObject.IsD = True Then
                    ClickedItem = "factory arm wheel h"
                End If
                If GameInputObject.IsF = True Then
                    ClickedItem = "factory arm wheel h2"
                End If
                If GameInputObject.IsG = True Then
                    ClickedItem = "factory arm wheel v"
                End If
                If GameInputObject.IsH = True Then
                    ClickedItem = "factory arm wheel v2"
                End If
                If GameInputObject.IsJ = True Then
                    ClickedItem = "factory arm robo h"
                End If
                If GameInputObject.IsK = True Then
                    ClickedItem = "factory arm robo h2"
                End If
                If GameInputObject.IsL = True Then
                    ClickedItem = "factory arm robo v"
                End If
                If GameInputObject.IsX = True Then
                    ClickedItem = "factory arm robo v2"
                End If
                If GameInputObject.IsC = True Then
                    ClickedItem = "factory fusion machine"
                End If
                If GameInputObject.IsI = True Then
                    ClickedItem = "teleport gate"
                End If

            ElseIf GamePage.ToLower = "gates and switches" Then
                StatusSurface.DrawText(150, 0, "1: next page")
                StatusSurface.DrawText(150, 12, "2: on/off button")
                StatusSurface.DrawText(150, 24, "3: gate")
                StatusSurface.DrawText(150, 36, "4: Teleport")
                StatusSurface.DrawText(150, 48, "5: push button")
                StatusSurface.DrawText(150, 60, "6: gate 2")
                StatusSurface.DrawText(300, 0, "7: arrow button")
                StatusSurface.DrawText(300, 12, "8: arrow source")
                StatusSurface.DrawText(300, 24, "9: factory gate")
                StatusSurface.DrawText(300, 36, "0: factory switch")
                StatusSurface.DrawText(300, 48, "A: factory gate 2")
                StatusSurface.DrawText(300, 60, "S: factory switch 2")

                If GameInputObject.Is1 = True Then
                    ClickedItem = "next page"
                End If
                If GameInputObject.Is2 = True Then
                    ClickedItem = "on/off button"
                End If
                If GameInputObject.Is3 = True Then
                    ClickedItem = "gate"
                End If
                If GameInputObject.Is4 = True Then
                    ClickedItem = "teleport"
                End If
                If GameInputObject.Is5 = True Then
                    ClickedItem = "push button"
                End If
                If GameInputObject.Is6 = True Then
                    ClickedItem = "gate 2"
                End If
                If GameInputObject.Is7 = True Then
                    ClickedItem = "arrow button"
                End If
                If GameInputObject.Is8 = True Then
                    ClickedItem = "arrow source"
                End If
                If GameInputObject.Is9 = True Then
                    ClickedItem = "factory gate"
                End If
                If GameInputObject.Is0 = True Then
                    ClickedItem = "factory switch"
                End If
                If GameInputObject.IsA = True Then
                    ClickedItem = "gate 4"
                End If
                If GameInputObject.IsS = True Then
                    ClickedItem = "push button 2"
                End If
            End If

            ' A real selection is remembered; an empty one leaves the previous choice in place.
            If ClickedItem <> "" Then
                LastSelectedObject = ClickedItem
            End If

            ' Space is read straight from the engine's key array and repeats the remembered item
            ' on every frame it is held.
            If AgateLib.InputLib.Keyboard.Keys(AgateLib.InputLib.KeyCode.Space) = True Then
                ClickedItem = LastSelectedObject
            End If
            ' Z always selects the empty block, as an eraser, on any page.
            If GameInputObject.IsZ = True Then
                ClickedItem = "empty block"
            End If

            ' Items that open a dialog, change the page or handle files clear the key states, so
            ' the same keypress does not fire them again next frame.
            If ClickedItem = "save map" Or ClickedItem = "information bubble" Or ClickedItem = "action bubble" Or ClickedItem = "load map" Or ClickedItem = "on/off button" Or ClickedItem = "gate" Or ClickedItem = "next page" Or ClickedItem = "teleport" Or ClickedItem = "push button" Or ClickedItem = "gate 2" Or ClickedItem = "arrow button" Or ClickedItem = "arrow source" Or ClickedItem = "robot generator" Or ClickedItem = "alarm trigger" Or ClickedItem = "factory gate" Or ClickedItem = "factory switch" Or ClickedItem = "push button 2" Or ClickedItem = "gate 4" Then
                GameInputObject.ResetAllKeyboardKeyState()
            End If
            'Page handler
            If ClickedItem = "next page" Then
                ' Pages cycle in a fixed ring: player, weapons and items, platforms, enemies,
                ' factory tiles, other, other 2, gates and switches, and back to player.
                If GamePage.ToLower = "player page" Then
                    GamePage = "Weapons and Items"
                ElseIf GamePage.ToLower = "weapons and items" Then
                    GamePage = "Platforms"
                ElseIf GamePage.ToLower = "platforms" Then
                    GamePage = "enemies"
                ElseIf GamePage.ToLower = "enemies" Then
                    GamePage = "Factory Tiles"
                ElseIf GamePage.ToLower = "factory tiles" Then
                    GamePage = "Other"
                ElseIf GamePage.ToLower = "other" Then
                    GamePage = "Other 2"
                ElseIf GamePage.ToLower = "other 2" Then
                    GamePage = "Gates and Switches"
                ElseIf GamePage.ToLower = "gates and switches" Then
                    GamePage = "Player Page"
                End If
            End If

            ' Only the empty block sets this flag, which also removes characters, creatures and
            ' boxes under the cursor.
            Dim ISHandledByEditor As Boolean
            ISHandledByEditor = False
            Dim RowNum As Long
            Dim ColNum As Long
            ' RowNum is the horizontal tile index from EyeX and ColNum the vertical one: cursor
            ' (100, 50) gives GameMap(6, 3).
            RowNum = GameDisplayObject.EyeX \ 16
            ColNum = GameDisplayObject.EyeY \ 16

            ' Every tile item below writes its block type into the one grid cell under the cursor,
            ' replacing whatever was there.
            If ClickedItem = "teleport gate" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.TeleportGate

            End If
            If ClickedItem = "factory arm head h" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.ArmRoboHead

            End If
            If ClickedItem = "factory arm head h2" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.ArmRoboHead2

            End If
            If ClickedItem = "factory arm head v" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.ArmRoboHeadV

            End If
            If ClickedItem = "factory arm head v2" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.ArmRoboHeadV2

            End If

            If ClickedItem = "factory arm body h" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.ArmRoboBody

            End If
            If ClickedItem = "factory arm body h2" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.ArmRoboBody2

            End If
            If ClickedItem = "factory arm body v" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.ArmRoboBodyV

            End If
            If ClickedItem = "factory arm body v2" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.ArmRoboBodyV2

            End If
            If ClickedItem = "factory arm wheel h" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.ArmRoboWheel

            End If
            If ClickedItem = "factory arm wheel h2" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.ArmRoboWheel2

            End If
            If ClickedItem = "factory arm wheel v" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.ArmRoboWheelV

            End If
            If ClickedItem = "factory arm wheel v2" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.ArmRoboWheelV2

            End If

            If ClickedItem = "factory arm robo h" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.ArmRobo

            End If
            If ClickedItem = "factory arm robo h2" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.ArmRobo2

            End If
            If ClickedItem = "factory arm robo v" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.ArmRoboV

            End If
            If ClickedItem = "factory arm robo v2" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.ArmRoboV2

            End If
            If ClickedItem = "factory fusion machine" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.FusionMachine

            End If
            If ClickedItem = "factory brick" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.FactoryBrick

            End If
            If ClickedItem = "factory arm v" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.FactoryArmV

            End If
            If ClickedItem = "factory arm v2" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.FactoryArmV2

            End If
            If ClickedItem = "factory arm h" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.FactoryArmH

            End If
            If ClickedItem = "factory arm h2" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.FactoryArmH2

            End If

            If ClickedItem = "wheel" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.Wheel32x32

            End If

            If ClickedItem = "weak brick" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.BreakableBrick

            End If
            If ClickedItem = "door 6x6-2" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.GrayDoor_2

            End If
            If ClickedItem = "window 6x6-2" Then
                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.Window6x6_2

            End If
            If ClickedItem = "brick 6x6-2" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.Brick6x6_2

            End If
            If ClickedItem = "brick 6x6-3" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.Brick6x6_3

            End If
            If ClickedItem = "small brick-1" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.SmallBackgroundBrick_1

            End If
            If ClickedItem = "small brick-2" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.SmallBackgroundBrick_2

            End If
            If ClickedItem = "small brick-3" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.SmallBackgroundBrick_3

            End If
            If ClickedItem = "Window 6x6 transperent" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.Window6x6Transperent
            End If

            If ClickedItem = "gray door" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.GrayDoor

            End If
            If ClickedItem = "Window 6x6" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.Window6x6

            End If
            If ClickedItem = "Brick 6x6" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.Brick6x6

            End If
            If ClickedItem = "Street Lamp" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.StreetLamp

            End If
            ' Writing the empty block clears the tile and marks the cell so the objects on it are
            ' also removed further down.
            If ClickedItem = "empty block" Then
                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.EmptyBlock
                ISHandledByEditor = True
            End If
            If ClickedItem = "brick block" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.BrickBlock

            End If
            If ClickedItem = "grass block" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.GrassBlock

            End If
            If ClickedItem = "water block" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.WaterBlock

            End If
            If ClickedItem = "rocks block" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.RocksBlock

            End If
            If ClickedItem = "background grass" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.Grass

            End If

            If ClickedItem = "background leaves" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.leaves

            End If


            If ClickedItem = "tree trunk" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.TreeTrank

            End If
            If ClickedItem = "small tree" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.FullTree

            End If
            If ClickedItem = "large tree" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.FullTree2

            End If
            If ClickedItem = "tree branches" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.TreeBranches

            End If
            If ClickedItem = "broken space ship" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.BrokenSpaceShip

            End If
            If ClickedItem = "hut" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.Hut

            End If
            If ClickedItem = "space ship" Then

                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.SpaceShip

            End If
            ' Each prompt offers 3 as its default; an empty or non-numeric answer goes on to the
            ' conversion below.
            If ClickedItem = "gen. random map" Then
                Dim Trees As String
                Dim Rocks As String
                Dim Waters As String
                Rocks = InputBox("Enter the number of rock layers", "Rock layers", 3)
                Trees = InputBox("Enter the number of trees", "Trees", 3)

                Waters = InputBox("Enter the number of water ponds", "Water", 3)

                ' The random map keeps the current grid size; the answers are passed as strings
                ' and converted where the method's parameters need it.
                GameMapObject.CreateRandomMap(GameMapObject.GameMap.GetLength(0), GameMapObject.GameMap.GetLength(1), Rocks, Trees, Waters)
                ' Key states are cleared after the dialogs, so the key that opened them does not
                ' build a second map.
                GameInputObject.ResetAllKeyboardKeyState()
            End If

            'Does the user want to save the map?
            If ClickedItem = "save map" Then
                ' Saving is allowed only when at least one character has been placed, since the
                ' save stores both character positions along with the creatures and boxes.
                If GameCreaturesObject.UserCharacter1.IsRendered = True Or GameCreaturesObject.UserCharacter2.IsRendered = True Then
                    Dim SaveDialog As SaveFileDialog
                    SaveDialog = New SaveFileDialog
                    SaveDialog.Filter = "*.map|*.map"
                    If SaveDialog.ShowDialog = DialogResult.OK Then
                        GameMapObject.SaveMap(SaveDialog.FileName, GameCreaturesObject.UserCharacter1, GameCreaturesObject.UserCharacter2, GameCreaturesObject.AllCreatureList, GameCreaturesObject.BoxList)
                    End If
                End If
            End If


            If ClickedItem = "load map" Then

                Dim LoadDialog As OpenFileDialog
                LoadDialog = New OpenFileDialog
                LoadDialog.Filter = "*.map|*.map"
                If LoadDialog.ShowDialog = DialogResult.OK Then
                    ' The map is loaded with the same False flag the welcome screen uses for its
                    ' opening map.
                    GameMapObject.LoadMap(LoadDialog.FileName, False)
                    ' The editor draws both characters, so one the map lacks comes back unplaced,
                    ' and neither blinks.
                    If GameCreaturesObject.UserCharacter1 Is Nothing Then GameCreaturesObject.UserCharacter1 = New Hero With {.IsRendered = False}
                    If GameCreaturesObject.UserCharacter2 Is Nothing Then GameCreaturesObject.UserCharacter2 = New Heroine With {.IsRendered = False}
                    GameCreaturesObject.UserCharacter1.Unaffected = 0
                    GameCreaturesObject.UserCharacter2.Unaffected = 0
                End If

            End If


            'Yield cpu cycles to other applications... otherwise the application will hock the CPU
            System.Threading.Thread.Sleep(10)

            ' Erasing removes objects anchored at the cursor's tile: each placed object sits 8
            ' pixels right of the cursor and 16 or 32 pixels below it.
            If ISHandledByEditor = True Then
                ' A character removed this way is hidden and sent to (0, 0) rather than deleted,
                ' so it can be placed again later.
                If (GameCreaturesObject.UserCharacter1.MapX = GameDisplayObject.EyeX + 8 And GameCreaturesObject.UserCharacter1.MapY = GameDisplayObject.EyeY + 16) Or (GameCreaturesObject.UserCharacter1.MapX = GameDisplayObject.EyeX + 8 And GameCreaturesObject.UserCharacter1.MapY = GameDisplayObject.EyeY + 32) Then
                    GameCreaturesObject.UserCharacter1.IsRendered = False
                    GameCreaturesObject.UserCharacter1.MapX = 0
                    GameCreaturesObject.UserCharacter1.MapY = 0
                End If
                If (GameCreaturesObject.UserCharacter2.MapX = GameDisplayObject.EyeX + 8 And GameCreaturesObject.UserCharacter2.MapY = GameDisplayObject.EyeY + 16) Or (GameCreaturesObject.UserCharacter2.MapX = GameDisplayObject.EyeX + 8 And GameCreaturesObject.UserCharacter2.MapY = GameDisplayObject.EyeY + 32) Then
                    GameCreaturesObject.UserCharacter2.IsRendered = False
                    GameCreaturesObject.UserCharacter2.MapX = 0
                    GameCreaturesObject.UserCharacter2.MapY = 0
                End If
                Dim TickCounter As Integer
                ' Creatures and boxes at either anchor are deleted from their lists, walking
                ' backward so RemoveAt does not skip the next entry.
                For TickCounter = GameCreaturesObject.AllCreatureList.Count - 1 To 0 Step -1
                    If (GameCreaturesObject.AllCreatureList(TickCounter).MapX = GameDisplayObject.EyeX + 8 And GameCreaturesObject.AllCreatureList(TickCounter).MapY = GameDisplayObject.EyeY + 16) Or (GameCreaturesObject.AllCreatureList(TickCounter).MapX = GameDisplayObject.EyeX + 8 And GameCreaturesObject.AllCreatureList(TickCounter).MapY = GameDisplayObject.EyeY + 32) Then
                        GameCreaturesObject.AllCreatureList.RemoveAt(TickCounter)
                    End If
                Next

                For TickCounter = GameCreaturesObject.BoxList.Count - 1 To 0 Step -1
                    If (GameCreaturesObject.BoxList(TickCounter).MapX = GameDisplayObject.EyeX + 8 And GameCreaturesObject.BoxList(TickCounter).MapY = GameDisplayObject.EyeY + 16) Or (GameCreaturesObject.BoxList(TickCounter).MapX = GameDisplayObject.EyeX + 8 And GameCreaturesObject.BoxList(TickCounter).MapY = GameDisplayObject.EyeY + 32) Then
                        GameCreaturesObject.BoxList.RemoveAt(TickCounter)
                    End If
                Next


            End If

            ' The pointer is drawn at the cursor's position relative to the visible map area, plus
            ' that area's shift on the screen.
            Pointer.Draw(GameDisplayObject.EyeX - GameMapObject.ViewX1 + GameMapObject.ViewXShift, GameDisplayObject.EyeY - GameMapObject.ViewY1 + GameMapObject.ViewYShift)
            '*** Stop rendering graphics to display ***
            AgateLib.DisplayLib.Display.EndFrame()
            AgateLib.Core.KeepAlive()
            ' ESC disposes the engine setup and ends the whole program, not only the editor.
            If GameInputObject.IsESC = True Then
                Setup.Dispose()

                End
            End If
            ' MapChanged marks a frame in which the cursor moved or something was placed; it
            ' resets the arrow hold counter at the end of the frame.
            Dim MapChanged As Boolean
            Dim KeyRepeatNum As Integer
            MapChanged = False
            KeyRepeatNum = 1
            ' Holding Control moves the cursor 100 tiles per step: 16 * 100 = 1600 pixels instead
            ' of 16.
            If GameInputObject.IsControl = True Then
                KeyRepeatNum = 100
            End If
            ' A new direction moves one step at once; the same arrow on later frames counts frames
            ' and moves again each frame after 50 of them.
            If GameInputObject.IsUp Then
                MapChanged = True
                GameInputObject.ResetAllKeyboardKeyState()
                ' 38, 40, 39 and 37 are the values this code stores for up, down, right and left,
                ' so switching arrows restarts the count.
                If LastKey = 38 Then
                    LastKeyTimeStamp += 1
                    If LastKeyTimeStamp > 50 Then
                        GameDisplayObject.EyeY -= 16 * KeyRepeatNum
                    End If
                Else
                    LastKey = 38
                    LastKeyTimeStamp = 0
                    GameDisplayObject.EyeY -= 16 * KeyRepeatNum
                End If
            End If
            If GameInputObject.IsDown Then
                MapChanged = True
                GameInputObject.ResetAllKeyboardKeyState()
                If LastKey = 40 Then
                    LastKeyTimeStamp += 1
                    If LastKeyTimeStamp > 50 Then
                        GameDisplayObject.EyeY += 16 * KeyRepeatNum
                    End If
                Else
                    LastKey = 40
                    LastKeyTimeStamp = 0
                    GameDisplayObject.EyeY += 16 * KeyRepeatNum
                End If
            End If

            If GameInputObject.IsRight Then
                MapChanged = True
                GameInputObject.ResetAllKeyboardKeyState()
                If LastKey = 39 Then
                    LastKeyTimeStamp += 1
                    If LastKeyTimeStamp > 50 Then
                        GameDisplayObject.EyeX += 16 * KeyRepeatNum
                    End If
                Else
                    LastKey = 39

                    LastKeyTimeStamp = 0
                    GameDisplayObject.EyeX += 16 * KeyRepeatNum
                End If
            End If
            If GameInputObject.IsLeft Then
                MapChanged = True
                GameInputObject.ResetAllKeyboardKeyState()
                If LastKey = 37 Then
                    LastKeyTimeStamp += 1
                    If LastKeyTimeStamp > 50 Then
                        GameDisplayObject.EyeX -= 16 * KeyRepeatNum
                    End If
                Else
                    LastKey = 37
                    LastKeyTimeStamp = 0
                    GameDisplayObject.EyeX -= 16 * KeyRepeatNum
                End If
            End If

            ' Characters are placed 8 pixels right of and 32 below the cursor, which puts their
            ' reference point at the tile's horizontal middle, one tile down.
            If ClickedItem = "set player location" Then
                MapChanged = True
                GameCreaturesObject.UserCharacter1.MapX = GameDisplayObject.EyeX + 8
                GameCreaturesObject.UserCharacter1.MapY = GameDisplayObject.EyeY + 32
                GameCreaturesObject.UserCharacter1.IsRendered = True
            End If

            If ClickedItem = "set player2 location" Then
                MapChanged = True
                GameCreaturesObject.UserCharacter2.MapX = GameDisplayObject.EyeX + 8
                GameCreaturesObject.UserCharacter2.MapY = GameDisplayObject.EyeY + 32
                GameCreaturesObject.UserCharacter2.IsRendered = True
            End If

            ' This enemy is anchored 16 pixels down instead of 32, and is the only placed creature
            ' that also clears the map tile under it.
            If ClickedItem = "stupid enemy" Then
                MapChanged = True
                Dim NewCreature As StupidEnemy
                NewCreature = New StupidEnemy
                NewCreature.MapX = GameDisplayObject.EyeX + 8
                NewCreature.MapY = GameDisplayObject.EyeY + 16
                GameMapObject.GameMap(RowNum, ColNum) = MapBlockType.EmptyBlock
                ' Anything already at this anchor is removed first, so repeated placement on one
                ' spot replaces the object rather than stacking copies.
                GameCreaturesObject.RemoveObjectsAtLocationXY(NewCreature.MapX, NewCreature.MapY)
                GameCreaturesObject.AllCreatureList.Add(NewCreature)
            End If

            ' The spider also uses the 16-pixel anchor, which the eraser matches as well.
            If ClickedItem = "spider enemy" Then
                MapChanged = True
                Dim NewCreature As SpiderEnemy
                NewCreature = New SpiderEnemy
                NewCreature.MapX = GameDisplayObject.EyeX + 8
                NewCreature.MapY = GameDisplayObject.EyeY + 16
                GameCreaturesObject.RemoveObjectsAtLocationXY(NewCreature.MapX, NewCreature.MapY)
                GameCreaturesObject.AllCreatureList.Add(NewCreature)
            End If

            ' The remaining enemies and objects use the 32-pixel anchor, the same one as the
            ' characters.
            If ClickedItem = "wolfman enemy" Then
                MapChanged = True
                Dim NewCreature As WolfmanEnemy
                NewCreature = New WolfmanEnemy
                NewCreature.MapX = GameDisplayObject.EyeX + 8
                NewCreature.MapY = GameDisplayObject.EyeY + 32
                GameCreaturesObject.RemoveObjectsAtLocationXY(NewCreature.MapX, NewCreature.MapY)
                GameCreaturesObject.AllCreatureList.Add(NewCreature)
            End If

            If ClickedItem = "flying robot enemy" Then
                MapChanged = True
                Dim NewCreature As FlyingRobotEnemy
                NewCreature = New FlyingRobotEnemy
                NewCreature.MapX = GameDisplayObject.EyeX + 8
                NewCreature.MapY = GameDisplayObject.EyeY + 32
                GameCreaturesObject.RemoveObjectsAtLocationXY(NewCreature.MapX, NewCreature.MapY)
                GameCreaturesObject.AllCreatureList.Add(NewCreature)
            End If

            If ClickedItem = "F.R.2" Then
                MapChanged = True
                Dim NewCreature As FlyingRobot2Enemy
                NewCreature = New FlyingRobot2Enemy
                NewCreature.MapX = GameDisplayObject.EyeX + 8
                NewCreature.MapY = GameDisplayObject.EyeY + 32
                GameCreaturesObject.RemoveObjectsAtLocationXY(NewCreature.MapX, NewCreature.MapY)
                GameCreaturesObject.AllCreatureList.Add(NewCreature)
            End If
            If ClickedItem = "F.R.3" Then
                MapChanged = True
                Dim NewCreature As FlyingRobot3Enemy
                NewCreature = New FlyingRobot3Enemy
                NewCreature.MapX = GameDisplayObject.EyeX + 8
                NewCreature.MapY = GameDisplayObject.EyeY + 32
                GameCreaturesObject.RemoveObjectsAtLocationXY(NewCreature.MapX, NewCreature.MapY)
                GameCreaturesObject.AllCreatureList.Add(NewCreature)
            End If
            If ClickedItem = "electric" Then
                MapChanged = True
                Dim NewCreature As ElectricityEnemy
                NewCreature = New ElectricityEnemy
                NewCreature.MapX = GameDisplayObject.EyeX + 8
                NewCreature.MapY = GameDisplayObject.EyeY + 32
                GameCreaturesObject.RemoveObjectsAtLocationXY(NewCreature.MapX, NewCreature.MapY)
                GameCreaturesObject.AllCreatureList.Add(NewCreature)
            End If
            If ClickedItem = "presistant enemy" Then
                MapChanged = True
                Dim NewCreature As PresistantEnemy
                NewCreature = New PresistantEnemy
                NewCreature.MapX = GameDisplayObject.EyeX + 8
                NewCreature.MapY = GameDisplayObject.EyeY + 32
                GameCreaturesObject.RemoveObjectsAtLocationXY(NewCreature.MapX, NewCreature.MapY)
                GameCreaturesObject.AllCreatureList.Add(NewCreature)
            End If
            If ClickedItem = "monkey enemy" Then
                MapChanged = True
                Dim NewCreature As MonkeyEnemy
                NewCreature = New MonkeyEnemy
                NewCreature.MapX = GameDisplayObject.EyeX + 8
                NewCreature.MapY = GameDisplayObject.EyeY + 32
                GameCreaturesObject.RemoveObjectsAtLocationXY(NewCreature.MapX, NewCreature.MapY)
                GameCreaturesObject.AllCreatureList.Add(NewCreature)
            End If

            If ClickedItem = "bat enemy" Then
                MapChanged = True
                Dim NewCreature As BatEnemy
                NewCreature = New BatEnemy
                NewCreature.MapX = GameDisplayObject.EyeX + 8
                NewCreature.MapY = GameDisplayObject.EyeY + 32
                GameCreaturesObject.RemoveObjectsAtLocationXY(NewCreature.MapX, NewCreature.MapY)
                GameCreaturesObject.AllCreatureList.Add(NewCreature)
            End If

            If ClickedItem = "robot enemy" Then
                MapChanged = True
                Dim NewCreature As RobotEnemy
                NewCreature = New RobotEnemy
                NewCreature.MapX = GameDisplayObject.EyeX + 8
                NewCreature.MapY = GameDisplayObject.EyeY + 32
                GameCreaturesObject.RemoveObjectsAtLocationXY(NewCreature.MapX, NewCreature.MapY)
                GameCreaturesObject.AllCreatureList.Add(NewCreature)
            End If

            If ClickedItem = "robot 2 enemy" Then
                MapChanged = True
                Dim NewCreature As Robot2Enemy
                NewCreature = New Robot2Enemy
                NewCreature.MapX = GameDisplayObject.EyeX + 8
                NewCreature.MapY = GameDisplayObject.EyeY + 32
                GameCreaturesObject.RemoveObjectsAtLocationXY(NewCreature.MapX, NewCreature.MapY)
                GameCreaturesObject.AllCreatureList.Add(NewCreature)
            End If

            If ClickedItem = "robot 3 enemy" Then
                MapChanged = True
                Dim NewCreature As Robot3Enemy
                NewCreature = New Robot3Enemy
                NewCreature.MapX = GameDisplayObject.EyeX + 8
                NewCreature.MapY = GameDisplayObject.EyeY + 32
                GameCreaturesObject.RemoveObjectsAtLocationXY(NewCreature.MapX, NewCreature.MapY)
                GameCreaturesObject.AllCreatureList.Add(NewCreature)
            End If
            If ClickedItem = "smoke" Then
                MapChanged = True
                Dim NewCreature As Smoke
                NewCreature = New Smoke
                NewCreature.MapX = GameDisplayObject.EyeX + 8
                NewCreature.MapY = GameDisplayObject.EyeY + 32
                GameCreaturesObject.RemoveObjectsAtLocationXY(NewCreature.MapX, NewCreature.MapY)
                GameCreaturesObject.AllCreatureList.Add(NewCreature)
            End If
            If ClickedItem = "hovercraft" Then
                MapChanged = True
                Dim NewCreature As HoverCraft
                NewCreature = New HoverCraft
                NewCreature.MapX = GameDisplayObject.EyeX + 8
                NewCreature.MapY = GameDisplayObject.EyeY + 32
                GameCreaturesObject.RemoveObjectsAtLocationXY(NewCreature.MapX, NewCreature.MapY)
                GameCreaturesObject.AllCreatureList.Add(NewCreature)
            End If

            ' The text is read from a dialog, with Windows line endings turned into line feeds;
            ' canceling or leaving it empty places nothing.
            If ClickedItem = "information bubble" Then
                MapChanged = True
                Dim Text As String
                Dim TextForm As TextReadWindow
                TextForm = New TextReadWindow
                If TextForm.ShowDialog = DialogResult.Cancel Then
                    Text = ""
                Else

                    Text = TextForm.TextBox1.Text
                    Text = Text.Replace(vbCrLf, vbLf)
                End If
                If Text <> "" Then
                    Dim Information As Info
                    Information = New Info
                    Information.Message = Text
                    Information.MapX = GameDisplayObject.EyeX + 8
                    Information.MapY = GameDisplayObject.EyeY + 32
                    GameCreaturesObject.RemoveObjectsAtLocationXY(Information.MapX, Information.MapY)
                    GameCreaturesObject.AllCreatureList.Add(Information)
                End If
            End If

            ' The same dialog is shown twice: the first answer names the source, and the second,
            ' read from the same text box, sets its direction.
            If ClickedItem = "arrow source" Then
                MapChanged = True
                Dim Text As String
                Dim TextForm As TextReadWindow
                TextForm = New TextReadWindow
                If TextForm.ShowDialog = DialogResult.Cancel Then
                    Text = ""
                Else

                    Text = TextForm.TextBox1.Text
                    Text = Text.Replace(vbCrLf, vbLf)
                End If

                If Text <> "" Then

                    Dim Creature As ArrowSource
                    Creature = Nothing
                    If TextForm.ShowDialog <> DialogResult.Cancel Then
                        ' Only "r", "right", "l", "left", "u", "up", "d" and "down" are accepted,
                        ' matched exactly and case-sensitively; any other answer places nothing.
                        If TextForm.TextBox1.Text = "r" Or TextForm.TextBox1.Text = "right" Then
                            Creature = New ArrowSource(ArrowSource.ArrowSourceType.ArrowSourceRight)
                        End If
                        If TextForm.TextBox1.Text = "l" Or TextForm.TextBox1.Text = "left" Then
                            Creature = New ArrowSource(ArrowSource.ArrowSourceType.ArrowSourceLeft)
                        End If
                        If TextForm.TextBox1.Text = "u" Or TextForm.TextBox1.Text = "up" Then
                            Creature = New ArrowSource(ArrowSource.ArrowSourceType.ArrowSourceUp)
                        End If
                        If TextForm.TextBox1.Text = "d" Or TextForm.TextBox1.Text = "down" Then
                            Creature = New ArrowSource(ArrowSource.ArrowSourceType.ArrowSourceDown)
                        End If
                    End If
                    If Not Creature Is Nothing Then
                        Creature.ObjectName = Text
                        Creature.MapX = GameDisplayObject.EyeX + 8
                        Creature.MapY = GameDisplayObject.EyeY + 32
                        GameCreaturesObject.RemoveObjectsAtLocationXY(Creature.MapX, Creature.MapY)
                        GameCreaturesObject.AllCreatureList.Add(Creature)
                    End If
                End If
            End If


            ' The entered text is stored as the action type and returned from play when touched:
            ' "load" and a map name on the next line chains to that map.
            If ClickedItem = "action bubble" Then
                MapChanged = True
                Dim Text As String
                Dim TextForm As TextReadWindow
                TextForm = New TextReadWindow
                If TextForm.ShowDialog = DialogResult.Cancel Then
                    Text = ""
                Else

                    Text = TextForm.TextBox1.Text
                    Text = Text.Replace(vbCrLf, vbLf)
                End If

                If Text <> "" Then
                    Dim Information As Action
                    Information = New Action
                    Information.ActionType = Text
                    Information.MapX = GameDisplayObject.EyeX + 8
                    Information.MapY = GameDisplayObject.EyeY + 32
                    GameCreaturesObject.RemoveObjectsAtLocationXY(Information.MapX, Information.MapY)
                    GameCreaturesObject.AllCreatureList.Add(Information)
                End If
            End If

            ' The text names the gates the button drives, matched against each gate's ObjectName
            ' during play.
            If ClickedItem = "on/off button" Then
                MapChanged = True
                Dim Text As String
                Dim TextForm As TextReadWindow
                TextForm = New TextReadWindow
                If TextForm.ShowDialog = DialogResult.Cancel Then
                    Text = ""
                Else

                    Text = TextForm.TextBox1.Text
                    Text = Text.Replace(vbCrLf, vbLf)
                End If

                If Text <> "" Then
                    Dim Creature As OnOffButton
                    Creature = New OnOffButton
                    Creature.ObjectToAffact = Text
                    Creature.MapX = GameDisplayObject.EyeX + 8
                    Creature.MapY = GameDisplayObject.EyeY + 32
                    GameCreaturesObject.RemoveObjectsAtLocationXY(Creature.MapX, Creature.MapY)
                    GameCreaturesObject.AllCreatureList.Add(Creature)
                End If
            End If


            ' A factory switch is linked by name in the same way, but to factory gates.
            If ClickedItem = "factory switch" Then
                MapChanged = True
                Dim Text As String
                Dim TextForm As TextReadWindow
                TextForm = New TextReadWindow
                If TextForm.ShowDialog = DialogResult.Cancel Then
                    Text = ""
                Else

                    Text = TextForm.TextBox1.Text
                    Text = Text.Replace(vbCrLf, vbLf)
                End If

                If Text <> "" Then
                    Dim Creature As OnOffButton2
                    Creature = New OnOffButton2
                    Creature.ObjectToAffact = Text
                    Creature.MapX = GameDisplayObject.EyeX + 8
                    Creature.MapY = GameDisplayObject.EyeY + 32
                    GameCreaturesObject.RemoveObjectsAtLocationXY(Creature.MapX, Creature.MapY)
                    GameCreaturesObject.AllCreatureList.Add(Creature)
                End If
            End If

            ' An alarm trigger stores a name in the same field the buttons use for their targets.
            If ClickedItem = "alarm trigger" Then
                MapChanged = True
                Dim Text As String
                Dim TextForm As TextReadWindow
                TextForm = New TextReadWindow
                If TextForm.ShowDialog = DialogResult.Cancel Then
                    Text = ""
                Else

                    Text = TextForm.TextBox1.Text
                    Text = Text.Replace(vbCrLf, vbLf)
                End If

                If Text <> "" Then
                    Dim Creature As AlarmTrigger
                    Creature = New AlarmTrigger
                    Creature.ObjectToAffact = Text
                    Creature.MapX = GameDisplayObject.EyeX + 8
                    Creature.MapY = GameDisplayObject.EyeY + 32
                    GameCreaturesObject.RemoveObjectsAtLocationXY(Creature.MapX, Creature.MapY)
                    GameCreaturesObject.AllCreatureList.Add(Creature)
                End If
            End If


            ' The push button stores the name of the gates it should open while pressed.
            If ClickedItem = "push button" Then
                MapChanged = True
                Dim Text As String
                Dim TextForm As TextReadWindow
                TextForm = New TextReadWindow
                If TextForm.ShowDialog = DialogResult.Cancel Then
                    Text = ""
                Else

                    Text = TextForm.TextBox1.Text
                    Text = Text.Replace(vbCrLf, vbLf)
                End If

                If Text <> "" Then
                    Dim Creature As PushButton
                    Creature = New PushButton
                    Creature.ObjectToAffact = Text
                    Creature.MapX = GameDisplayObject.EyeX + 8
                    Creature.MapY = GameDisplayObject.EyeY + 32
                    GameCreaturesObject.RemoveObjectsAtLocationXY(Creature.MapX, Creature.MapY)
                    GameCreaturesObject.AllCreatureList.Add(Creature)
                End If
            End If


            ' The second push button type is linked by name in the same way.
            If ClickedItem = "push button 2" Then
                MapChanged = True
                Dim Text As String
                Dim TextForm As TextReadWindow
                TextForm = New TextReadWindow
                If TextForm.ShowDialog = DialogResult.Cancel Then
                    Text = ""
                Else

                    Text = TextForm.TextBox1.Text
                    Text = Text.Replace(vbCrLf, vbLf)
                End If

                If Text <> "" Then
                    Dim Creature As PushButton2
                    Creature = New PushButton2
                    Creature.ObjectToAffact = Text
                    Creature.MapX = GameDisplayObject.EyeX + 8
                    Creature.MapY = GameDisplayObject.EyeY + 32
                    GameCreaturesObject.RemoveObjectsAtLocationXY(Creature.MapX, Creature.MapY)
                    GameCreaturesObject.AllCreatureList.Add(Creature)
                End If
            End If
            ' The arrow button stores a name in the same target field.
            If ClickedItem = "arrow button" Then
                MapChanged = True
                Dim Text As String
                Dim TextForm As TextReadWindow
                TextForm = New TextReadWindow
                If TextForm.ShowDialog = DialogResult.Cancel Then
                    Text = ""
                Else
                    Text = TextForm.TextBox1.Text
                    Text = Text.Replace(vbCrLf, vbLf)
                End If

                If Text <> "" Then
                    Dim Creature As ArrowButton
                    Creature = New ArrowButton
                    Creature.ObjectToAffact = Text
                    Creature.MapX = GameDisplayObject.EyeX + 8
                    Creature.MapY = GameDisplayObject.EyeY + 32
                    GameCreaturesObject.RemoveObjectsAtLocationXY(Creature.MapX, Creature.MapY)
                    GameCreaturesObject.AllCreatureList.Add(Creature)
                End If
            End If


            ' Two answers are needed, the generator's name and then the robot name; canceling
            ' either places nothing.
            If ClickedItem = "robot generator" Then
                MapChanged = True
                Dim Text As String
                Dim TextForm As TextReadWindow
                TextForm = New TextReadWindow
                Text = ""
                Dim Text2 As String
                Text2 = ""
                If TextForm.ShowDialog = DialogResult.Cancel Then
                    Text = ""
                Else

                    Text = TextForm.TextBox1.Text
                    Text = Text.Replace(vbCrLf, vbLf)
                End If

                If Text <> "" Then
                    If TextForm.ShowDialog = DialogResult.Cancel Then
                        Text2 = ""
                    Else

                        Text2 = TextForm.TextBox1.Text
                        Text2 = Text2.Replace(vbCrLf, vbLf)
                    End If
                End If

                If Text <> "" And Text2 <> "" Then
                    Dim Creature As RobotGenerator
                    Creature = New RobotGenerator
                    Creature.ObjectName = Text
                    Creature.RobotName = Text2
                    Creature.MapX = GameDisplayObject.EyeX + 8
                    Creature.MapY = GameDisplayObject.EyeY + 32
                    GameCreaturesObject.RemoveObjectsAtLocationXY(Creature.MapX, Creature.MapY)
                    GameCreaturesObject.AllCreatureList.Add(Creature)
                End If
            End If


            ' The text becomes the gate's ObjectName, the name buttons look for when switching
            ' gates.
            If ClickedItem = "gate" Then
                MapChanged = True
                Dim Text As String
                Dim TextForm As TextReadWindow
                TextForm = New TextReadWindow
                If TextForm.ShowDialog = DialogResult.Cancel Then
                    Text = ""
                Else

                    Text = TextForm.TextBox1.Text
                    Text = Text.Replace(vbCrLf, vbLf)
                End If

                If Text <> "" Then
                    Dim Creature As Gate
                    Creature = New Gate
                    Creature.ObjectName = Text
                    Creature.MapX = GameDisplayObject.EyeX + 8
                    Creature.MapY = GameDisplayObject.EyeY + 32
                    GameCreaturesObject.RemoveObjectsAtLocationXY(Creature.MapX, Creature.MapY)
                    GameCreaturesObject.AllCreatureList.Add(Creature)
                End If
            End If

            ' The second gate type is named the same way.
            If ClickedItem = "gate 2" Then
                MapChanged = True
                Dim Text As String
                Dim TextForm As TextReadWindow
                TextForm = New TextReadWindow
                If TextForm.ShowDialog = DialogResult.Cancel Then
                    Text = ""
                Else

                    Text = TextForm.TextBox1.Text
                    Text = Text.Replace(vbCrLf, vbLf)
                End If

                If Text <> "" Then
                    Dim Creature As Gate2
                    Creature = New Gate2
                    Creature.ObjectName = Text
                    Creature.MapX = GameDisplayObject.EyeX + 8
                    Creature.MapY = GameDisplayObject.EyeY + 32
                    GameCreaturesObject.RemoveObjectsAtLocationXY(Creature.MapX, Creature.MapY)
                    GameCreaturesObject.AllCreatureList.Add(Creature)
                End If
            End If

            ' The fourth gate type is named the same way.
            If ClickedItem = "gate 4" Then
                MapChanged = True
                Dim Text As String
                Dim TextForm As TextReadWindow
                TextForm = New TextReadWindow
                If TextForm.ShowDialog = DialogResult.Cancel Then
                    Text = ""
                Else

                    Text = TextForm.TextBox1.Text
                    Text = Text.Replace(vbCrLf, vbLf)
                End If

                If Text <> "" Then
                    Dim Creature As Gate4
                    Creature = New Gate4
                    Creature.ObjectName = Text
                    Creature.MapX = GameDisplayObject.EyeX + 8
                    Creature.MapY = GameDisplayObject.EyeY + 32
                    GameCreaturesObject.RemoveObjectsAtLocationXY(Creature.MapX, Creature.MapY)
                    GameCreaturesObject.AllCreatureList.Add(Creature)
                End If
            End If


            ' Factory gates are named the same way for factory switches.
            If ClickedItem = "factory gate" Then
                MapChanged = True
                Dim Text As String
                Dim TextForm As TextReadWindow
                TextForm = New TextReadWindow
                If TextForm.ShowDialog = DialogResult.Cancel Then
                    Text = ""
                Else

                    Text = TextForm.TextBox1.Text
                    Text = Text.Replace(vbCrLf, vbLf)
                End If

                If Text <> "" Then
                    Dim Creature As Gate3
                    Creature = New Gate3
                    Creature.ObjectName = Text
                    Creature.MapX = GameDisplayObject.EyeX + 8
                    Creature.MapY = GameDisplayObject.EyeY + 32
                    GameCreaturesObject.RemoveObjectsAtLocationXY(Creature.MapX, Creature.MapY)
                    GameCreaturesObject.AllCreatureList.Add(Creature)
                End If
            End If

            ' The first answer names this teleport and the second names the teleport it sends to;
            ' both must be non-empty.
            If ClickedItem = "teleport" Then
                MapChanged = True
                Dim Text As String
                Dim Text2 As String
                Dim TextForm As TextReadWindow
                TextForm = New TextReadWindow
                If TextForm.ShowDialog = DialogResult.Cancel Then
                    Text = ""
                Else

                    Text = TextForm.TextBox1.Text
                    Text = Text.Replace(vbCrLf, vbLf)
                End If
                If TextForm.ShowDialog = DialogResult.Cancel Then
                    Text2 = ""
                Else

                    Text2 = TextForm.TextBox1.Text
                    Text2 = Text2.Replace(vbCrLf, vbLf)
                End If

                If Text2 <> "" And Text <> "" Then
                    Dim Creature As Teleport
                    Creature = New Teleport
                    Creature.ObjectName = Text
                    Creature.TeleportTo = Text2
                    Creature.MapX = GameDisplayObject.EyeX + 8
                    Creature.MapY = GameDisplayObject.EyeY + 32
                    GameCreaturesObject.RemoveObjectsAtLocationXY(Creature.MapX, Creature.MapY)
                    GameCreaturesObject.AllCreatureList.Add(Creature)
                End If
            End If

            ' Boxes are placed at the 16-pixel anchor and go to the box list rather than the
            ' creature list.
            If ClickedItem = "health box" Then
                MapChanged = True
                Dim Box1 As Box
                Box1 = New Box(Box.BoxContent.Health, GameDisplayObject.EyeX + 8, GameDisplayObject.EyeY + 16)
                GameCreaturesObject.RemoveObjectsAtLocationXY(Box1.MapX, Box1.MapY)
                GameCreaturesObject.BoxList.Add(Box1)
            End If

            If ClickedItem = "gloves box" Then
                MapChanged = True
                Dim Box1 As Box
                Box1 = New Box(Box.BoxContent.Glove, GameDisplayObject.EyeX + 8, GameDisplayObject.EyeY + 16)
                GameCreaturesObject.RemoveObjectsAtLocationXY(Box1.MapX, Box1.MapY)
                GameCreaturesObject.BoxList.Add(Box1)
            End If

            If ClickedItem = "dynamite box" Then
                MapChanged = True
                Dim Box1 As Box
                Box1 = New Box(Box.BoxContent.Dynamite, GameDisplayObject.EyeX + 8, GameDisplayObject.EyeY + 16)
                GameCreaturesObject.RemoveObjectsAtLocationXY(Box1.MapX, Box1.MapY)
                GameCreaturesObject.BoxList.Add(Box1)
            End If
            If ClickedItem = "bouncing bomb box" Then
                MapChanged = True
                Dim Box1 As Box
                Box1 = New Box(Box.BoxContent.BounceingBomb, GameDisplayObject.EyeX + 8, GameDisplayObject.EyeY + 16)
                GameCreaturesObject.RemoveObjectsAtLocationXY(Box1.MapX, Box1.MapY)
                GameCreaturesObject.BoxList.Add(Box1)
            End If
            If ClickedItem = "shoe box" Then
                MapChanged = True
                Dim Box1 As Box
                Box1 = New Box(Box.BoxContent.Shoe, GameDisplayObject.EyeX + 8, GameDisplayObject.EyeY + 16)
                GameCreaturesObject.RemoveObjectsAtLocationXY(Box1.MapX, Box1.MapY)
                GameCreaturesObject.BoxList.Add(Box1)
            End If
            If ClickedItem = "axe box" Then
                MapChanged = True
                Dim Box1 As Box
                Box1 = New Box(Box.BoxContent.Axe, GameDisplayObject.EyeX + 8, GameDisplayObject.EyeY + 16)
                GameCreaturesObject.RemoveObjectsAtLocationXY(Box1.MapX, Box1.MapY)
                GameCreaturesObject.BoxList.Add(Box1)
            End If
            ' After any placement the arrow hold counter is reset, so the next arrow press moves
            ' at once.
            If MapChanged = True Then
                LastKey = 0
            End If

            'Keep the view inside the map
            If GameDisplayObject.EyeX < 0 Then
                GameDisplayObject.EyeX = 0
            End If
            ' The cursor is kept on the grid, so the next frame's index stays inside the map: a
            ' map 100 tiles wide stops the cursor at (100 - 1) * 16 = 1584, which is tile 99.
            If GameDisplayObject.EyeX >= (GameMapObject.GameMap.GetLength(0) - 1) * 16 Then
                GameDisplayObject.EyeX = (GameMapObject.GameMap.GetLength(0) - 1) * 16
            End If
            If GameDisplayObject.EyeY < 0 Then
                GameDisplayObject.EyeY = 0
            End If
            ' The vertical limit works the same way with the grid's second dimension.
            If GameDisplayObject.EyeY >= (GameMapObject.GameMap.GetLength(1) - 1) * 16 Then
                GameDisplayObject.EyeY = (GameMapObject.GameMap.GetLength(1) - 1) * 16
            End If

        End While
    End Sub

End Module
