' Moves a gravity-bound enemy that walks left or right at a fixed speed of 2, picking a random
' side every 300 updates and occasionally hopping, with a sound when it is on screen.
' UpdateLocation rebuilds AccY, AccX, Direction and RenderStage on each update. It then passes the
' creature to BaseCreature.UpdateLocation to move it.
Imports AgateLib.DisplayLib
Imports Microsoft.DirectX.DirectInput
Imports System.Math
Imports AgateLib
Imports AgateLib.Sprites
Imports AgateLib.InputLib
Imports AgateLib.Geometry

Public Class RobotEnemy
    Inherits BaseCreature

    Private R As Random = GeneralOperations.GameRandomNumberObject
    ''' <summary>
    ''' Counts updates down to the next side choice; because it starts at 0, the first update
    ''' already picks a side.
    ''' </summary>
    Private SideCounter As Integer
    ''' <summary>
    ''' 0 means walk right and 1 means walk left; the Mod 2 choice below only ever produces these
    ''' two values.
    ''' </summary>
    Private Side As Integer

    Sub New()
        Me.IsAffactedByArrow = True
        Me.IsAffactedByExplosion = True
        Me.CreatureType = CretureTypeEnum.CreatureType_RobotEnemy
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
        Me.CreatureWidth = 32
        Me.CreatureHeight = 32

        'Creature half width and half height variables for collision detection
        Me.HalfWidth = Me.CreatureWidth \ 2 - 0
        Me.HalfHeight = Me.CreatureHeight \ 2 - 0

        Me.IsAffectedByGravity = True
        Me.CanBounce = False
        Me.Gravity = 0.1
        Me.MaxGravity = 10

        'Set Sprite
        Me.CreatureSprites = GeneralOperations.GameSpritesObject.RobotSprite
        Me.CreatureSprites.CurrentFrameIndex = 1
    End Sub

    Public Overrides Sub UpdateLocation(ByVal Info As Object, ByVal UserInput As GameInputClass)
        If IsRendered = False Then Exit Sub
        Dim TmpTickCount As Integer

        If IsStanding = True Then
            ' Next(0, 1000) returns 0 to 999, so only 991 to 999 pass: 9 chances in 1000 per
            ' standing update.
            If R.Next(0, 1000) > 990 Then
                Me.AccY = -3.1

                'Play the sound only when the creature is on screen
                If Me.MapX < GeneralOperations.GameMapObject.ViewX1 Or Me.MapX > GeneralOperations.GameMapObject.ViewX2 Or Me.MapY < GeneralOperations.GameMapObject.ViewY1 Or Me.MapY > GeneralOperations.GameMapObject.ViewY2 Then

                Else
                    GeneralOperations.GameSoundsObject.RobotSound.Play()
                End If
            End If
        End If

        SideCounter -= 1
        If SideCounter <= 0 Then
            SideCounter = 300
            ' The values 0 to 9 hold five even and five odd numbers, so each side is equally
            ' likely.
            Side = R.Next(0, 10) Mod 2
        End If

        ' AccX is rebuilt from Side on every update rather than accumulated.
        Me.AccX = 0
        If Side = 0 Then
            Me.AccX = 2
            Me.Direction = CreatueXDirection.RightDirection
        End If
        If Side = 1 Then
            Me.AccX = -2
            Me.Direction = CreatueXDirection.LeftDirection
        End If

        'Set the render stage.
        If Me.IsStanding = False Then
            If Me.Direction = CreatueXDirection.LeftDirection Then
                Me.RenderStage = 3
            Else
                Me.RenderStage = 0
            End If
        ElseIf Me.AccX <> 0 Then
            ' Parsed as (MapX \ 5) Mod 3, this gives three walk frames that change every 5 map
            ' units; MapX 37 gives 7 Mod 3 = 1, which is stage 1, or 4 facing left with the offset
            ' of 3.
            TmpTickCount = Me.MapX \ 5 Mod 3
            If TmpTickCount = 0 Then Me.RenderStage = 0
            If TmpTickCount = 1 Then Me.RenderStage = 1
            If TmpTickCount = 2 Then Me.RenderStage = 2
            If Me.Direction = CreatueXDirection.LeftDirection Then Me.RenderStage += 3
        Else
            If Me.Direction = CreatueXDirection.LeftDirection Then
                Me.RenderStage = 3
            Else
                Me.RenderStage = 0
            End If
        End If

        'Call default updatelocation
        MyBase.UpdateLocation(Info, UserInput)
    End Sub
End Class
