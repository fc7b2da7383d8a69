' A bomb that falls and bounces under the base creature physics until it rests, then bursts into
' 100 red particles that fly outward for 100 updates before it is hidden. UpdateLocation first
' tracks vertical motion between calls and clears CanBounce once the bomb has barely moved for
' more than a second. While IsStanding is false, it hands movement to the base UpdateLocation. The
' first update that finds the bomb standing and still ignited starts the burst, and ForceExplode
' starts it at once from outside. RenderCreature draws a spinning sprite before the burst and
' moves and draws the particles after it.
Imports AgateLib.DisplayLib
Imports AgateLib.Geometry

Public Class IgnitedBouncingBomb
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
        CanBounce = True
        Gravity = 0.1
        MaxGravity = 10.0
        SolidBlocks = New List(Of MapBlockType)
        SolidBlocks.Add(MapBlockType.BrickBlock)
        SolidBlocks.Add(MapBlockType.RocksBlock)
        SolidBlocks.Add(MapBlockType.GrassBlock)
        SolidBlocks.Add(MapBlockType.BreakableBrick)
        SolidBlocks.Add(MapBlockType.FactoryBrick)
        IsStanding = False

        CreatureSprites = GameSpritesObject.IgnitedBombSprite
        CreatureSprites.CurrentFrameIndex = 0

    End Sub

    ''' <summary>
    ''' Explodes regardless of the current state: it stops gravity, adds 100 particles at the bomb's
    ''' position, and sets IsStanding so the next UpdateLocation skips base movement and goes
    ''' straight to the countdown. A second call appends another 100 particles.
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
            ' 2 - NextDouble * 4 gives each axis a speed in (-2, 2] pixels per frame; a NextDouble
            ' of 0.25 gives 1.
            PixelListXX.Add(2 - Rand.NextDouble * 4)
            PixelListYY.Add(2 - Rand.NextDouble * 4)
            ' Rand.Next excludes its upper bound, so alpha is 0 to 254, red is always 255, and
            ' green and blue are 0 to 49.
            PixelColor.Add(Color.FromArgb(Rand.Next(0, 255), 255, Rand.Next(0, 50), Rand.Next(0, 50)))
        Next
        Exploded = True
        IsStanding = True

    End Sub

    Public Overrides Sub UpdateLocation(ByVal Info As Object, ByVal UserInput As GameInputClass)
        Dim AbsDiff As Integer
        Dim AbsAccY As Integer
        Dim Amount As Integer

        'Bounce Dynamite
        AbsDiff = MapY - OldYValue
        If AbsDiff < 0 Then AbsDiff = -AbsDiff

        ' An update counts as quiet when vertical movement is under 2 pixels; this bookkeeping
        ' runs before the IsRendered check, on every call.
        If AbsDiff < 2 Then
            ' AbsAccY is an Integer, so assigning AccY rounds it, and the 0.5 test passes only
            ' when AccY rounds to 0; AccY 0.3 passes, while 0.7 becomes 1 and fails.
            AbsAccY = AccY
            If AbsAccY < 0 Then AbsAccY = -AbsAccY

            If AbsAccY < 0.5 Then
                ' OldTime 0 means no quiet period is being timed. The first quiet, slow update
                ' starts the timer, and after more than 1000 ms CanBounce is cleared; nothing here
                ' sets it back.
                If OldTime = 0 Then
                    OldTime = Environment.TickCount
                Else
                    If Environment.TickCount - OldTime > 1000 Then CanBounce = False


                End If
            End If
        Else
            ' Two or more pixels of vertical movement restarts the timing; a quiet update whose
            ' AccY is too large neither starts nor resets it.
            OldTime = 0
        End If
        OldYValue = MapY

        'end bounce code
        If Not IsRendered Then Exit Sub
        ' While airborne, the base class moves the bomb; the explosion logic runs only once
        ' IsStanding is true.
        If Not IsStanding Then
            MyBase.UpdateLocation(Info, UserInput)
            Exit Sub
        End If
        ' The same burst setup as ForceExplode, except that IsStanding is already true here.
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
            ' The counter starts at 100, so the bomb is hidden on the 100th update after the one
            ' that exploded it.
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
                If AccX > 0 Then
                    ' The tick count modulo 360 is treated as degrees and converted to radians,
                    ' turning one degree per millisecond; 90 gives pi / 2. A bomb moving right
                    ' gets the negated angle, so it spins the other way.
                    CreatureSprites.RotationAngle = ((-(Environment.TickCount Mod 360)) / 180) * Math.PI
                Else
                    CreatureSprites.RotationAngle = ((Environment.TickCount) Mod 360) / 180 * Math.PI
                End If

                MyBase.RenderCreature()
            Else

                ' Particles move by their velocity on every render call, not in UpdateLocation.
                ' They are drawn as 2 by 2 rectangles at map position minus ViewX1/ViewY1, plus
                ' the view shift, minus half the bomb's size.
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
    ''' Number of updates the particle burst stays visible after the explosion.
    ''' </summary>
    Public ExplodingCounter As Integer = 100
    Public Exploded As Boolean = False
    ''' <summary>
    ''' Parallel lists indexed by particle: position, per-frame velocity (XX, YY) and color.
    ''' </summary>
    Private PixelListX As New List(Of Single)
    Private PixelListY As New List(Of Single)
    Private PixelListXX As New List(Of Single)
    Private PixelListYY As New List(Of Single)
    Private PixelColor As New List(Of Color)
    ''' <summary>
    ''' Y position and timer start from the previous bounce check.
    ''' </summary>
    Private OldYValue As Integer = 0
    Private OldTime As Integer = 0

    ''' <summary>
    ''' True here; IgnitedEnemyBouncingBomb sets the same field to False.
    ''' </summary>
    Public AffactEnemy As Boolean = True
End Class
