' A dynamite stick that falls under the base creature physics without bouncing and, once standing,
' bursts into 100 red particles that last 100 updates. UpdateLocation hands movement to the base
' class while IsStanding is false. The first call that finds the stick standing starts the burst,
' and later calls count down until it is hidden. ForceExplode starts the burst immediately from
' outside. RenderCreature shows a rotating sprite before the burst and moves and draws the
' particles afterwards.
Imports AgateLib.DisplayLib
Imports AgateLib.Geometry

Public Class IgnitedDynamite
    Inherits BaseCreature
    Public Sub New(ByVal X As Integer, ByVal Y As Integer, ByVal AccX As Double, ByVal AccY As Double)
        DynamiteMode = DynamiteState.DynamiteStillIgnited
        IsRendered = True
        MapX = X
        MapY = Y
        Me.AccX = AccX
        Me.AccY = AccY
        RenderStage = 0 ' Mapscreen blocks are rendered 1st, i.e. at the back

        CreatureWidth = 16
        CreatureHeight = 16
        HalfWidth = CreatureWidth \ 2 - 0
        HalfHeight = CreatureHeight \ 2 - 0

        IsAffectedByGravity = True
        CanBounce = False
        Gravity = 0.1
        MaxGravity = 10.0
        SolidBlocks = New List(Of MapBlockType)
        SolidBlocks.Add(MapBlockType.BrickBlock)
        SolidBlocks.Add(MapBlockType.RocksBlock)
        SolidBlocks.Add(MapBlockType.GrassBlock)
        SolidBlocks.Add(MapBlockType.BreakableBrick)
        SolidBlocks.Add(MapBlockType.FactoryBrick)
        IsStanding = False

        CreatureSprites = GameSpritesObject.IgnitedDynamiteSprite
        CreatureSprites.CurrentFrameIndex = 0

    End Sub

    ''' <summary>
    ''' Unlike the update path, this also sets IsStanding, so the following UpdateLocation calls go
    ''' straight to the countdown; each call adds 100 more particles.
    ''' </summary>
    Public Sub ForceExplode()
        Dim Amount As Integer
        Dim Rand As Random
        IsAffectedByGravity = False
        DynamiteMode = DynamiteState.DynamiteExploding
        Rand = GameRandomNumberObject

        For Amount = 0 To 99
            PixelListX.Add(MapX)
            PixelListY.Add(MapY)
            ' Velocities fall in (-2, 2] pixels per render call on each axis; a NextDouble of 0.75
            ' gives -1.
            PixelListXX.Add(2 - Rand.NextDouble * 4)
            PixelListYY.Add(2 - Rand.NextDouble * 4)
            ' Alpha is 0 to 254, red is 255, and green and blue are 0 to 49, because Rand.Next
            ' excludes its upper bound.
            PixelColor.Add(Color.FromArgb(Rand.Next(0, 255), 255, Rand.Next(0, 50), Rand.Next(0, 50)))
        Next
        Exploded = True
        IsStanding = True

    End Sub

    Public Overrides Sub UpdateLocation(ByVal Info As Object, ByVal UserInput As GameInputClass)
        Dim Amount As Integer

        ' Unlike the bouncing bombs, nothing here tracks quiet periods or changes CanBounce; it
        ' stays False from the constructor.
        If Not IsRendered Then Exit Sub
        If Not IsStanding Then
            MyBase.UpdateLocation(Info, UserInput)
            Exit Sub
        End If
        ' On the first standing update, gravity stops and the burst spawns; with the counter at
        ' 100, the stick is hidden 100 updates later.
        If DynamiteMode = DynamiteState.DynamiteStillIgnited Then

            IsAffectedByGravity = False
            DynamiteMode = DynamiteState.DynamiteExploding
            Dim Rand As Random = GameRandomNumberObject

            For Amount = 0 To 99
                PixelListX.Add(MapX)
                PixelListY.Add(MapY)
                PixelListXX.Add(2 - Rand.NextDouble * 4)
                PixelListYY.Add(2 - Rand.NextDouble * 4)
                PixelColor.Add(Color.FromArgb(Rand.Next(0, 255), 255, Rand.Next(0, 50), Rand.Next(0, 50)))
            Next
            Exploded = True
        ElseIf IsStanding Then
            ExplodingCounter -= 1
            If ExplodingCounter <= 0 Then IsRendered = False
        End If

    End Sub

    Public Enum DynamiteState
        DynamiteStillIgnited = 0

        DynamiteExploding = 1
    End Enum

    Public Overrides Sub RenderCreature()
        Dim Amount As Integer

        If IsRendered Then
            If DynamiteMode = DynamiteState.DynamiteStillIgnited Then
                ' The tick count modulo 360 is taken as degrees and converted to radians; unlike
                ' the bouncing bombs, the spin direction does not depend on AccX.
                CreatureSprites.RotationAngle = ((Environment.TickCount) Mod 360) / 180 * Math.PI
                MyBase.RenderCreature()
            Else

                ' Particles advance once per render call and are drawn as 2 by 2 rectangles,
                ' shifted from map to screen coordinates by the view origin and shift, minus half
                ' the 16-pixel size.
                For Amount = 0 To PixelListX.Count - 1
                    PixelListX(Amount) += PixelListXX(Amount)
                    PixelListY(Amount) += PixelListYY(Amount)
                    Display.FillRect(PixelListX(Amount) - GameMapObject.ViewX1 + GameMapObject.ViewXShift - HalfWidth, PixelListY(Amount) - GameMapObject.ViewY1 + GameMapObject.ViewYShift - HalfHeight, 2, 2, PixelColor(Amount))
                Next

            End If
        End If

    End Sub

    Public DynamiteMode As DynamiteState

    ''' <summary>
    ''' Updates remaining before the exploded dynamite is hidden.
    ''' </summary>
    Public ExplodingCounter As Integer = 100
    Public Exploded As Boolean = False
    Private PixelListX As New List(Of Single)
    Private PixelListY As New List(Of Single)
    Private PixelListXX As New List(Of Single)
    Private PixelListYY As New List(Of Single)
    Private PixelColor As New List(Of Color)

    ''' <summary>
    ''' True here, as in IgnitedBouncingBomb.
    ''' </summary>
    Public AffactEnemy As Boolean = True
End Class
