' A smoke puff that repeatedly rises from its MapX/MapY anchor, sways and fades out within about
' half a second. All animation runs in RenderCreature, since UpdateLocation does nothing, so the
' puff advances only when drawn; TmpX/TmpY hold the moving drawn position while MapX/MapY stay
' fixed.
Imports System.Math
Imports AgateLib

Public Class Smoke : Inherits BaseCreature
    Private TimeCounter As Int64
    Private TmpX As Int64 = 0
    Private TmpY As Int64 = 0


    'absolute coordinates, no map offsets
    Public Sub New()
        IsAffactedByArrow = False
        IsAffactedByExplosion = False

        CreatureType = CretureTypeEnum.CreatureType_Smoke

        HPEffect = 0
        IsRendered = True

        AccX = 0
        AccY = 0

        RenderStage = 0
        CreatureWidth = 16
        CreatureHeight = 16
        HalfWidth = CreatureWidth \ 2 - 0
        HalfHeight = CreatureHeight \ 2 - 0

        IsAffectedByGravity = False
        CanBounce = False

        Gravity = 0
        MaxGravity = 0
        SolidBlocks = New List(Of MapBlockType)
        StandOnBlocks = New List(Of MapBlockType)
        ' Backdated, so the first draw already starts the puff at MapX/MapY.
        TimeCounter = Environment.TickCount - 501L
        CreatureSprites = GameSpritesObject.SmokeSprite
        CreatureSprites.CurrentFrameIndex = 0
    End Sub
    Public Overrides Sub UpdateLocation(ByVal Info As Object, ByVal UserInput As GameInputClass)

    End Sub
    Public Overrides Sub RenderCreature()
        ' Restarts the puff at the anchor and backdates the clock by 0 to 99 ms so puffs vary in
        ' length; AccX gets a magnitude of 1 to 1.398 with a random sign and AccY -1 to -1.398.
        If Environment.TickCount - TimeCounter > 500 Then
            TmpX = MapX
            TmpY = MapY
            TimeCounter = Environment.TickCount - GameRandomNumberObject.Next(0, 100)
            AccX = 1 + GameRandomNumberObject.Next(0, 200) / 500
            If GameRandomNumberObject.Next(0, 100) > 50 Then
                AccX = -AccX
            End If
            AccY = -1 - GameRandomNumberObject.Next(0, 200) / 500
        End If

        ' Pulls horizontal speed back toward the anchor, giving a side-to-side sway.
        If TmpX > MapX Then
            AccX -= 0.1 * GameTimeObject.GameTimeDiff
        End If
        If TmpX <= MapX Then
            AccX += 0.1 * GameTimeObject.GameTimeDiff
        End If
        TmpX += GameTimeObject.GameTimeDiff * AccX
        TmpY += GameTimeObject.GameTimeDiff * AccY

        ' Fades from 1 to 0 over 500 ms since TimeCounter; 250 ms gives 0.5.
        Dim Alpha As Double = 1 - (Environment.TickCount - TimeCounter) / 500

        ' The motion above is updated before the visibility checks, so hidden or off-view smoke
        ' keeps animating.
        If Not IsRendered Then Return

        'visibility
        If MapX < GameMapObject.ViewX1 Or MapX > GameMapObject.ViewX2 Or _
        MapY < GameMapObject.ViewY1 Or MapY > GameMapObject.ViewY2 Then
            Return
        End If

        CreatureSprites.CurrentFrameIndex = RenderStage
        CreatureSprites.Alpha = Alpha
        CreatureSprites.Draw(TmpX - GameMapObject.ViewX1 + GameMapObject.ViewXShift - HalfWidth + SpriteXShift, TmpY - GameMapObject.ViewY1 + GameMapObject.ViewYShift - CreatureHeight + SpriteYShift)
    End Sub

End Class
