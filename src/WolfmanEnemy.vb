' Drives a gravity-bound enemy that reacts to the hero passed in as Info. Each update checks
' whether the hero is within 300 map units. When close, its jump odds depend on its height
' relative to the hero, it walks at speed 2, and it turns toward him whenever a side is chosen;
' otherwise it wanders at speed 1 in a random direction. A side is kept for 201 to 299 updates
' before being chosen again. Movement is then left to BaseCreature.UpdateLocation.
Imports AgateLib.DisplayLib
Imports Microsoft.DirectX.DirectInput
Imports System.Math
Imports AgateLib
Imports AgateLib.Sprites
Imports AgateLib.InputLib
Imports AgateLib.Geometry

Public Class WolfmanEnemy
    Inherits BaseCreature

    Private R As Random = GeneralOperations.GameRandomNumberObject
    Private SideCounter As Integer
    Private Side As Integer

    Sub New()
        Me.IsAffactedByArrow = True
        Me.IsAffactedByExplosion = True
        Me.CreatureType = CretureTypeEnum.CreatureType_WolfmanEnemy
        ' Double the 10 used by the robot, spider and stupid enemies.
        Me.HPEffect = 20
        Me.IsRendered = True

        'mapX, mapY and Initial Acceleration
        Me.MapX = 50
        Me.MapY = 30
        Me.AccY = 0

        'Solid and StandOn blocks
        Me.SolidBlocks = New List(Of MapBlockType)
        Me.SolidBlocks.Add(MapBlockType.BrickBlock)
        Me.SolidBlocks.Add(MapBlockType.RocksBlock)
        Me.SolidBlocks.Add(MapBlockType.GrassBlock)
        Me.SolidBlocks.Add(MapBlockType.BreakableBrick)
        Me.SolidBlocks.Add(MapBlockType.FactoryBrick)
        Me.StandOnBlocks = New List(Of MapBlockType)

        'Some constants
        Me.Direction = CreatueXDirection.RightDirection

        'Render stage to RightDirection's FirstSprite
        Me.RenderStage = 0

        'Creature width and height variables
        Me.CreatureWidth = 25
        Me.CreatureHeight = 32

        'Creature half width and half height variables for collision detection
        Me.HalfWidth = Me.CreatureWidth \ 2 - 0
        Me.HalfHeight = Me.CreatureHeight \ 2 - 0

        Me.IsAffectedByGravity = True
        Me.CanBounce = False
        Me.Gravity = 0.1
        Me.MaxGravity = 10

        'Set Sprite
        Me.CreatureSprites = GeneralOperations.GameSpritesObject.WolfmanSprite
        Me.CreatureSprites.CurrentFrameIndex = 1
    End Sub

    Public Overrides Sub UpdateLocation(ByVal Info As Object, ByVal UserInput As GameInputClass)
        ' Info has to be a Hero or the cast throws.
        Dim MyHero As Hero = CType(Info, Hero)
        Dim IsCloseToHero As Boolean = False
        Dim DistX1 As Single = MyHero.MapX - Me.MapX
        Dim DistY1 As Single = MyHero.MapY - Me.MapY
        DistX1 *= DistX1
        DistY1 *= DistY1

        Dim Dist1 As Single = DistX1 + DistY1
        ' The squared distance is compared with 300 squared, so no square root is taken; a hero
        ' 180 across and 240 up gives 32400 + 57600 = 90000, which is not below 90000 and so is
        ' not close.
        If Dist1 < 300 * 300 Then IsCloseToHero = True

        Dim TmpTickCount As Integer
        If IsStanding = True Then
            ' A larger MapY than the hero's is taken as being below him. 901 to 999 pass here, a
            ' 9.9% jump chance per update, against 4 in 1000 (996 to 999) otherwise.
            If Me.MapY > MyHero.MapY And IsCloseToHero = True Then
                If R.Next(0, 1000) > 900 Then
                    ' -4 is a stronger jump than the -3.1 used by the robot and stupid enemies.
                    Me.AccY = -4
                End If
            Else
                If R.Next(0, 1000) > 995 Then
                    Me.AccY = -4
                End If
            End If
        End If

        SideCounter -= 1
        If SideCounter <= 0 Then
            'The side is decided according to the player's location when he is close
            SideCounter = R.Next(1, 100) + 200
            If IsCloseToHero = True Then
                ' Side 0 walks right, toward a hero with a larger MapX; an equal MapX picks left.
                If MapX < MyHero.MapX Then
                    Side = 0
                Else
                    Side = 1
                End If

            Else
                ' The values 1 to 99 hold 50 odd and 49 even numbers, so wandering picks left
                ' slightly more often than right.
                Side = R.Next(1, 100) Mod 2
            End If

        End If

        Me.AccX = 0
        If Side = 0 Then
            ' The speed doubles while the hero is close.
            If IsCloseToHero = True Then
                Me.AccX = 2
            Else
                Me.AccX = 1
            End If
            Me.Direction = CreatueXDirection.RightDirection
        End If
        If Side = 1 Then
            If IsCloseToHero = True Then
                Me.AccX = -2
            Else
                Me.AccX = -1
            End If
            Me.Direction = CreatueXDirection.LeftDirection
        End If

        If Me.IsStanding = False Then
            If Me.Direction = CreatueXDirection.LeftDirection Then
                Me.RenderStage = 7
            Else
                Me.RenderStage = 3
            End If
        ElseIf Me.AccX <> 0 Then
            ' Same frame cycle as the stupid enemy: (MapX \ 10) Mod 4 maps to stages 2, 0, 2, 1,
            ' plus 4 when facing left.
            TmpTickCount = Me.MapX \ 10 Mod 4
            If TmpTickCount = 0 Then Me.RenderStage = 2
            If TmpTickCount = 1 Then Me.RenderStage = 0
            If TmpTickCount = 2 Then Me.RenderStage = 2
            If TmpTickCount = 3 Then Me.RenderStage = 1
            If Me.Direction = CreatueXDirection.LeftDirection Then Me.RenderStage += 4
        Else
            If Me.Direction = CreatueXDirection.LeftDirection Then
                Me.RenderStage = 6
            Else
                Me.RenderStage = 2
            End If
        End If

        'Call default updatelocation
        MyBase.UpdateLocation(Info, UserInput)
    End Sub

End Class
