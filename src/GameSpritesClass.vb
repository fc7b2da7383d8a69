' Loads the sprite sheets the game draws from PNG files in the images folder under the startup
' path, plus one bold 10-point Times font, into public fields. LoadAllSprites fills the fields in
' one pass and finishes by calling GenerateElectricitySprite. That method draws a jagged
' two-colour line with System.Drawing, encodes it as PNG in memory and wraps those bytes in a
' Sprite instead of reading a file. The fields stay Nothing until LoadAllSprites runs, so it must
' be called before anything is drawn from them.
Imports System.Drawing
Imports System.Drawing.Graphics
Imports System.Drawing.Imaging
Imports System.IO

''' <summary>
''' Each Sprite field holds a sheet cut into frames of the size given when it is loaded;
''' FontTimesNewRomanSize10 is the one member that is a font rather than a sprite.
''' </summary>
Public Class GameSpritesClass
    Public RobotSprite As AgateLib.Sprites.Sprite
    Public Robot2Sprite As AgateLib.Sprites.Sprite
    Public Robot3Sprite As AgateLib.Sprites.Sprite
    Public HeroSprite As AgateLib.Sprites.Sprite
    Public HeroineSprite As AgateLib.Sprites.Sprite
    Public DynamiteSprite As AgateLib.Sprites.Sprite
    Public EmptyBoxSprite As AgateLib.Sprites.Sprite
    Public DynamiteBoxSprite As AgateLib.Sprites.Sprite
    Public ShoeBoxSprite As AgateLib.Sprites.Sprite
    Public HealthBoxSprite As AgateLib.Sprites.Sprite
    Public GloveBoxSprite As AgateLib.Sprites.Sprite
    Public BombBoxSprite As AgateLib.Sprites.Sprite
    Public IgnitedBombSprite As AgateLib.Sprites.Sprite
    Public IgnitedDynamiteSprite As AgateLib.Sprites.Sprite
    Public PresistantEnemySprite As AgateLib.Sprites.Sprite
    Public StupidEnemySprite As AgateLib.Sprites.Sprite
    Public MonkeySprite As AgateLib.Sprites.Sprite
    Public SmokeSprite As AgateLib.Sprites.Sprite
    Public InfoSprite As AgateLib.Sprites.Sprite
    Public SpiderSprite As AgateLib.Sprites.Sprite
    Public OnOffButtonSprite As AgateLib.Sprites.Sprite
    Public ArrowSOurceRightSprite As AgateLib.Sprites.Sprite
    Public GateSprite As AgateLib.Sprites.Sprite
    Public ActionSprite As AgateLib.Sprites.Sprite
    Public TeleportSprite As AgateLib.Sprites.Sprite
    Public BatSprite As AgateLib.Sprites.Sprite
    Public PushButtonSprite As AgateLib.Sprites.Sprite
    Public PushButton2Sprite As AgateLib.Sprites.Sprite
    Public WolfmanSprite As AgateLib.Sprites.Sprite
    Public Gate2Sprite As AgateLib.Sprites.Sprite
    Public ArrowButtonSprite As AgateLib.Sprites.Sprite
    Public ArrowLeftSprite As AgateLib.Sprites.Sprite
    Public ArrowRightSprite As AgateLib.Sprites.Sprite
    Public ArrowDownSprite As AgateLib.Sprites.Sprite
    Public ArrowUpSprite As AgateLib.Sprites.Sprite
    Public ArrowSourceUpSprite As AgateLib.Sprites.Sprite
    Public ArrowSourceDownSprite As AgateLib.Sprites.Sprite
    Public ArrowSourceLeftSprite As AgateLib.Sprites.Sprite
    Public AxeRightSprite As AgateLib.Sprites.Sprite
    Public AxeLeftSprite As AgateLib.Sprites.Sprite
    Public HeroAxeSprite As AgateLib.Sprites.Sprite
    Public HeroineAxeSprite As AgateLib.Sprites.Sprite
    Public AxeBoxSprite As AgateLib.Sprites.Sprite
    Public HoverCraft As AgateLib.Sprites.Sprite
    Public RobotGeneratorSprite As AgateLib.Sprites.Sprite
    Public AlarmTriggerSprite As AgateLib.Sprites.Sprite
    Public FlyingRobotSprite As AgateLib.Sprites.Sprite
    Public FlyingRobot2Sprite As AgateLib.Sprites.Sprite
    Public FlyingRobot3Sprite As AgateLib.Sprites.Sprite
    Public Gate3Sprite As AgateLib.Sprites.Sprite
    Public OnOffButton2Sprite As AgateLib.Sprites.Sprite
    Public ElectricitySprite As AgateLib.Sprites.Sprite
    Public Gate4Sprite As AgateLib.Sprites.Sprite
    Public FontTimesNewRomanSize10 As AgateLib.DisplayLib.FontSurface
    Public IgnitedEnemyBombSprite As AgateLib.Sprites.Sprite

    ''' <summary>
    ''' Unlike the sound loader, this does not test fields for Nothing: every call builds fresh
    ''' objects and overwrites all of them, including the generated electricity sprite, which gets a
    ''' new random shape each time. It returns True whenever it completes.
    ''' </summary>
    Public Function LoadAllSprites() As Boolean
        FontTimesNewRomanSize10 = New AgateLib.DisplayLib.FontSurface("Times", 10, AgateLib.DisplayLib.FontStyle.Bold)

        ' The two numbers after each path are the frame width and height in pixels and must match
        ' the layout of the image on disk, e.g. hero.png is read as 22 by 32 frames while the box
        ' images use 16 by 16.
        DynamiteBoxSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\boxdynamite.png", 16, 16)
        EmptyBoxSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\boxempty.png", 16, 16)
        ShoeBoxSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\boxshoe.png", 16, 16)
        HealthBoxSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\boxhealth.png", 16, 16)
        GloveBoxSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\boxglove.png", 16, 16)
        BombBoxSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\boxbomb.png", 16, 16)
        HeroSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\hero.png", 22, 32)
        IgnitedBombSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\bombignited.png", 16, 16)
        IgnitedEnemyBombSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\enemybomb.png", 16, 16)
        IgnitedDynamiteSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\dynamiteignited.png", 16, 16)
        PresistantEnemySprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\e2.png", 25, 32)
        StupidEnemySprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\e1.png", 25, 32)
        MonkeySprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\monkey.png", 33, 26)
        SmokeSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\smoke.png", 16, 16)
        InfoSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\info.png", 16, 16)
        SpiderSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\spider.png", 40, 34)
        OnOffButtonSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\onoffbutton.png", 27, 15)
        GateSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\gate.png", 64, 64)
        ActionSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\action.png", 16, 16)
        WolfmanSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\wolfman.png", 32, 32)
        TeleportSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\teleport.png", 16, 16)
        BatSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\bat.png", 48, 32)
        HeroineSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\heroine.png", 22, 32)
        PushButtonSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\pushbutton.png", 16, 16)
        PushButton2Sprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\pushbutton2.png", 32, 32)
        Gate2Sprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\gate2.png", 64, 64)
        ArrowButtonSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\arrowbutton.png", 16, 16)
        ArrowRightSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\arrowright.png", 32, 16)
        ArrowLeftSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\arrowleft.png", 32, 16)
        ArrowUpSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\arrowup.png", 16, 32)
        ArrowDownSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\arrowdown.png", 16, 32)
        ArrowSourceUpSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\arrowsourceup.png", 16, 16)
        ArrowSourceDownSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\arrowsourcedown.png", 16, 16)
        ArrowSourceLeftSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\arrowsourceleft.png", 16, 16)
        ArrowSOurceRightSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\arrowsourceright.png", 16, 16)
        AxeRightSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\axeright.png", 32, 32)
        AxeLeftSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\axeleft.png", 32, 32)
        HeroAxeSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\HeroAxe.png", 32, 32)
        HeroineAxeSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\HeroineAxe.png", 32, 32)
        AxeBoxSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\boxaxe.png", 16, 16)
        HoverCraft = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\HoverCraft.png", 48, 32)
        RobotSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\robot.png", 32, 32)
        RobotGeneratorSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\robogenerator.png", 64, 64)
        AlarmTriggerSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\AlarmTrigger.png", 64, 64)
        FlyingRobotSprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\flying-robot.png", 32, 32)
        FlyingRobot2Sprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\flying-robot2.png", 32, 32)
        FlyingRobot3Sprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\flying-robot3.png", 32, 32)
        Robot2Sprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\robot2.png", 32, 32)
        Robot3Sprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\robot3.png", 32, 25)
        Gate3Sprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\gate3.png", 64, 64)
        Gate4Sprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\gate4.png", 64, 64)
        OnOffButton2Sprite = New AgateLib.Sprites.Sprite(Application.StartupPath & "\images\onoffbutton2.png", 32, 32)

        ' Built last and from code rather than from a file, so it needs no image on disk.
        ElectricitySprite = GenerateElectricitySprite()

        Return True
    End Function
    ''' <summary>
    ''' Draws a random zigzag on a 256 by 256 transparent bitmap, saves it as PNG into memory and
    ''' returns it as a sprite with 16 by 16 frames, which makes 16 columns and 16 rows of frames
    ''' cut from the drawing.
    ''' </summary>
    Public Function GenerateElectricitySprite() As AgateLib.Sprites.Sprite
        Dim MemoryBuffer As MemoryStream

        Const SourceWidth As Integer = 256
        Const SourceHeight As Integer = 256
        Dim Electricity As New Bitmap(SourceWidth, SourceHeight, PixelFormat.Format32bppArgb)
        ' Y1 holds the height where the previous column's segment ended, starting at row 8, so
        ' consecutive segments join into one connected line.
        Dim Y1 As Long = 8
        ' Seeding with the tick count makes the shape differ from run to run.
        Dim MyRandom As New Random(Environment.TickCount)
        Dim X, Y, Y2 As Integer
        Dim DrawGraphics As Graphics

        DrawGraphics = Graphics.FromImage(Electricity)

        ' X starts at 1 because each segment is drawn from column X - 1 to column X.
        For X = 1 To Electricity.Width - 1
            ' One target height per column, from 0 to 15, because SourceHeight \ 16 is 16 and Next
            ' excludes its upper bound; the zigzag therefore stays within roughly the top 17 rows
            ' and the rest of the bitmap stays transparent.
            Y2 = MyRandom.Next(0, SourceHeight \ 16)
            For Y = 0 To Electricity.Height - 1
                ' The cyan line starts one pixel above and ends one pixel below the blue one,
                ' which is drawn over it; e.g. with Y1 = 8 and Y2 = 5 at X = 1, cyan runs from (0,
                ' 7) to (1, 6) and blue from (0, 8) to (1, 5).
                DrawGraphics.DrawLine(Pens.Cyan, X - 1, Y1 - 1, X, Y2 + 1)
                DrawGraphics.DrawLine(Pens.Blue, X - 1, Y1, X, Y2)
                ' After this assignment the remaining passes of the Y loop start and end at Y2, so
                ' only the first pass draws the rising or falling part of each step.
                Y1 = Y2
            Next Y
        Next X
        ' The Graphics object is released before the bitmap is encoded, so all drawing is complete
        ' when Save runs.
        DrawGraphics.Dispose()
        MemoryBuffer = New MemoryStream
        ' PNG keeps the alpha channel, so the undrawn area stays transparent in the sprite.
        Electricity.Save(MemoryBuffer, ImageFormat.Png)
        Electricity.Dispose()
        ' Save leaves MemoryBuffer positioned at its end, so a second stream over its bytes is
        ' created to be read from the start. GetBuffer returns the whole underlying array, which
        ' can be longer than the bytes written; any extra bytes follow the PNG data.
        Return New AgateLib.Sprites.Sprite(New MemoryStream(MemoryBuffer.GetBuffer), 16, 16)
    End Function
End Class
