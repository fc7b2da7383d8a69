''' <summary>
''' A flying enemy that wanders with a random velocity, spends up to 20 seconds in the air, then
''' looks for a solid block above it to hang from, hangs for 15 seconds and flies again, all timed
''' by the tick count. UpdateLocation picks the frame and accelerations for the current mode before
''' the base update runs, and IsHangingBrickAvailabe scans the map column above the bat for a block
''' in SolidBlocks.
''' </summary>
Public Class BatEnemy : Inherits BaseCreature
    Private R As System.Random
    Private ModeCounter As Integer = 0

    Private Mode As BatMode = BatMode.BatModeFly
    ''' <summary>
    ''' Half-period of the wing flap in milliseconds, 250 to 299, so bats created together do not
    ''' flap in step.
    ''' </summary>
    Private RndTime As Int64
    Private RndTimeX2 As Int64

    Private FlyingStartTime As Int64
    Private HandingStartTime As Int64

    Private Enum BatMode
        BatModeFly = 1
        BatModeHanging = 2
        BatModeGoingToHang = 3
    End Enum
    Public Sub New()
        IsAffactedByArrow = True
        IsAffactedByExplosion = True
        CreatureType = CretureTypeEnum.CreatureType_BatEnemy
        R = GameRandomNumberObject
        RndTime = 250 + R.Next(0, 50)
        RndTimeX2 = RndTime * 2

        HPEffect = 10
        IsRendered = True

        MapX = 50
        MapY = 30

        ' Next(0, 1000) yields 0 to 999, so each component falls between about -1 and 1; for
        ' example 250 gives (500 - 250) / 500 = 0.5.
        AccY = (500 - R.Next(0, 1000)) / 500
        AccX = (500 - R.Next(0, 1000)) / 500

        SolidBlocks = New List(Of MapBlockType)
        StandOnBlocks = New List(Of MapBlockType)
        SolidBlocks.Add(MapBlockType.BrickBlock)
        SolidBlocks.Add(MapBlockType.RocksBlock)
        SolidBlocks.Add(MapBlockType.GrassBlock)
        SolidBlocks.Add(MapBlockType.WaterBlock)
        SolidBlocks.Add(MapBlockType.BreakableBrick)
        SolidBlocks.Add(MapBlockType.FactoryBrick)

        RenderStage = 0
        CreatureWidth = 48
        CreatureHeight = 32
        HalfWidth = CreatureWidth \ 2
        HalfHeight = CreatureHeight \ 2

        IsAffectedByGravity = False
        CanBounce = True

        Gravity = 0.1
        MaxGravity = 10
        CreatureSprites = GeneralOperations.GameSpritesObject.BatSprite

        CreatureSprites.CurrentFrameIndex = 1

        SpriteXShift = 0
        SpriteYShift = 0

        FlyingStartTime = Environment.TickCount
    End Sub
    Public Overrides Sub UpdateLocation(ByVal Info As Object, ByVal UserInput As GameInputClass)
        If Mode = BatMode.BatModeHanging Then
            RenderStage = 2

        Else
            ' Masking the sign bit keeps the tick count non-negative after it wraps; with RndTime
            ' 270 the frame is 0 for 270 ms and 1 for the next 270 ms.
            RenderStage = ((Environment.TickCount And Integer.MaxValue) Mod RndTimeX2) \ RndTime
        End If

        If Mode = BatMode.BatModeFly Then
            If Environment.TickCount - FlyingStartTime > 20000 Then
                Mode = BatMode.BatModeGoingToHang
            Else

            End If
            'check for available hang position
        ElseIf Mode = BatMode.BatModeGoingToHang Then
            Dim I As Integer = IsHangingBrickAvailabe()
            ' Results 0, 1 (a block in the bat's own row or the one above) and -1 (none found) all
            ' fall to the last branch, which re-randomizes the flight without leaving this mode.
            If I = 2 Then 'found, attach to it
                Mode = BatMode.BatModeHanging
                HandingStartTime = Environment.TickCount

                ' Rounds down to the top of the current 16-pixel row and adds one row, e.g. MapY
                ' 100 gives (6 + 1) * 16 = 112.
                MapY = (MapY \ 16 + 1) * 16

                AccX = 0
                AccY = 0
            ElseIf I > 2 Then 'keep flying up
                AccY = -0.3
                AccX /= 1.1
            Else
                ' FlyingStartTime still holds the start of free flight, already over 20 seconds
                ' old, so the first failed search re-randomizes at once and later ones wait 5
                ' seconds.
                If Environment.TickCount - FlyingStartTime > 5000 Then 'go back to free fall
                    AccY = (500 - R.Next(0, 1000)) / 500 * 1.5
                    AccX = (500 - R.Next(0, 1000)) / 500 * 1.5
                    If R.Next(1, 1000) >= 500 AndAlso AccY < 0 Then
                        AccY = -AccY
                    End If

                    FlyingStartTime = Environment.TickCount
                End If
            End If
        ElseIf Mode = BatMode.BatModeHanging Then

            If Environment.TickCount - HandingStartTime >= 15000 Then
                'should fly again now
                Mode = BatMode.BatModeFly
                AccY = (500 - R.Next(0, 1000)) / 500 * 1.5
                AccX = (500 - R.Next(0, 1000)) / 500 * 1.5
                FlyingStartTime = Environment.TickCount
            End If

        End If

        MyBase.UpdateLocation(Info, UserInput)
    End Sub
    Private Function IsHangingBrickAvailabe() As Integer
        'return
        '-1 -> nothing found
        '2, found
        '>2, altitude is higher than top block
        For J As Integer = 0 To 16
            Dim I As Integer = (MapY - J * 16) \ 16
            Dim X As Int64 = MapX \ 16

            If X >= 0 And X < GameMapObject.GameMap.GetLength(0) And I >= 0 And I < GameMapObject.GameMap.GetLength(1) Then
                For K As Integer = 0 To SolidBlocks.Count - 1
                    If GameMapObject.GameMap(X, I) = SolidBlocks(K) Then
                        Return J
                    End If
                Next
            End If
        Next

        Return -1
    End Function

End Class
