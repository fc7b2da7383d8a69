''' <summary>
''' Defines six enemy creatures that extend BaseCreature. Each constructor fills in the collision
''' block lists, a box size with half sizes, gravity settings and a sprite set from
''' GameSpritesObject. Each UpdateLocation override picks AccX, AccY, Direction and a RenderStage
''' frame index, then hands off to MyBase.UpdateLocation. Three classes build a FiniteStateMachine
''' from FSMRule sets keyed by CurrentState 0 to 5 and step it on an Environment.TickCount timer
''' rather than on every update. The others decide movement directly from the shared
''' GameRandomNumberObject, per-instance counters, IsStanding and, for PresistantEnemy, the Hero
''' passed in as Info.
''' </summary>
Public Class FlyingRobot2Enemy : Inherits BaseCreature
    ''' <summary>
    ''' Points at the shared GameRandomNumberObject instead of a new Random, so every draw here
    ''' advances the same sequence the rest of the game uses.
    ''' </summary>
    Dim R As Random = GameRandomNumberObject
    Dim ModeCounter As Integer = 0
    ''' <summary>
    ''' Start of the current FSM interval in Environment.TickCount milliseconds; UpdateLocation
    ''' compares against it and resets it after each FSM step.
    ''' </summary>
    Dim FlyingStartTime As Long
    Dim HandingStartTime As Long
    Dim FSM As FiniteStateMachine

    Sub New()

        IsAffactedByArrow = True
        IsAffactedByExplosion = True
        CreatureType = CretureTypeEnum.CreatureType_FlyingRobot2
        HPEffect = 10
        IsRendered = True
        MapX = 50
        MapY = 30

        ' WaterBlock counts as solid for this flyer, unlike FlyingRobot3Enemy; StandOnBlocks is
        ' created but left empty.
        SolidBlocks = New List(Of MapBlockType)
        StandOnBlocks = New List(Of MapBlockType)

        SolidBlocks.Add(MapBlockType.BrickBlock)
        SolidBlocks.Add(MapBlockType.RocksBlock)
        SolidBlocks.Add(MapBlockType.GrassBlock)
        SolidBlocks.Add(MapBlockType.WaterBlock)
        SolidBlocks.Add(MapBlockType.BreakableBrick)
        SolidBlocks.Add(MapBlockType.FactoryBrick)


        RenderStage = 0
        CreatureWidth = 32
        CreatureHeight = 32
        ' Integer division, so 32 \ 2 gives 16; odd sizes round down.
        HalfWidth = CreatureWidth \ 2
        HalfHeight = CreatureHeight \ 2


        IsAffectedByGravity = False
        CanBounce = True
        Gravity = 0.1
        MaxGravity = 10
        CreatureSprites = GameSpritesObject.FlyingRobot2Sprite
        CreatureSprites.CurrentFrameIndex = 1
        SpriteXShift = 0
        SpriteYShift = 0
        ' Seeding the timer at construction means the first FSM step comes about one second after
        ' the creature is created, not on its first update.
        FlyingStartTime = Environment.TickCount


        ' Six rule sets are registered for states 0 to 5. States 0 to 2 each branch on the random
        ' ON/OFF inputs, and states 3, 4 and 5 each hold a single block-sensing rule with
        ' FSMA_NoAction.
        FSM = New FiniteStateMachine
        FSM.CurrentState = 0
        FSM.RandomFactor = 50
        Dim R0, R1, R2, R3, R4, R5 As FiniteStateMachine.FSMRule
        R0 = New FiniteStateMachine.FSMRule With {.CurrentState = 0}
        R0.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_Random_ON,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_SetAccY,
                      1, 0)
        R0.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_Random_OFF,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_SetAccX,
                      2, 0)

        FSM.RuleList.Add(R0)

        R1 = New FiniteStateMachine.FSMRule With {.CurrentState = 1}
        R1.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_Random_ON,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_SetAccX,
                      3, 100)
        R1.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_Random_OFF,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_SetAccX,
                      3, -100)

        FSM.RuleList.Add(R1)

        R2 = New FiniteStateMachine.FSMRule With {.CurrentState = 2}
        R2.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_Random_ON,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_SetAccY,
                      4, -100)
        R2.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_Random_OFF,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_SetAccY,
                      5, 100)

        FSM.RuleList.Add(R2)

        R3 = New FiniteStateMachine.FSMRule With {.CurrentState = 3}
        R3.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_BlockInFront,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_NoAction,
                      0, 0)

        FSM.RuleList.Add(R3)
        R4 = New FiniteStateMachine.FSMRule With {.CurrentState = 4}
        R4.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_BlockAbove,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_NoAction,
                      0, 0)

        FSM.RuleList.Add(R4)
        R5 = New FiniteStateMachine.FSMRule With {.CurrentState = 5}
        R5.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_BlockBelow,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_NoAction,
                      0, 0)

        FSM.RuleList.Add(R5)


    End Sub
    Public Overrides Sub UpdateLocation(ByVal Info As Object, ByVal UserInput As GameInputClass)


        ' The FSM runs at most once per 1000 ms; between steps AccX and AccY keep whatever the
        ' last step left.
        If Environment.TickCount - FlyingStartTime > 1000 Then
            ' IsStanding is forced to True on each tick that steps, immediately before the FSM
            ' reads this creature.
            IsStanding = True
            FSM.UpdateCreatureAction(Me, GameCreaturesObject, GameMapObject, R, GameTimeObject)
            FlyingStartTime = Environment.TickCount
        End If

        ' Direction follows the sign of AccX; an AccX of exactly 0 leaves the previous facing.
        If AccX > 0 Then Direction = CreatueXDirection.RightDirection
        If AccX < 0 Then Direction = CreatueXDirection.LeftDirection
        ' Masking with Integer.MaxValue clears the sign bit, so a negative TickCount still gives a
        ' frame of 0 to 3 (VB's Mod would give -1 for -5 Mod 4).
        RenderStage = (Environment.TickCount And Integer.MaxValue) Mod 4
        ' The base update runs last, so the accelerations, facing and frame chosen above are what
        ' it sees this frame.
        MyBase.UpdateLocation(Info, UserInput)


    End Sub

End Class


''' <summary>
''' Same rule table and one-second FSM stepping as FlyingRobot2Enemy, plus a small per-update chance
''' of dropping a bouncing bomb.
''' </summary>
Public Class FlyingRobot3Enemy : Inherits BaseCreature
    Dim R As Random = GameRandomNumberObject
    Dim SideCounter As Integer
    Dim Side As Integer
    Dim Timer As Long
    Dim FSM As FiniteStateMachine
    Dim JumpAcc As Single
    Dim FlyingStartTime As Long

    Sub New()

        IsAffactedByArrow = True
        IsAffactedByExplosion = True
        CreatureType = CretureTypeEnum.CreatureType_FlyingRobot3
        HPEffect = 10
        IsRendered = True
        MapX = 50
        MapY = 30
        AccY = 0

        ' WaterBlock is left out here, so water is not solid for this flyer.
        SolidBlocks = New List(Of MapBlockType)

        SolidBlocks.Add(MapBlockType.BrickBlock)
        SolidBlocks.Add(MapBlockType.RocksBlock)
        SolidBlocks.Add(MapBlockType.GrassBlock)
        SolidBlocks.Add(MapBlockType.BreakableBrick)
        SolidBlocks.Add(MapBlockType.FactoryBrick)
        StandOnBlocks = New List(Of MapBlockType)

        Direction = CreatueXDirection.RightDirection
        RenderStage = 0
        CreatureWidth = 32
        CreatureHeight = 32
        HalfWidth = CreatureWidth \ 2
        HalfHeight = CreatureHeight \ 2


        IsAffectedByGravity = False
        CanBounce = True
        Gravity = 0.1
        MaxGravity = 10
        CreatureSprites = GameSpritesObject.FlyingRobot3Sprite
        CreatureSprites.CurrentFrameIndex = 1

        ' Timer is set alongside FlyingStartTime, but UpdateLocation gates the FSM on
        ' FlyingStartTime alone.
        Timer = Environment.TickCount
        FlyingStartTime = Environment.TickCount


        ' A separate copy of FlyingRobot2Enemy's rule table; editing one class does not change the
        ' other.
        FSM = New FiniteStateMachine
        FSM.CurrentState = 0
        FSM.RandomFactor = 50
        Dim R0, R1, R2, R3, R4, R5 As FiniteStateMachine.FSMRule
        R0 = New FiniteStateMachine.FSMRule With {.CurrentState = 0}
        R0.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_Random_ON,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_SetAccY,
                      1, 0)
        R0.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_Random_OFF,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_SetAccX,
                      2, 0)

        FSM.RuleList.Add(R0)

        R1 = New FiniteStateMachine.FSMRule With {.CurrentState = 1}
        R1.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_Random_ON,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_SetAccX,
                      3, 100)
        R1.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_Random_OFF,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_SetAccX,
                      3, -100)

        FSM.RuleList.Add(R1)

        R2 = New FiniteStateMachine.FSMRule With {.CurrentState = 2}
        R2.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_Random_ON,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_SetAccY,
                      4, -100)
        R2.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_Random_OFF,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_SetAccY,
                      5, 100)

        FSM.RuleList.Add(R2)

        R3 = New FiniteStateMachine.FSMRule With {.CurrentState = 3}
        R3.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_BlockInFront,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_NoAction,
                      0, 0)

        FSM.RuleList.Add(R3)
        R4 = New FiniteStateMachine.FSMRule With {.CurrentState = 4}
        R4.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_BlockAbove,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_NoAction,
                      0, 0)

        FSM.RuleList.Add(R4)
        R5 = New FiniteStateMachine.FSMRule With {.CurrentState = 5}
        R5.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_BlockBelow,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_NoAction,
                      0, 0)

        FSM.RuleList.Add(R5)


    End Sub
    Public Overrides Sub UpdateLocation(ByVal Info As Object, ByVal UserInput As GameInputClass)


        ' Same one-second gate and forced IsStanding as FlyingRobot2Enemy before each FSM step.
        If Environment.TickCount - FlyingStartTime > 1000 Then
            IsStanding = True
            FSM.UpdateCreatureAction(Me, GameCreaturesObject, GameMapObject, R, GameTimeObject)
            FlyingStartTime = Environment.TickCount
        End If

        If AccX > 0 Then Direction = CreatueXDirection.RightDirection
        If AccX < 0 Then Direction = CreatueXDirection.LeftDirection
        RenderStage = (Environment.TickCount And Integer.MaxValue) Mod 4
        'Lay bomb
        If R.Next(0, 2000) > 1995 Then
            ' Rnd() is VB's own generator, separate from R, and returns 0 up to but not including
            ' 1, so the third argument lies above -2 and at most 2; a draw of 0.25 gives 1.
            Dim b As New IgnitedEnemyBouncingBomb(MapX, MapY, 2 - (Rnd() * 4), 0.1)
            ' The bomb is added to both DynamiteAndBombList and AllCreatureList on
            ' GameCreaturesObject, so each list that the creature manager keeps holds it.
            With GameCreaturesObject
                .DynamiteAndBombList.Add(b)
                .AllCreatureList.Add(b)
            End With
        End If
        ' The bomb is spawned before the base update, at this frame's MapX and MapY.
        MyBase.UpdateLocation(Info, UserInput)

    End Sub

End Class

''' <summary>
''' No FSM: random accelerations are drawn at construction and redrawn every ten seconds, with
''' gravity off and bouncing on.
''' </summary>
Public Class FlyingRobotEnemy : Inherits BaseCreature
    Dim R As Random = GameRandomNumberObject
    Dim ModeCounter As Integer = 0
    ''' <summary>
    ''' Field initializers run in declaration order before Sub New's body, so R must be declared
    ''' above this line. RndTime lies in 250 to 299, and RndTimeX2 in 500 to 598.
    ''' </summary>
    Dim RndTime As Long = 250 + R.Next(0, 50)
    Dim RndTimeX2 As Long = RndTime * 2
    Dim FlyingStartTime As Long
    Dim HandingStartTime As Long

    Sub New()

        IsAffactedByArrow = True
        IsAffactedByExplosion = True
        CreatureType = CretureTypeEnum.CreatureType_FlyingRobot
        HPEffect = 10
        IsRendered = True
        MapX = 50
        MapY = 30
        ' R.Next(0, 1000) gives 0 to 999, so the result lies from -0.998 up to 1.0: a draw of 0
        ' gives 1.0, and 999 gives -499/500.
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
        CreatureWidth = 32
        CreatureHeight = 32
        HalfWidth = CreatureWidth \ 2
        HalfHeight = CreatureHeight \ 2


        IsAffectedByGravity = False
        CanBounce = True
        Gravity = 0.1
        MaxGravity = 10
        CreatureSprites = GameSpritesObject.FlyingRobotSprite
        CreatureSprites.CurrentFrameIndex = 1
        SpriteXShift = 0
        SpriteYShift = 0
        FlyingStartTime = Environment.TickCount

    End Sub
    Public Overrides Sub UpdateLocation(ByVal Info As Object, ByVal UserInput As GameInputClass)

        ' The frame is picked before the redraw check, with the same sign-bit mask as the other
        ' flyers.
        RenderStage = (Environment.TickCount And Integer.MaxValue) Mod 4

        ' Every 10000 ms both accelerations are redrawn at 1.5 times the constructor range, from
        ' about -1.497 to 1.5.
        If Environment.TickCount - FlyingStartTime > 10000 Then
            AccY = (500 - R.Next(0, 1000)) / 500 * 1.5
            AccX = (500 - R.Next(0, 1000)) / 500 * 1.5
            ' R.Next(1, 1000) gives 1 to 999, and 500 or more is 500 of 999 draws. Half of the
            ' negative AccY draws are flipped positive, so AccY ends up non-negative about 75% of
            ' the time.
            If R.Next(1, 1000) >= 500 Then If AccY < 0 Then AccY = -AccY
            FlyingStartTime = Environment.TickCount
        End If

        MyBase.UpdateLocation(Info, UserInput)

    End Sub

End Class

''' <summary>
''' Gravity-bound walker that hops at random and drifts sideways only while airborne, changing sides
''' every 500 updates.
''' </summary>
Public Class MonkeyEnemy : Inherits BaseCreature
    Dim R As Random = GameRandomNumberObject
    ''' <summary>
    ''' Starts at 0, so the first update immediately draws a Side.
    ''' </summary>
    Dim SideCounter As Integer = 0
    Dim Side As Integer

    Sub New()

        IsAffactedByArrow = True
        IsAffactedByExplosion = True
        CreatureType = CretureTypeEnum.CreatureType_Monkey
        HPEffect = 2
        IsRendered = True
        MapX = 50
        MapY = 30
        AccY = 0

        SolidBlocks = New List(Of MapBlockType)
        StandOnBlocks = New List(Of MapBlockType)

        SolidBlocks.Add(MapBlockType.BrickBlock)
        SolidBlocks.Add(MapBlockType.RocksBlock)
        SolidBlocks.Add(MapBlockType.GrassBlock)
        SolidBlocks.Add(MapBlockType.BreakableBrick)
        SolidBlocks.Add(MapBlockType.FactoryBrick)
        ' TreeBranches is the only StandOnBlocks entry in these classes, so this creature can rest
        ' on branches that are not solid to it.
        StandOnBlocks.Add(MapBlockType.TreeBranches)

        Direction = CreatueXDirection.RightDirection
        RenderStage = 0
        ' The 25x26 box gives HalfWidth 12 and HalfHeight 13 by integer division; SpriteXShift
        ' below offsets the sprite relative to that box.
        CreatureWidth = 25
        CreatureHeight = 26
        HalfWidth = CreatureWidth \ 2
        HalfHeight = CreatureHeight \ 2


        IsAffectedByGravity = True
        CanBounce = False
        Gravity = 0.1
        MaxGravity = 10
        CreatureSprites = GameSpritesObject.MonkeySprite
        CreatureSprites.CurrentFrameIndex = 1
        SpriteXShift = -4

    End Sub
    Public Overrides Sub UpdateLocation(ByVal Info As Object, ByVal UserInput As GameInputClass)


        ' While standing, R.Next(0, 1000) above 990 means 991 to 999: 9 in 1000 per update,
        ' setting an upward AccY of -5.
        If IsStanding Then
            If R.Next(0, 1000) > 990 Then AccY = -5
        End If
        ' SideCounter counts updates, not time. At 0 it reloads to 500 and redraws Side; R.Next(0,
        ' 10) Mod 2 gives 0 or 1 with five values each.
        SideCounter -= 1

        If SideCounter <= 0 Then
            SideCounter = 500
            Side = R.Next(0, 10) Mod 2
        End If
        ' AccX is cleared on every update, so sideways speed of 2.5 applies only while airborne; a
        ' standing monkey just faces its Side.
        AccX = 0
        If Side = 0 Then
            If Not IsStanding Then
                AccX = 2.5
            Else
                AccX = 0
            End If
            Direction = CreatueXDirection.RightDirection
        End If
        If Side = 1 Then
            If Not IsStanding Then
                AccX = -2.5
            Else
                AccX = 0
            End If
            Direction = CreatueXDirection.LeftDirection
        End If


        ' Frame index: 0 or 2 while in the air, and 1 or 3 while standing, with the higher value
        ' used when facing left.
        If Not IsStanding Then
            If Direction = CreatueXDirection.LeftDirection Then
                RenderStage = 2
            Else
                RenderStage = 0
            End If

        Else
            If Direction = CreatueXDirection.LeftDirection Then
                RenderStage = 3
            Else
                RenderStage = 1
            End If
        End If

        MyBase.UpdateLocation(Info, UserInput)

    End Sub

End Class

''' <summary>
''' Ground enemy that heads toward the Hero, re-aiming every 201 to 299 updates, and jumps far more
''' often when its MapY is greater than the Hero's.
''' </summary>
Public Class PresistantEnemy : Inherits BaseCreature
    Dim R As Random = GameRandomNumberObject
    Dim SideCounter As Integer = 0
    Dim Side As Integer
    Sub New()

        IsAffactedByArrow = True
        IsAffactedByExplosion = True
        CreatureType = CretureTypeEnum.CreatureType_PresistantEnemy
        HPEffect = 15
        IsRendered = True
        MapX = 50
        MapY = 30
        AccY = 0

        SolidBlocks = New List(Of MapBlockType)

        SolidBlocks.Add(MapBlockType.BrickBlock)
        SolidBlocks.Add(MapBlockType.RocksBlock)
        SolidBlocks.Add(MapBlockType.GrassBlock)
        SolidBlocks.Add(MapBlockType.BreakableBrick)
        SolidBlocks.Add(MapBlockType.FactoryBrick)
        StandOnBlocks = New List(Of MapBlockType)

        Direction = CreatueXDirection.RightDirection
        RenderStage = 0
        CreatureWidth = 25
        CreatureHeight = 32
        HalfWidth = CreatureWidth \ 2
        HalfHeight = CreatureHeight \ 2
        IsAffectedByGravity = True
        CanBounce = False
        Gravity = 0.1
        MaxGravity = 10
        CreatureSprites = GameSpritesObject.PresistantEnemySprite
        CreatureSprites.CurrentFrameIndex = 1

    End Sub
    Public Overrides Sub UpdateLocation(ByVal Info As Object, ByVal UserInput As GameInputClass)
        ' Info must be the Hero: any other object throws InvalidCastException at CType, and
        ' Nothing fails at MyHero.MapY below.
        Dim MyHero As Hero = CType(Info, Hero)
        Dim Tmp As Integer
        'Critter Status

        If IsStanding Then
            ' With a larger MapY than the Hero, 901 to 999 pass (99 in 1000 per update) for AccY
            ' -3.1; otherwise only 996 to 999 pass (4 in 1000) for AccY -3.
            If MapY > MyHero.MapY Then
                If R.Next(0, 1000) > 900 Then AccY = -3.1
            Else
                If R.Next(0, 1000) > 995 Then AccY = -3
            End If
        End If
        SideCounter -= 1

        If SideCounter <= 0 Then
            ' R.Next(1, 100) gives 1 to 99, so the next re-aim comes after 201 to 299 updates.
            SideCounter = R.Next(1, 100) + 200
            ' The Hero at a larger MapX picks Side 0 (right); equal or smaller MapX picks Side 1
            ' (left).
            If MapX < MyHero.MapX Then
                Side = 0
            Else
                Side = 1
            End If
        End If
        ' Side is always 0 or 1, so AccX ends up at 2 or -2 on every update, whether standing or
        ' airborne.
        AccX = 0
        If Side = 0 Then
            AccX = 2
            Direction = CreatueXDirection.RightDirection
        End If
        If Side = 1 Then
            AccX = -2
            Direction = CreatueXDirection.LeftDirection
        End If

        ' Airborne frames are 3 facing right and 7 facing left.
        If Not IsStanding Then
            If Direction = CreatueXDirection.LeftDirection Then
                RenderStage = 7
            Else
                RenderStage = 3
            End If
        Else
            If AccX <> 0 Then
                ' \ binds tighter than Mod, so this is (CInt(MapX) \ 10) Mod 4. For example, MapX
                ' 137 gives 13 Mod 4 = 1, so frame 0. The walk cycles 2, 0, 2, 1 every 10 map
                ' units. A negative MapX gives a negative Tmp that matches no case, so RenderStage
                ' keeps its last value.
                Tmp = CInt(MapX) \ 10 Mod 4
                If Tmp = 0 Then
                    RenderStage = 2
                End If
                If Tmp = 1 Then
                    RenderStage = 0
                End If
                If Tmp = 2 Then
                    RenderStage = 2
                End If
                If Tmp = 3 Then
                    RenderStage = 1
                End If

                ' Left-facing walk frames are the right-facing ones plus 4, giving 6, 4, 6, 5.
                If Direction = CreatueXDirection.LeftDirection Then
                    RenderStage += 4
                End If
            Else
                If Direction = CreatueXDirection.LeftDirection Then
                    RenderStage = 6
                Else
                    RenderStage = 2
                End If
            End If
        End If


        MyBase.UpdateLocation(Info, UserInput)

    End Sub

End Class

''' <summary>
''' Gravity-bound robot driven by an FSM that is stepped every 100 ms, with horizontal speed held
''' during each rise and limited to ±2.
''' </summary>
Public Class Robot2Enemy : Inherits BaseCreature
    Dim R As Random = GameRandomNumberObject
    Dim SideCounter As Integer
    Dim Side As Integer
    Dim Timer As Long
    Dim FSM As FiniteStateMachine
    ''' <summary>
    ''' Horizontal acceleration captured when a jump starts and replayed while rising; it stays 0
    ''' until the first jump.
    ''' </summary>
    Dim JumpAcc As Single


    Sub New()

        IsAffactedByArrow = True
        IsAffactedByExplosion = True
        CreatureType = CretureTypeEnum.CreatureType_Robot2Enemy
        HPEffect = 10
        IsRendered = True
        MapX = 50
        MapY = 30
        AccY = 0

        SolidBlocks = New List(Of MapBlockType)

        SolidBlocks.Add(MapBlockType.BrickBlock)
        SolidBlocks.Add(MapBlockType.RocksBlock)
        SolidBlocks.Add(MapBlockType.GrassBlock)
        SolidBlocks.Add(MapBlockType.BreakableBrick)
        SolidBlocks.Add(MapBlockType.FactoryBrick)
        StandOnBlocks = New List(Of MapBlockType)

        Direction = CreatueXDirection.RightDirection
        RenderStage = 0
        CreatureWidth = 32
        CreatureHeight = 32
        HalfWidth = CreatureWidth \ 2
        HalfHeight = CreatureHeight \ 2
        IsAffectedByGravity = True
        CanBounce = False
        Gravity = 0.1
        MaxGravity = 10
        CreatureSprites = GameSpritesObject.Robot2Sprite
        CreatureSprites.CurrentFrameIndex = 1
        Timer = Environment.TickCount


        ' All six state rule sets are built first and added to RuleList in state order 0 to 5.
        ' CurrentState is not set here, unlike the flying robots, so it keeps whatever
        ' FiniteStateMachine starts with.
        FSM = New FiniteStateMachine
        Dim R0, R1, R2, R3, R4, R5 As FiniteStateMachine.FSMRule
        R0 = New FiniteStateMachine.FSMRule With {.CurrentState = 0}
        R0.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_NextBlockAbove,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_NoAction,
                      2, 0)
        R0.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_NoNextBlockBelow,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_NoAction,
                      4, 0)
        R0.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_NoBlockInFront,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_IncreaseAccX,
                      0, -20)
        R0.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_BlockInFront,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_SetAccX,
                      1, 5)

        R1 = New FiniteStateMachine.FSMRule With {.CurrentState = 1}
        R1.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_NextBlockAbove,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_NoAction,
                      3, 5)
        R1.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_NoNextBlockBelow,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_NoAction,
                      5, 0)
        R1.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_NoBlockInFront,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_IncreaseAccX,
                      1, 20)
        R1.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_BlockInFront,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_SetAccX,
                      0, -5)

        R2 = New FiniteStateMachine.FSMRule With {.CurrentState = 2}

        R2.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_Random_ON,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_Jump,
                      0, -400)

        R2.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_NoBlockInFront,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_IncreaseAccX,
                      0, -20)
        R2.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_BlockInFront,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_SetAccX,
                      1, 30)


        R3 = New FiniteStateMachine.FSMRule With {.CurrentState = 3}

        R3.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_Random_ON,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_Jump,
                      0, -400)
        R3.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_NoBlockInFront,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_IncreaseAccX,
                      1, 20)
        R3.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_BlockInFront,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_SetAccX,
                      0, -20)

        R4 = New FiniteStateMachine.FSMRule With {.CurrentState = 4}

        R4.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_Random_ON,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_SetAccX,
                      1, 20)
        R4.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_NoBlockInFront,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_IncreaseAccX,
                      2, -20)
        R4.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_BlockInFront,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_SetAccX,
                      1, 20)

        R5 = New FiniteStateMachine.FSMRule With {.CurrentState = 5}

        R5.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_Random_ON,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_SetAccX,
                      0, -20)
        R5.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_NoBlockInFront,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_IncreaseAccX,
                      3, 20)
        R5.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_BlockInFront,
                      FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_SetAccX,
                      0, -20)

        FSM.RuleList.Add(R0)
        FSM.RuleList.Add(R1)
        FSM.RuleList.Add(R2)
        FSM.RuleList.Add(R3)
        FSM.RuleList.Add(R4)
        FSM.RuleList.Add(R5)

        ' RandomFactor is 70 here against 50 for the flyers, and it is set after the rules are
        ' registered.
        FSM.RandomFactor = 70

    End Sub
    Public Overrides Sub UpdateLocation(ByVal Info As Object, ByVal UserInput As GameInputClass)
        Dim Tmp As Integer

        ' A creature that is not rendered skips both the FSM and the base update, so it is frozen
        ' until IsRendered becomes True.
        If Not IsRendered Then Exit Sub
        ' Timer gates FSM steps to one per more than 100 ms, and it is reset after each step.
        If Environment.TickCount - Timer > 100 Then
            FSM.UpdateCreatureAction(Me, GameCreaturesObject, GameMapObject, R, GameTimeObject)
            ' Still standing but with negative AccY after the FSM step means a jump has just been
            ' set up on the ground.
            If IsStanding And AccY < 0 Then
                ' The robot sound plays only when MapX and MapY fall inside the view rectangle,
                ' bounds included; the empty Then branch covers positions outside it.
                If MapX < GameMapObject.ViewX1 Or MapX > GameMapObject.ViewX2 Or MapY < GameMapObject.ViewY1 Or MapY > GameMapObject.ViewY2 Then
                Else
                    GameSoundsObject.RobotSound.Play()
                End If
                ' JumpAcc keeps AccX's sign with a magnitude of at least 0.75: -0.3 becomes -0.75,
                ' and 0 becomes +0.75 because the sign test needs AccX below 0.
                JumpAcc = AccX
                If Math.Abs(JumpAcc) < 0.75 Then
                    JumpAcc = 0.75
                    If AccX < 0 Then JumpAcc = -JumpAcc
                End If
            End If
            Timer = Environment.TickCount
        End If

        ' While airborne and rising, AccX is replaced by JumpAcc. Before any jump has set it,
        ' JumpAcc is 0, so ±0.75 by facing is used instead.
        If Not IsStanding And AccY < 0 Then
            If JumpAcc <> 0 Then
                AccX = JumpAcc
            Else
                If Direction = CreatueXDirection.LeftDirection Then
                    AccX = -0.75
                Else
                    AccX = 0.75
                End If
            End If
        End If

        ' Clamps AccX to the range -2 to 2, so a value of 5 becomes 2; the extra sign tests do not
        ' change the outcome.
        If AccX > 0 And AccX > 2 Then AccX = 2
        If AccX < 0 And AccX < -2 Then AccX = -2

        ' Facing is taken after clamping, and an AccX of 0 keeps the previous Direction.
        If AccX > 0 Then Direction = CreatueXDirection.RightDirection
        If AccX < 0 Then Direction = CreatueXDirection.LeftDirection

        If Not IsStanding Then
            If Direction = CreatueXDirection.LeftDirection Then
                RenderStage = 3
            Else
                RenderStage = 0
            End If

        Else
            If AccX <> 0 Then
                ' (CInt(MapX) \ 5) Mod 3 steps the walk frame every 5 map units. For example, MapX
                ' 23 gives 4 Mod 3 = 1, so frame 1.
                Tmp = CInt(MapX) \ 5 Mod 3
                If Tmp = 0 Then
                    RenderStage = 0
                End If
                If Tmp = 1 Then
                    RenderStage = 1
                End If
                If Tmp = 2 Then
                    RenderStage = 2
                End If

                ' Left-facing walk frames are 3 to 5, the right-facing 0 to 2 shifted by 3.
                If Direction = CreatueXDirection.LeftDirection Then
                    RenderStage += 3
                End If

            Else
                If Direction = CreatueXDirection.LeftDirection Then
                    RenderStage = 3
                Else
                    RenderStage = 0
                End If
            End If
        End If
        MyBase.UpdateLocation(Info, UserInput)

    End Sub

End Class
