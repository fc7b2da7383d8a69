' Drives a gravity-bound jumping enemy whose walking and jumping decisions come from a six-state
' FiniteStateMachine built in the constructor. UpdateLocation consults that machine at most once
' every 100 ms. When a consultation leaves the creature standing with a negative AccY, it plays
' the robot sound if the creature is on screen and stores a horizontal jump speed in JumpAcc. On
' every update it then turns that stored speed into AccX while rising, clamps AccX, and derives
' Direction and the sprite frame. Finally it hands movement to BaseCreature.UpdateLocation. Timer
' and JumpAcc carry state from one update to the next.
Imports AgateLib.DisplayLib
Imports Microsoft.DirectX.DirectInput
Imports System.Math
Imports AgateLib
Imports AgateLib.Sprites
Imports AgateLib.InputLib
Imports AgateLib.Geometry


Public Class Robot3Enemy
    Inherits BaseCreature

    'Rules for FSM Jump and Move
    Private R As Random = GeneralOperations.GameRandomNumberObject
    Private SideCounter As Integer
    Private Side As Integer
    ''' <summary>
    ''' TickCount of the last state-machine consultation; seeding it in the constructor makes the
    ''' first consultation wait 100 ms.
    ''' </summary>
    Private Timer As Long
    Private FSM As FiniteStateMachine
    ''' <summary>
    ''' Horizontal speed applied while rising after a jump; once a jump sets it, its magnitude is at
    ''' least 0.75, and nothing in this class clears it afterwards.
    ''' </summary>
    Private JumpAcc As Single

    Sub New()
        Me.IsAffactedByArrow = True
        Me.IsAffactedByExplosion = True
        Me.CreatureType = CretureTypeEnum.CreatureType_Robot3Enemy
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
        ' StandOnBlocks is left as an empty list rather than Nothing.
        Me.SolidBlocks.Add(MapBlockType.FactoryBrick) : Me.StandOnBlocks = New List(Of MapBlockType)

        'Some constants
        Me.Direction = CreatueXDirection.RightDirection

        'Render stage to RightDirection's FirstSprite
        Me.RenderStage = 0

        'Creature width and height variables
        Me.CreatureWidth = 32
        Me.CreatureHeight = 25

        'Creature half width and half height variables for collision detection
        Me.HalfWidth = Me.CreatureWidth \ 2 - 0
        ' Integer division: 32 \ 2 gives 16 and 25 \ 2 gives 12, so the odd height loses its half
        ' unit.
        Me.HalfHeight = Me.CreatureHeight \ 2 - 0

        Me.IsAffectedByGravity = True
        Me.CanBounce = False
        Me.Gravity = 0.1
        Me.MaxGravity = 10

        'Set Sprite
        Me.CreatureSprites = GeneralOperations.GameSpritesObject.Robot3Sprite
        Me.CreatureSprites.CurrentFrameIndex = 1

        'Timer
        Timer = Environment.TickCount
        ' Each FSMRule below gathers the entries for one state number from 0 to 5, and every
        ' entry's third argument is also one of 0 to 5. The FSMI_NoBlockInFront values are -50 in
        ' the even states and 50 in the odd states.
        FSM = New FiniteStateMachine
        Dim Rule001 As New FiniteStateMachine.FSMRule
        Dim Rule002 As New FiniteStateMachine.FSMRule
        Dim Rule003 As New FiniteStateMachine.FSMRule
        Dim Rule004 As New FiniteStateMachine.FSMRule
        Dim Rule005 As New FiniteStateMachine.FSMRule
        Dim Rule006 As New FiniteStateMachine.FSMRule

        'ACTION 0
        Rule001.CurrentState = 0
        Rule001.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_NextBlockAbove, FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_NoAction, 2, 0)
        Rule001.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_NoNextBlockBelow, FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_NoAction, 4, 0)
        Rule001.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_NoBlockInFront, FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_IncreaseAccX, 0, -50)
        Rule001.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_BlockInFront, FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_SetAccX, 1, 5)

        'ACTION 1
        Rule002.CurrentState = 1
        Rule002.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_NextBlockAbove, FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_NoAction, 3, 5)
        Rule002.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_NoNextBlockBelow, FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_NoAction, 5, 0)
        Rule002.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_NoBlockInFront, FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_IncreaseAccX, 1, 50)
        Rule002.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_BlockInFront, FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_SetAccX, 0, -5)

        'ACTION 2
        Rule003.CurrentState = 2
        ' States 2 to 5 list FSMI_Random_ON first; the entries in states 2 and 3 are the only
        ' FSMA_Jump entries in this machine.
        Rule003.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_Random_ON, FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_Jump, 0, -400)
        Rule003.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_NoBlockInFront, FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_IncreaseAccX, 0, -50)
        Rule003.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_BlockInFront, FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_SetAccX, 1, 30)

        'ACTION 3
        Rule004.CurrentState = 3
        Rule004.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_Random_ON, FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_Jump, 0, -400)
        Rule004.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_NoBlockInFront, FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_IncreaseAccX, 1, 50)
        Rule004.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_BlockInFront, FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_SetAccX, 0, -20)

        'ACTION 4
        Rule005.CurrentState = 4
        Rule005.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_Random_ON, FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_SetAccX, 1, 20)
        Rule005.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_NoBlockInFront, FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_IncreaseAccX, 2, -50)
        Rule005.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_BlockInFront, FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_SetAccX, 1, 20)

        'ACTION 5
        Rule006.CurrentState = 5
        Rule006.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_Random_ON, FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_SetAccX, 0, -20)
        Rule006.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_NoBlockInFront, FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_IncreaseAccX, 3, 50)
        Rule006.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_BlockInFront, FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_SetAccX, 0, -20)

        FSM.RuleList.Add(Rule001)
        FSM.RuleList.Add(Rule002)
        FSM.RuleList.Add(Rule003)
        FSM.RuleList.Add(Rule004)
        FSM.RuleList.Add(Rule005)
        FSM.RuleList.Add(Rule006)
        FSM.RandomFactor = 30
        ' Masking with Integer.MaxValue clears the sign bit, which TickCount sets after long
        ' uptime, so Mod 2 yields only 0 or 1; a tick count of 12345 starts the machine in state
        ' 1.
        FSM.CurrentState = (Environment.TickCount And Integer.MaxValue) Mod 2

        'Left or Right
        Me.Direction = CreatueXDirection.RightDirection
        Me.AccX = 0
    End Sub

    ''' <summary>
    ''' Runs once per game update; a creature with IsRendered False skips even the base update.
    ''' </summary>
    Public Overrides Sub UpdateLocation(ByVal Info As Object, ByVal UserInput As GameInputClass)
        If IsRendered = False Then Exit Sub
        Dim TmpTickCount As Integer

        ' Throttles decisions so the machine is consulted at most once every 100 ms, while the
        ' movement and frame code below still runs on every update.
        If (Environment.TickCount - Timer) > 100 Then
            FSM.UpdateCreatureAction(Me, GeneralOperations.GameCreaturesObject, GeneralOperations.GameMapObject, R, GeneralOperations.GameTimeObject)
            ' A negative AccY while still standing marks a jump that has not yet left the ground;
            ' that is when the sound plays and the jump speed is captured.
            If Me.IsStanding = True And Me.AccY < 0 Then
                'Play the sound only when the creature is on screen
                If Me.MapX < GeneralOperations.GameMapObject.ViewX1 Or Me.MapX > GeneralOperations.GameMapObject.ViewX2 Or Me.MapY < GeneralOperations.GameMapObject.ViewY1 Or Me.MapY > GeneralOperations.GameMapObject.ViewY2 Then

                Else
                    GeneralOperations.GameSoundsObject.RobotSound.Play()
                End If
                'Keep the horizontal speed of the jump
                JumpAcc = Me.AccX

                ' Raises a slow take-off to at least 0.75 and keeps the sign of AccX: -0.3 gives
                ' -0.75, 1.2 stays 1.2, and 0 gives +0.75 because zero is not negative.
                If Math.Abs(JumpAcc) < 0.75 Then
                    JumpAcc = 0.75F

                    If Me.AccX < 0 Then
                        JumpAcc = -JumpAcc
                    End If
                End If

            End If
            ' Reset after every consultation, whether or not a jump happened.
            Timer = Environment.TickCount
        End If

        'If we are in the air then accelerate him straight away
        If Me.IsStanding = False And Me.AccY < 0 Then
            'If we made a jump , accelerate from his previous direction vector else
            If Me.JumpAcc <> 0 Then
                ' JumpAcc is zero only before the first jump, so the facing-based 0.75 fallbacks
                ' below apply only until then.
                Me.AccX = Me.JumpAcc
            ElseIf Me.Direction = CreatueXDirection.LeftDirection Then
                Me.AccX = -0.75
            Else
                Me.AccX = 0.75
            End If
        End If

        'If he starts accelerating too much , set him back
        If Me.AccX > 0 And Me.AccX > 2 Then Me.AccX = 2
        ' Limits AccX to the range -2 through 2 after both the machine and the jump code have set
        ' it, so a captured jump speed of 3.5 is applied as 2.
        If Me.AccX < 0 And Me.AccX < -2 Then Me.AccX = -2

        'Set a new start of movement , the stage is not depended only by where you are facing , 
        'but it also depends on your previous x direction [because if you are falling , you do not have any direction]
        If Me.AccX > 0 Then Me.Direction = CreatueXDirection.RightDirection
        ' With AccX exactly zero neither line runs, and the previous Direction is kept.
        If Me.AccX < 0 Then Me.Direction = CreatueXDirection.LeftDirection

        'Set the render stage.
        If Me.IsStanding = False Then
            If Me.Direction = CreatueXDirection.LeftDirection Then
                Me.RenderStage = 4
            Else
                Me.RenderStage = 0
            End If
        ElseIf Me.AccX <> 0 Then
            ' \ binds tighter than Mod, so this is (MapX \ 5) Mod 4, and the walk frame advances
            ' every 5 map units through 0 to 3; MapX 37 gives 7 Mod 4 = 3, which is stage 3, or 7
            ' facing left.
            TmpTickCount = Me.MapX \ 5 Mod 4
            If TmpTickCount = 0 Then Me.RenderStage = 0
            If TmpTickCount = 1 Then Me.RenderStage = 1
            If TmpTickCount = 2 Then Me.RenderStage = 2
            If TmpTickCount = 3 Then Me.RenderStage = 3
            ' Left-facing stages sit 4 above the right-facing ones, as in the airborne and idle
            ' cases.
            If Me.Direction = CreatueXDirection.LeftDirection Then Me.RenderStage += 4
        Else
            If Me.Direction = CreatueXDirection.LeftDirection Then
                Me.RenderStage = 4
            Else
                Me.RenderStage = 0
            End If
        End If

        'Call default updatelocation
        MyBase.UpdateLocation(Info, UserInput)
    End Sub

End Class
