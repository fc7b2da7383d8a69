' Animates a hanging enemy that ignores gravity and has no solid blocks, bobbing on a thread below
' the point where it is first updated. UpdateLocation runs a four-phase cycle held in DownOrUp:
' rest at the base, descend quickly to a random depth, rest there, then climb back slowly. Timer
' measures the rests. The method changes MapY directly and makes no call to the base update.
' RenderCreature draws a translucent white line from the body up toward the base, then the sprite.
Imports AgateLib.DisplayLib
Imports Microsoft.DirectX.DirectInput
Imports System.Math
Imports AgateLib
Imports AgateLib.Sprites
Imports AgateLib.InputLib
Imports AgateLib.Geometry

Public Class SpiderEnemy
    Inherits BaseCreature

    'Base ,Current And Next[ Net ]
    Private BaseNetX As Integer = -1
    Private BaseNetY As Integer = -1
    Private NextNetX As Integer = -1
    Private NextNetY As Integer = -1
    Private Timer As Integer = -1
    ''' <summary>
    ''' Phase: 0 resting at the base, 1 descending, 2 resting at the bottom, 3 climbing.
    ''' </summary>
    Private DownOrUp As Integer = -1

    Sub New()
        Me.IsAffactedByArrow = True
        Me.IsAffactedByExplosion = True
        Me.CreatureType = CretureTypeEnum.CreatureType_SpiderEnemy
        Me.HPEffect = 10
        Me.IsRendered = True

        'mapX, mapY and Initial Acceleration
        Me.MapX = 50
        Me.MapY = 30
        Me.AccY = 0

        'Solid and StandOn blocks
        Me.SolidBlocks = New List(Of MapBlockType)
        Me.StandOnBlocks = New List(Of MapBlockType)

        'Some constants
        Me.Direction = CreatueXDirection.RightDirection

        'Render stage to RightDirection's FirstSprite
        Me.RenderStage = 0

        'Creature width and height variables
        Me.CreatureWidth = 40
        Me.CreatureHeight = 34

        'Creature half width and half height variables for collision detection
        Me.HalfWidth = Me.CreatureWidth \ 2
        Me.HalfHeight = Me.CreatureHeight \ 2

        'This cannot be affected by gravity
        Me.IsAffectedByGravity = False
        Me.CanBounce = False

        'Set Sprite
        Me.CreatureSprites = GeneralOperations.GameSpritesObject.SpiderSprite
        Me.CreatureSprites.CurrentFrameIndex = 1
    End Sub

    Public Overrides Sub UpdateLocation(ByVal Info As Object, ByVal UserInput As GameInputClass)
        'Base Net defined
        If BaseNetX = -1 Then
            BaseNetX = MapX
            BaseNetY = MapY
            NextNetX = MapX
            NextNetY = MapY + 128
            DownOrUp = 0
            Timer = Environment.TickCount
        End If

        'If he is resting in the base
        If DownOrUp = 0 Then
            ' A rest ends once elapsed ms plus a fresh 0 to 999 roll exceeds 3000, so it lasts a
            ' little over 2000 ms at the earliest and about 3000 ms at most; after 2500 ms, any
            ' roll above 500 ends it.
            If Environment.TickCount - Timer + GeneralOperations.GameRandomNumberObject.Next(0, 1000) > 3000 Then
                DownOrUp = 1
                Timer = Environment.TickCount
                ' The target depth is 0 to 127 units below the current MapY.
                NextNetY = MapY + GeneralOperations.GameRandomNumberObject.Next(0, 128)
            End If
        ElseIf DownOrUp = 1 Then
            Dim DiffMul As Integer = GeneralOperations.GameTimeObject.GameTimeDiff
            ' The step multiplier is capped at 1, so one update moves at most 3 units down or 1
            ' unit up, and a multiplier of 0 leaves the spider still.
            If DiffMul > 1 Then DiffMul = 1

            MapY = MapY + 3 * DiffMul
            ' Using >= stops the descent even when a 3-unit step overshoots the target.
            If MapY >= NextNetY Then
                DownOrUp = 2
                Timer = Environment.TickCount
            End If
        ElseIf DownOrUp = 2 Then
            If Environment.TickCount - Timer + GeneralOperations.GameRandomNumberObject.Next(0, 1000) > 3000 Then
                DownOrUp = 3
                Timer = Environment.TickCount
            End If
        ElseIf DownOrUp = 3 Then
            Dim DiffMul As Integer = GeneralOperations.GameTimeObject.GameTimeDiff
            If DiffMul > 1 Then DiffMul = 1

            MapY = MapY - 1 * DiffMul
            If MapY <= BaseNetY Then DownOrUp = 0
            ' Timer is refreshed on every climbing step, so the next rest at the base is measured
            ' from the moment of arrival.
            Timer = Environment.TickCount
        End If

    End Sub

    Public Overrides Sub RenderCreature()
        Dim FromP As Point
        Dim ToP As Point
        If IsRendered = False Then Exit Sub
        ' Skips drawing entirely, thread included, when the anchor point is outside the view
        ' rectangle.
        If MapX < GeneralOperations.GameMapObject.ViewX1 Or MapX > GeneralOperations.GameMapObject.ViewX2 Or MapY < GeneralOperations.GameMapObject.ViewY1 Or MapY > GeneralOperations.GameMapObject.ViewY2 Then
            Exit Sub
        End If

        ' Map to screen: subtract the view origin, add the view and sprite shifts, and offset by
        ' HalfWidth and CreatureHeight so MapX is the horizontal centre and MapY the bottom. MapX
        ' 200, ViewX1 100, both shifts 0 and HalfWidth 20 give RenderX 80.
        Dim RenderX As Long = MapX - GeneralOperations.GameMapObject.ViewX1 + GeneralOperations.GameMapObject.ViewXShift - HalfWidth + SpriteXShift
        Dim RenderY As Long = MapY - GeneralOperations.GameMapObject.ViewY1 + GeneralOperations.GameMapObject.ViewYShift - CreatureHeight + SpriteYShift

        FromP = New Point(RenderX + HalfWidth - 2, RenderY + HalfHeight)
        ' The thread runs 2 pixels left of centre, from the middle of the body to 20 pixels above
        ' the screen height of the base.
        ToP = New Point(RenderX + HalfWidth - 2, Me.BaseNetY - GeneralOperations.GameMapObject.ViewY1 + GeneralOperations.GameMapObject.ViewYShift - 20)
        Display.DrawLine(FromP, ToP, Color.FromArgb(200, 255, 255, 255))


        CreatureSprites.CurrentFrameIndex = RenderStage
        CreatureSprites.Draw(RenderX, RenderY)
    End Sub


End Class
