' Moves a gravity-bound enemy that walks left or right at speed 2, picking a random side every 300
' updates and jumping now and then without a sound. UpdateLocation sets the jump, speed, direction
' and sprite frame, then leaves the actual movement to BaseCreature.UpdateLocation. Unlike the
' robot enemies, it does not check IsRendered before updating.
Imports AgateLib.DisplayLib
Imports Microsoft.DirectX.DirectInput
Imports System.Math
Imports AgateLib
Imports AgateLib.Sprites
Imports AgateLib.InputLib
Imports AgateLib.Geometry


Public Class StupidEnemy
    Inherits BaseCreature

    Private R As Random = GeneralOperations.GameRandomNumberObject
    Private SideCounter As Integer
    ''' <summary>
    ''' 0 walks right and 1 walks left; SideCounter starts at 0, so the first update picks a side.
    ''' </summary>
    Private Side As Integer

    Sub New()
        Me.IsAffactedByArrow = True
        Me.IsAffactedByExplosion = True
        Me.CreatureType = CretureTypeEnum.CreatureType_StupidEnemy
        Me.HPEffect = 10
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
        Me.CreatureWidth = 22
        Me.CreatureHeight = 32

        'Creature half width and half height variables for collision detection
        Me.HalfWidth = Me.CreatureWidth \ 2 - 0
        ' 22 \ 2 gives a HalfWidth of 11.
        Me.HalfHeight = Me.CreatureHeight \ 2 - 0

        Me.IsAffectedByGravity = True
        Me.CanBounce = False
        Me.Gravity = 0.1
        Me.MaxGravity = 10

        'Set Sprite
        Me.CreatureSprites = GeneralOperations.GameSpritesObject.StupidEnemySprite
        Me.CreatureSprites.CurrentFrameIndex = 1
    End Sub

    Public Overrides Sub UpdateLocation(ByVal Info As Object, ByVal UserInput As GameInputClass)
        Dim TmpTickCount As Integer

        If IsStanding = True Then
            ' Of the 0 to 999 range, only 991 to 999 pass, a 0.9% chance per standing update,
            ' giving an upward AccY of 3.1.
            If R.Next(0, 1000) > 990 Then
                Me.AccY = -3.1
            End If
        End If

        SideCounter -= 1
        If SideCounter <= 0 Then
            SideCounter = 300
            Side = R.Next(0, 10) Mod 2
        End If

        ' AccX is rebuilt from Side on every update, so Side alone decides the walking speed.
        Me.AccX = 0
        If Side = 0 Then
            Me.AccX = 2
            Me.Direction = CreatueXDirection.RightDirection
        End If
        If Side = 1 Then
            Me.AccX = -2
            Me.Direction = CreatueXDirection.LeftDirection
        End If

        If Me.IsStanding = False Then
            If Me.Direction = CreatueXDirection.LeftDirection Then
                Me.RenderStage = 7
            Else
                Me.RenderStage = 3
            End If
        ElseIf Me.AccX <> 0 Then
            ' (MapX \ 10) Mod 4 steps every 10 map units through frames 2, 0, 2, 1; MapX 65 gives
            ' 6 Mod 4 = 2, which is stage 2, or 6 facing left.
            TmpTickCount = Me.MapX \ 10 Mod 4
            If TmpTickCount = 0 Then Me.RenderStage = 2
            If TmpTickCount = 1 Then Me.RenderStage = 0
            If TmpTickCount = 2 Then Me.RenderStage = 2
            If TmpTickCount = 3 Then Me.RenderStage = 1
            If Me.Direction = CreatueXDirection.LeftDirection Then Me.RenderStage += 4
        Else
            ' Standing still uses frames 2 and 6, the same as the first walking frame, while
            ' airborne uses 3 and 7.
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
