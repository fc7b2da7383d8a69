' A 64-pixel spawner that plays a short opening animation timed from the public Timer and, while
' GenerateRobot is set, spawns one creature when the animation reaches its widest frame. The kind
' of creature comes from a character picked out of RobotName, so that string acts as a pool of
' choices. Spawned creatures start at the generator's position and are added to the lists of the
' GameCreaturesClass passed in as Info. The debug label shows ObjectName and RobotName until the
' first update.
Imports AgateLib
Imports AgateLib.DisplayLib
Imports AgateLib.Geometry

Public Class RobotGenerator : Inherits BaseCreature
    Public ObjectName As String = ""
    Public RobotName As String = ""

    Public DebugRender As Boolean = True
    Private TextSurface As AgateLib.DisplayLib.FontSurface
    Private MsgBoxWidth As Integer = 0
    Private MsgBoxHeight As Integer = 0

    Private Status As Int64 = 0
    Public Timer As Int64 = 0

    Public GenerateRobot As Boolean = False

    Public Sub New()
        IsAffactedByArrow = False
        IsAffactedByExplosion = False

        If TextSurface Is Nothing Then TextSurface = GameSpritesObject.FontTimesNewRomanSize10
        CreatureType = CretureTypeEnum.CreatureType_RobotGenerator

        HPEffect = 0
        IsRendered = True

        AccX = 0
        AccY = 0

        RenderStage = 0
        CreatureWidth = 64
        CreatureHeight = 64
        HalfWidth = CreatureWidth \ 2
        HalfHeight = CreatureHeight \ 2

        IsAffectedByGravity = False
        CanBounce = False
        Gravity = 0
        MaxGravity = 0

        SolidBlocks = New List(Of MapBlockType)
        StandOnBlocks = New List(Of MapBlockType)

        CreatureSprites = GameSpritesObject.RobotGeneratorSprite

        CreatureSprites.CurrentFrameIndex = 0

        Timer = Environment.TickCount
    End Sub
    Public Overrides Sub UpdateLocation(ByVal Info As Object, ByVal UserInput As GameInputClass)
        DebugRender = False


        ' Elapsed time in tenths of a second since Timer, which is set only at construction here,
        ' so the sequence plays once unless Timer is reset.
        Dim T As Int64 = (Environment.TickCount - Timer) \ 100

        ' T from 0 to 8 gives frames 0, 1, 2, 3, 4, 4, 3, 2, 1; from 9 to 30 no branch matches and
        ' frame 1 stays; from 31 on the frame is 0.
        If T < 31 Then
            If T = 0 Then RenderStage = 0
            If T = 1 Then RenderStage = 1
            If T = 2 Then RenderStage = 2
            If T = 3 Then RenderStage = 3
            If T = 4 Then RenderStage = 4
            If T = 5 Then RenderStage = 4
            If T = 6 Then RenderStage = 3
            If T = 7 Then RenderStage = 2
            If T = 8 Then RenderStage = 1
        Else
            RenderStage = 0
        End If

        ' Shows the spawn frame and moves Timer back 120 ms, advancing the sequence; e.g. elapsed
        ' 450 ms becomes 570, so the next update is at T 5, still frame 4, and may try again.
        If GenerateRobot And RenderStage = 4 Then
            RenderStage = 5
            Timer -= 120
            ' Picks a character of RobotName by the masked tick count: with "xyz" and tick 1001,
            ' 1001 Mod 3 = 2 picks "z". An empty RobotName makes the Mod divide by zero and throw.
            Dim S As String = RobotName.Substring((Environment.TickCount And Integer.MaxValue) Mod RobotName.Length, 1)
            ' Only x, y, z, w, v, u and t spawn anything; any other character leaves GenerateRobot
            ' set, so a later frame-4 update tries again. Info must be a GameCreaturesClass or
            ' CType throws.
            If S = "x" Then
                GenerateRobot = False
                Dim RE As New RobotEnemy
                RE.MapX = MapX
                RE.MapY = MapY
                Dim GCCI As GameCreaturesClass = CType(Info, GameCreaturesClass)
                GCCI.EnemyList.Add(RE)
                GCCI.AllCreatureList.Add(RE)
            ElseIf S = "y" Then
                GenerateRobot = False
                Dim FRE As New FlyingRobotEnemy
                FRE.MapX = MapX
                FRE.MapY = MapY
                Dim GCCI As GameCreaturesClass = CType(Info, GameCreaturesClass)
                GCCI.EnemyList.Add(FRE)
                GCCI.AllCreatureList.Add(FRE)
            ElseIf S = "z" Then
                GenerateRobot = False
                Dim RE2 As New Robot2Enemy
                RE2.MapX = MapX
                RE2.MapY = MapY
                Dim GCCI As GameCreaturesClass = CType(Info, GameCreaturesClass)
                GCCI.EnemyList.Add(RE2)
                GCCI.AllCreatureList.Add(RE2)
            ElseIf S = "w" Then
                GenerateRobot = False
                Dim RE3 As New Robot3Enemy
                RE3.MapX = MapX
                RE3.MapY = MapY
                Dim GCCI As GameCreaturesClass = CType(Info, GameCreaturesClass)
                GCCI.EnemyList.Add(RE3)
                GCCI.AllCreatureList.Add(RE3)
            ElseIf S = "v" Then
                GenerateRobot = False
                Dim FRE2 As New FlyingRobot2Enemy
                FRE2.MapX = MapX
                FRE2.MapY = MapY
                Dim GCCI As GameCreaturesClass = CType(Info, GameCreaturesClass)
                GCCI.EnemyList.Add(FRE2)
                GCCI.AllCreatureList.Add(FRE2)
            ElseIf S = "u" Then
                GenerateRobot = False
                ' Rnd() is in [0, 1), so the third argument lies in (-2, 2].
                Dim Bomb As New IgnitedEnemyBouncingBomb(MapX, MapY, 2 - Rnd() * 4, 0.1)
                Dim GCCI As GameCreaturesClass = CType(Info, GameCreaturesClass)
                ' Bombs go to DynamiteAndBombList instead of EnemyList, but still join
                ' AllCreatureList like the robots.
                GCCI.DynamiteAndBombList.Add(Bomb)
                GCCI.AllCreatureList.Add(Bomb)
            ElseIf S = "t" Then
                GenerateRobot = False
                Dim FRE3 As New FlyingRobot3Enemy
                FRE3.MapX = MapX
                FRE3.MapY = MapY
                Dim GCCI As GameCreaturesClass = CType(Info, GameCreaturesClass)
                GCCI.EnemyList.Add(FRE3)
                GCCI.AllCreatureList.Add(FRE3)
            End If
        End If

    End Sub
    Public Overrides Sub RenderCreature()
        If Not IsRendered Then Return

        'visibility
        If MapX < GameMapObject.ViewX1 Or MapX > GameMapObject.ViewX2 Or _
        MapY < GameMapObject.ViewY1 Or MapY > GameMapObject.ViewY2 Then
            Return
        End If

        If DebugRender Then
            Dim S As String = ObjectName & "/" & RobotName
            ' The label size is measured once, so edits to either name after the first draw keep
            ' the old box size.
            If MsgBoxWidth = 0 Then
                MsgBoxWidth = TextSurface.StringDisplayWidth(S) + 4
                MsgBoxHeight = TextSurface.StringDisplayHeight(S) + 4
            End If
            ' Same placement as the sprite, centered horizontally and raised 32 pixels plus the
            ' box height above its top edge.
            Dim TX As Int64 = MapX - GameMapObject.ViewX1 + GameMapObject.ViewXShift - HalfWidth + SpriteXShift - MsgBoxWidth \ 2
            Dim TY As Int64 = MapY - GameMapObject.ViewY1 + GameMapObject.ViewYShift - CreatureHeight + SpriteYShift - 32 - MsgBoxHeight

            Display.DrawRect(TX, TY, MsgBoxWidth, MsgBoxHeight, AgateLib.Geometry.Color.White)
            Display.FillRect(TX + 1, TY + 1, MsgBoxWidth - 1, MsgBoxHeight - 1, AgateLib.Geometry.Color.Black)

            TextSurface.Color = AgateLib.Geometry.Color.FromArgb(255, 255, 255, 255)
            TextSurface.DrawText(TX + 2, TY + 2, S)
        End If


        CreatureSprites.CurrentFrameIndex = RenderStage
        CreatureSprites.Draw(MapX - GameMapObject.ViewX1 + GameMapObject.ViewXShift - HalfWidth + SpriteXShift, MapY - GameMapObject.ViewY1 + GameMapObject.ViewYShift - CreatureHeight + SpriteYShift)
    End Sub
End Class
