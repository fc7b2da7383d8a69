''' <summary>
''' Heroine is a second playable character whose UpdateLocation runs once per update and changes
''' behaviour by ControlMode. She starts in wait-for-player mode. When the hero passed as Info
''' touches her, she switches to follow mode and copies that hero's position history from 100
''' entries back. In player mode she reads input, and pressing D4 hands control back to that hero.
''' An axe swing freezes her updates for 3 seconds and then breaks a breakable brick in front of
''' her. Base physics, choosing the animation frame and the running sound come after the mode step,
''' and RenderCreature blinks her while Unaffected is above zero.
''' </summary>
Public Class Heroine
    Inherits Hero

    ''' <summary>
    ''' She starts at map point (50,30) in wait-for-player mode and cannot switch players until
    ''' picked up. StandOnBlocks is left empty and five block types are solid.
    ''' </summary>
    Public Sub New()
        Me.IsAffactedByArrow = True
        Me.IsAffactedByExplosion = True
        Me.CreatureType = CretureTypeEnum.CreatureType_Heroine
        Me.IsRendered = True
        Me.MapX = 50
        Me.MapY = 30
        Me.AccY = 0
        Me.SolidBlocks = New List(Of MapBlockType)
        Me.StandOnBlocks = New List(Of MapBlockType)
        Me.SolidBlocks.Add(MapBlockType.BrickBlock)
        Me.SolidBlocks.Add(MapBlockType.RocksBlock)
        Me.SolidBlocks.Add(MapBlockType.GrassBlock)
        Me.SolidBlocks.Add(MapBlockType.BreakableBrick)
        Me.SolidBlocks.Add(MapBlockType.FactoryBrick)
        Me.Direction = CreatueXDirection.RightDirection
        Me.RenderStage = 0
        Me.CreatureWidth = 18
        Me.SpriteXShift = -2
        Me.CreatureHeight = 32
        ' Integer division gives 18 \ 2 = 9 and 32 \ 2 = 16.
        Me.HalfWidth = Me.CreatureWidth \ 2
        Me.HalfHeight = Me.CreatureHeight \ 2
        Me.IsAffectedByGravity = True
        Me.CanBounce = False
        ' Gravity 0.1 is capped at MaxGravity 10, a much faster fall than the hovercraft's 0.03
        ' capped at 0.5.
        Me.Gravity = 0.1
        Me.MaxGravity = 10
        Me.CreatureSprites = GeneralOperations.GameSpritesObject.HeroineSprite
        Me.CreatureSprites.CurrentFrameIndex = 1
        Me.RunningSound = GeneralOperations.GameSoundsObject.RunningSound
        Me.ControlMode = CreatureControlModeEnum.ControlModeWaitForPlayer
        Me.CanSwitchWithOtherPlayer = False
        Me.HeroAxeSprite = GeneralOperations.GameSpritesObject.HeroineAxeSprite
    End Sub

    ''' <summary>
    ''' This function will update the object location
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub UpdateLocation(ByVal Info As Object, ByVal UserInput As GameInputClass)
        ' While the axe is in use the whole update is skipped with Exit Sub, so she neither moves
        ' nor animates until 3000 ms have passed since IsUsingAxeTimeStamp. On the update where
        ' the time runs out, the rest of the method runs as normal.
        If Me.IsUsingAxe Then
            If Environment.TickCount - Me.IsUsingAxeTimeStamp > 3000 Then
                Me.IsUsingAxe = False
                ' The target tile lies 8 px ahead in her facing direction and 8 px below MapY,
                ' turned into 16 px tile indices. Example: MapX 100, MapY 40, facing right gives
                ' (108 \ 16, 48 \ 16) = tile (6,3). Only a BreakableBrick there becomes
                ' EmptyBlock, and any other tile is left alone.
                Dim tmpMapX As Long = Me.MapX
                Dim tmpMapY As Long = Me.MapY + 8
                If Me.Direction = CreatueXDirection.RightDirection Then
                    tmpMapX = Me.MapX + 8
                Else
                    tmpMapX = Me.MapX - 8
                End If
                tmpMapX = tmpMapX \ 16
                tmpMapY = tmpMapY \ 16
                If GeneralOperations.GameMapObject.GameMap(tmpMapX, tmpMapY) = MapBlockType.BreakableBrick Then
                    GeneralOperations.GameMapObject.GameMap(tmpMapX, tmpMapY) = MapBlockType.EmptyBlock
                End If
            Else : Exit Sub
            End If
        End If

        Dim RenderRunningSound As Boolean = False
        ' In demo mode no control mode is dispatched and only the facing follows the sign of AccX.
        ' An AccX of zero keeps the previous direction.
        If Me.IsInDemoMode Then
            If Me.AccX > 0 Then Me.Direction = CreatueXDirection.RightDirection
            If Me.AccX < 0 Then Me.Direction = CreatueXDirection.LeftDirection
        Else
            ' ControlModeSwithchedToPlayer matches none of these branches, so in that mode she
            ' reads no input but still gets base physics below.
            If Me.ControlMode = CreatureControlModeEnum.ControlModeFollowPlayer Then
                Me.UpdateLocationByFollow(Info)
            ElseIf Me.ControlMode = CreatureControlModeEnum.ControlModeWaitForPlayer Then
                Me.UpdateLocationByWaitForPlayer(Info)
            ElseIf Me.ControlMode = CreatureControlModeEnum.ControlModePlayer Then
                Me.UpdateLocationByPlayer(Info, UserInput)
            End If
        End If

        'unaffected
        Me.Unaffected -= 1
        ' Unaffected counts down by one per update and is clamped at 0. RenderCreature blinks her
        ' while it is positive.
        If Me.Unaffected < 0 Then Me.Unaffected = 0

        ' X is saved before any movement so that a change can switch on the running sound.
        Dim tmpMapX2 As Single = Me.MapX
        ' In follow mode the position and RenderStage come straight from the history item, so
        ' physics and frame selection are skipped. Running them would overwrite the copied frame.
        If Me.ControlMode <> CreatureControlModeEnum.ControlModeFollowPlayer Then
            'update base location
            Me.UpdateLocationBase(Info, UserInput)

            'renderstage
            If Not Me.IsStanding Then
                ' In the air she uses frame 7 facing left and frame 3 facing right.
                If Me.Direction = CreatueXDirection.LeftDirection Then 'left
                    Me.RenderStage = 7
                Else 'right
                    Me.RenderStage = 3
                End If
            Else
                If Me.AccX <> 0 Then
                    ' The walk cycle follows the X position, not time: every 20 px moves one step
                    ' through frames 2,0,2,1, and facing left adds 4. Example: MapX 75 gives 75 \
                    ' 20 = 3, and 3 Mod 4 = 3, so frame 1, or 5 facing left.
                    Dim TMP As Integer = (Me.MapX \ 20) Mod 4
                    If TMP = 0 Then Me.RenderStage = 2
                    If TMP = 1 Then Me.RenderStage = 0
                    If TMP = 2 Then Me.RenderStage = 2
                    If TMP = 3 Then Me.RenderStage = 1
                    If Me.Direction = CreatueXDirection.LeftDirection Then
                        Me.RenderStage += 4
                    End If
                Else
                    ' Standing still she uses frame 6 facing left and frame 2 facing right.
                    If Me.Direction = CreatueXDirection.LeftDirection Then 'left
                        Me.RenderStage = 6
                    Else
                        Me.RenderStage = 2
                    End If
                End If
            End If
        End If

        'set running sound
        If tmpMapX2 <> Me.MapX And Me.IsStanding Then
            ' The sound needs both a change in X during this update and standing. In follow mode X
            ' changes through the history copy, so a following heroine also plays it.
            RenderRunningSound = True
        End If
        ' Play and Stop are called only on a change of state, so a sound already playing is not
        ' restarted every update.
        If (RenderRunningSound = True) And (Not Me.RunningSound.IsPlaying) Then
            Me.RunningSound.Play()
        ElseIf (RenderRunningSound = False) And (Me.RunningSound.IsPlaying) Then
            Me.RunningSound.Stop()
        End If
    End Sub

    ''' <summary>
    ''' Input is turned into AccX, AccY, facing and weapon here. The actual movement is applied
    ''' afterwards by UpdateLocationBase in UpdateLocation.
    ''' </summary>
    Private Sub UpdateLocationByPlayer(ByVal Info As Object, ByVal UserINPUT As GameInputClass)
        'is player need to turn control
        If Me.CanSwitchWithOtherPlayer AndAlso AgateLib.InputLib.Keyboard.Keys(AgateLib.InputLib.KeyCode.D4) Then
            ' Info is cast to Hero and given player control. This object moves to a mode that the
            ' dispatch in UpdateLocation does not handle, so it stops reading input.
            If Info IsNot Nothing Then
                Dim HeroObject As Hero = CType(Info, Hero)
                HeroObject.ControlMode = CreatureControlModeEnum.ControlModePlayer
                Me.ControlMode = CreatureControlModeEnum.ControlModeSwithchedToPlayer
            End If
        End If

        'air
        If Me.CoveredWithWater Then
            ' Air counts down from 30000 ms, measured from AirCounter, which is reset on every
            ' update spent out of water. Example: after 31000 ms under water Air is -1000, and 5
            ' HP is lost on each update from then on.
            Me.Air = 30000 - (Environment.TickCount - Me.AirCounter)
            If Me.Air <= 0 Then
                Me.CurrentHP -= 5
            End If
        Else
            Me.Air = 30000
            Me.AirCounter = Environment.TickCount
        End If

        'change acc 
        If UserINPUT.IsUp Then
            ' The jump impulse is set only while standing, so a jump cannot be repeated in the
            ' air.
            If Me.IsStanding Then
                Me.AccY = -3.1
            End If
        End If

        ' AccX is reset on every update, so releasing the keys stops her. If right and left are
        ' both held, left wins because it is checked second. A shoe raises the speed from 3 to 4
        ' in either direction.
        Me.AccX = 0
        If UserINPUT.IsRight Then
            Me.AccX = 3
            If Me.HasShoe Then
                Me.AccX += 1
            End If
            Me.Direction = CreatueXDirection.RightDirection
        End If
        If UserINPUT.IsLeft Then
            Me.AccX = -3
            If Me.HasShoe Then
                Me.AccX -= 1
            End If
            Me.Direction = CreatueXDirection.LeftDirection
        End If

        'change weapon
        If UserINPUT.Is1 Then Me.CurrentWeapon = Box.BoxContent.Dynamite
        ' The Axe check tests ControlMode again because the D4 switch above can change the mode on
        ' this same update, which blocks choosing the Axe on the update she hands over control.
        If UserINPUT.Is2 Then Me.CurrentWeapon = Box.BoxContent.BounceingBomb
        If (Me.ControlMode = CreatureControlModeEnum.ControlModePlayer) AndAlso UserINPUT.Is6 Then Me.CurrentWeapon = Box.BoxContent.Axe
    End Sub

    ''' <summary>
    ''' The hero's history is read as a ring 100 entries behind its current index, with one wrap for
    ''' negative values. Example: index 30 with 200 entries gives 30 - 100 = -70, which becomes 130.
    ''' The wrapped index is in range only when the queue holds at least 100 items.
    ''' </summary>
    Private Sub UpdateLocationByFollow(ByVal Info As Object)
        Dim HeroObject As Hero = CType(Info, Hero)
        Dim TempIndex As Long = HeroObject.HistoryQueueIndex - 100
        If TempIndex < 0 Then TempIndex += HeroObject.HistoryQueue.Count
        Dim HistoryItemInfo As Hero.HistoryItem = HeroObject.HistoryQueue.Item(TempIndex)
        Me.MapX = HistoryItemInfo.MapX
        Me.MapY = HistoryItemInfo.MapY
        Me.IsStanding = HistoryItemInfo.IsStanding
        Me.RenderStage = HistoryItemInfo.RenderStage
    End Sub

    ''' <summary>
    ''' She waits until the hero's collision box overlaps hers, then changes to follow mode. Every
    ''' history entry is filled with her own current state, so following starts where she stands
    ''' instead of jumping to older hero positions. Both characters then become able to switch.
    ''' </summary>
    Private Sub UpdateLocationByWaitForPlayer(ByVal Info As Object)
        If Info IsNot Nothing Then
            Dim HeroObject As Hero = CType(Info, Hero)
            If HeroObject.DoesObjectCollideWithCreature(Me.MapX, Me.MapY, Me.CreatureWidth, Me.CreatureHeight) Then
                Me.ControlMode = CreatureControlModeEnum.ControlModeFollowPlayer
                'set history queue to overload with own player
                For Each tmpHistoryItem As Hero.HistoryItem In HeroObject.HistoryQueue
                    tmpHistoryItem.MapX = Me.MapX
                    tmpHistoryItem.MapY = Me.MapY
                    tmpHistoryItem.IsStanding = Me.IsStanding
                    tmpHistoryItem.RenderStage = Me.RenderStage
                Next
                Me.CanSwitchWithOtherPlayer = True
                HeroObject.CanSwitchWithOtherPlayer = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' This function will render the object
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub RenderCreature()
        ' While Unaffected is positive, drawing is skipped on even rounded values, so she appears
        ' on every other update.
        If Me.Unaffected > 0 Then
            If Math.Round(Me.Unaffected) Mod 2 = 0 Then
                Exit Sub
            End If
        End If
        MyBase.RenderCreature()
    End Sub
End Class
