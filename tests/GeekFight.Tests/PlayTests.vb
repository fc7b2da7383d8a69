Imports AgateLib.InputLib
Imports NUnit.Framework

''' <summary>
''' Plays short runs of the real game loop on NewMap's floor and checks pickups, damage, weapons,
''' drowning, the heroine's control modes and the hovercraft.
''' </summary>
Public Class PlayTests
    Inherits GameTest

    <Test>
    Public Sub TouchingAnActionEndsTheMapWithItsText()
        NewMap()
        ' At x 100 the hero touches the Action in the first frame, and RenderingSub returns its
        ' text unchanged, LF included.
        Place(New Action With {.ActionType = "load" & vbLf & "next"}, 100, Floor)
        GameCreaturesObject.FillListsWithCorrectTypeOfCreature()
        Assert.AreEqual("load" & vbLf & "next", PlayFrame())
    End Sub

    <Test>
    Public Sub BoxesGiveTheirContentOnceAndHealthStopsAtMaxHP()
        Dim Hero As Hero = NewMap()
        Hero.CurrentHP = 50
        Dim Boxes As New List(Of Box)
        ' One box of every BoxContent value, all at the hero's x, so a single frame opens them
        ' all.
        For Each Content As Box.BoxContent In [Enum].GetValues(GetType(Box.BoxContent))
            Boxes.Add(PlaceBox(Content, 100))
        Next
        PlayFrame()
        ' From 50 HP, the health box brings the hero to 60.
        Assert.AreEqual(60, Hero.CurrentHP)
        Assert.IsTrue(Hero.HasShoe AndAlso Hero.HasGlove AndAlso Hero.HasAxe)
        Assert.IsTrue(Hero.StandOnBlocks.Contains(MapBlockType.TreeBranches), "the glove lets the hero stand on branches")
        Assert.AreEqual(3, Hero.DynamiteCount)
        Assert.AreEqual(3, Hero.BouncingBombCount)
        Assert.IsTrue(Boxes.All(Function(Opened) Not Opened.IsRendered))
        ' The opened boxes no longer render, and with HP at 95 another frame must leave it
        ' unchanged.
        Hero.CurrentHP = 95
        PlayFrame()
        Assert.AreEqual(95, Hero.CurrentHP, "an opened box gives nothing again")
        ' A fresh health box would take 95 to 105; the expected 100 shows that the gain stops at
        ' the maximum.
        PlaceBox(Box.BoxContent.Health, 100)
        PlayFrame()
        Assert.AreEqual(100, Hero.CurrentHP)
    End Sub

    <Test>
    Public Sub AnEnemyCostsItsHPEffectWithImmunityAndHP0EndsTheMap()
        Dim Hero As Hero = NewMap()
        Hero.CurrentHP = 25
        Dim Wolfman As WolfmanEnemy = Place(New WolfmanEnemy, 100, Floor)
        GameCreaturesObject.FillListsWithCorrectTypeOfCreature()
        ' The frame ends by the held ESC, so RenderingSub returns "ESC"; the wolfman at the hero's
        ' x hits him during that frame.
        Assert.AreEqual("ESC", PlayFrame())
        Assert.AreEqual(25 - Wolfman.HPEffect, Hero.CurrentHP)
        PlayFrame()
        ' The expected 5 is 25 less a HPEffect of 20. A second frame costs nothing while the
        ' immunity from the hit lasts.
        Assert.AreEqual(5, Hero.CurrentHP, "immune right after a hit")
        ' Clearing Unaffected ends the immunity, so the next hit takes the 5 HP left. HP stops at
        ' 0 instead of going to -15, and RenderingSub returns "DEAD".
        Hero.Unaffected = 0
        Assert.AreEqual("DEAD", PlayFrame())
        Assert.AreEqual(0, Hero.CurrentHP)
    End Sub

    <Test>
    Public Sub AShootRuleFiresABombTheWayTheCreatureFacesAndMovesOn()
        NewMap()
        Dim Shooter As StupidEnemy = Place(New StupidEnemy With {.Direction = CreatueXDirection.LeftDirection, .IsStanding = True}, 300, Floor)
        Dim Machine As New FiniteStateMachine
        Dim Rule As New FiniteStateMachine.FSMRule
        ' Giving both random inputs the same action makes the result independent of the random
        ' number drawn.
        Rule.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_Random_ON, FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_ShootBouncingBomb, 1, 300)
        Rule.AddNewRule(FiniteStateMachine.FiniteStateMachineInputEnums.FSMI_Random_OFF, FiniteStateMachine.FiniteStateMachineActionsEnums.FSMA_ShootBouncingBomb, 1, 300)
        Machine.RuleList.Add(Rule)
        Machine.UpdateCreatureAction(Shooter, GameCreaturesObject, GameMapObject, GameRandomNumberObject, GameTimeObject)
        ' CurrentState is expected to equal the 1 given in the rules.
        Assert.AreEqual(1, Machine.CurrentState)
        Dim Bomb As IgnitedEnemyBouncingBomb = GameCreaturesObject.DynamiteAndBombList.OfType(Of IgnitedEnemyBouncingBomb).Single()
        ' The bomb starts at the shooter's place and, because the shooter faces left, moves at -3
        ' in x.
        Assert.AreEqual({300, Floor, -3}, {Bomb.MapX, Bomb.MapY, Bomb.AccX})
        Assert.IsTrue(GameCreaturesObject.AllCreatureList.Contains(Bomb))
    End Sub

    <Test>
    Public Sub ABouncingObjectWithoutGravityTurnsBackAtTheFloor()
        NewMap()
        ' With gravity off, a speed of 4 at the floor top must turn into -4: reversed, not
        ' stopped.
        Dim Ball As New BaseCreature With {.IsAffectedByGravity = False, .MapX = 100, .MapY = Floor, .AccY = 4}
        Ball.StandOnBlocks.Add(MapBlockType.TreeBranches)
        Ball.UpdateLocationBase(Nothing, GameInputObject)
        Assert.AreEqual(-4, Ball.AccY)
    End Sub

    <Test>
    Public Sub OutOfAirUnderWaterTheHeroDrowns()
        Dim Hero As Hero = NewMap()
        For X As Integer = 4 To 10
            For Y As Integer = 18 To 21
                GameMapObject.GameMap(X, Y) = MapBlockType.WaterBlock
            Next
        Next
        ' Water covers tiles 4 to 10 in rows 18 to 21, and the hero's MapY is set 32 past Floor,
        ' among those tiles.
        Hero.MapY = Floor + 32
        Hero.CurrentHP = 5
        Hero.CoveredWithWater = True
        ' AirCounter is set 31000 ms back in Environment.TickCount terms, so he appears to have
        ' been under water that long; with 5 HP, one frame is expected to end the map with "DEAD".
        Hero.AirCounter = Environment.TickCount - 31000
        Assert.AreEqual("DEAD", PlayFrame())
    End Sub

    <Test>
    Public Sub ArrowsRunAndJumpAndSpaceThrowsTheChosenWeapon()
        Dim Hero As Hero = NewMap()
        ' Half a second of Right takes the hero past x 130 from x 100 and turns him to face right.
        PlayFor(500, KeyCode.Right)
        Assert.Greater(Hero.MapX, 130)
        Assert.AreEqual(CreatueXDirection.RightDirection, Hero.Direction)
        PlayFrame(KeyCode.Up)
        Assert.Less(Hero.AccY, 0, "Up jumps")
        ' Putting him back on the floor with no vertical speed keeps the jump from affecting the
        ' throws below.
        Hero.MapY = Floor : Hero.AccY = 0
        Hero.DynamiteCount = 2
        Hero.BouncingBombCount = 1
        ' D2 picks the bouncing bomb and Space throws it: the count goes from 1 to 0, and the
        ' newest entry in DynamiteAndBombList is an IgnitedBouncingBomb.
        PlayFor(200, KeyCode.D2, KeyCode.Space)
        Assert.AreEqual(Box.BoxContent.BounceingBomb, Hero.CurrentWeapon)
        Assert.AreEqual(0, Hero.BouncingBombCount)
        Assert.IsInstanceOf(Of IgnitedBouncingBomb)(GameCreaturesObject.DynamiteAndBombList.Last())
        PlayFrame()
        ' D1 picks the dynamite, and its count goes from 2 to 1.
        PlayFor(200, KeyCode.D1, KeyCode.Space)
        Assert.AreEqual(1, Hero.DynamiteCount)
        Assert.IsInstanceOf(Of IgnitedDynamite)(GameCreaturesObject.DynamiteAndBombList.Last())
    End Sub

    <Test>
    Public Sub ThrownDynamiteExplodesAndRemovesTheEnemiesTheBlastCanHarm()
        Dim Hero As Hero = NewMap()
        Hero.DynamiteCount = 1
        Hero.CurrentWeapon = Box.BoxContent.Dynamite
        ' The spider and the electricity enemy stand 8 apart, so one blast reaches both; only the
        ' spider is expected to go.
        Dim Spider As SpiderEnemy = Place(New SpiderEnemy, 330, Floor)
        Dim Spark As ElectricityEnemy = Place(New ElectricityEnemy, 338, Floor)
        GameCreaturesObject.FillListsWithCorrectTypeOfCreature()
        ' Space is held until the spider leaves the enemy list, ten seconds at most.
        PlayUntil(Function() Not GameCreaturesObject.EnemyList.Contains(Spider), KeyCode.Space)
        Assert.IsFalse(GameCreaturesObject.EnemyList.Contains(Spider))
        Assert.IsFalse(GameCreaturesObject.AllCreatureList.Contains(Spider))
        Assert.IsTrue(GameCreaturesObject.EnemyList.Contains(Spark), "electricity is not harmed by explosions")
    End Sub

    <Test>
    Public Sub TheAxeBreaksAWeakBrickInFrontOfTheHero()
        Dim Hero As Hero = NewMap()
        Hero.HasAxe = True
        ' Row 20 is the top row of NewMap's grass, so the brick replaces a floor tile.
        GameMapObject.GameMap(6, 20) = MapBlockType.BreakableBrick
        ' D6 with Space for 200 ms starts the axe; play then continues until the swing ends, and
        ' only then is the tile read.
        PlayFor(200, KeyCode.D6, KeyCode.Space)
        Assert.IsTrue(Hero.IsUsingAxe)
        PlayUntil(Function() Not Hero.IsUsingAxe)
        Assert.AreEqual(MapBlockType.EmptyBlock, GameMapObject.GameMap(6, 20))
    End Sub

    <Test>
    Public Sub TheHeroineFollowsOnceTheHeroMeetsHer5MakesHerWaitAnd3HandsControlOver()
        Dim Hero As Hero = NewMap()
        ' The heroine starts at x 140, 40 from the hero, and is set as the second player.
        Dim Heroine As New Heroine With {.MapX = 140, .MapY = Floor}
        GameCreaturesObject.UserCharacter2 = Heroine
        Dim Modes As New List(Of CreatureControlModeEnum)
        Dim FollowX, HeroineX, HeroX As Single
        ' The steps run one per 300 ms tick from inside RenderingSub. Each records the control
        ' mode left by the previous key, then sets the next keys directly and clears the old one,
        ' so one command key is down at a time.
        Dim Steps As New Queue(Of Func(Of Boolean))({
            Function()
                ' With Right held, waits until the hero has walked past x 500, by which time she
                ' should be following.
                If Hero.MapX < 500 Then Return False
                Modes.Add(Heroine.ControlMode)
                FollowX = Heroine.MapX
                Keyboard.Keys(KeyCode.Right) = False
                Keyboard.Keys(KeyCode.D5) = True
                Return True
            End Function,
            Function()
                Modes.Add(Heroine.ControlMode)
                Keyboard.Keys(KeyCode.D5) = False
                Keyboard.Keys(KeyCode.D3) = True
                Return True
            End Function,
            Function()
                Modes.Add(Heroine.ControlMode)
                ' Positions are taken before Left is pressed, so the assertions can tell which
                ' character the key moves.
                HeroineX = Heroine.MapX
                HeroX = Hero.MapX
                Keyboard.Keys(KeyCode.D3) = False
                Keyboard.Keys(KeyCode.Left) = True
                Return True
            End Function,
            Function()
                ' ESC ends RenderingSub, after which the assertions run.
                Keyboard.Keys(KeyCode.Escape) = True
                Return True
            End Function})
        Keyboard.Keys(KeyCode.Right) = True
        Every(300, Function()
                       If Steps.Peek()() Then Steps.Dequeue()
                       Return Steps.Count > 0
                   End Function)
        RenderingSub()
        Assert.AreEqual({CreatureControlModeEnum.ControlModeFollowPlayer, CreatureControlModeEnum.ControlModeWaitForPlayer, CreatureControlModeEnum.ControlModePlayer}, Modes)
        ' She started at x 140, so a value above 150 means she moved after him.
        Assert.Greater(FollowX, 150, "she walks after the hero")
        Assert.AreEqual(CreatureControlModeEnum.ControlModeSwithchedToPlayer, Hero.ControlMode)
        Assert.Less(Heroine.MapX, HeroineX, "the keys move her now")
        ' With control handed to her, Left must leave the hero where he stood.
        Assert.AreEqual(HeroX, Hero.MapX)
    End Sub

    <Test>
    Public Sub TheHeroBoardsTheHovercraftRidesItOnWaterAndLeavesWithSpace()
        Dim Hero As Hero = NewMap()
        ' Row 20, the floor's top row, becomes water across the whole floor. The hero's MapY is
        ' set 16 past Floor and the craft is placed 10 to his right, so the first frame boards it.
        For X As Integer = 4 To 55
            GameMapObject.GameMap(X, 20) = MapBlockType.WaterBlock
        Next
        Hero.MapY = Floor + 16
        Dim Craft As HoverCraft = Place(New HoverCraft, 110, Floor)
        GameCreaturesObject.FillListsWithCorrectTypeOfCreature()
        PlayFrame()
        Assert.IsTrue(Hero.IsUsingSpaceCraft)
        PlayUntil(Function() Craft.MapX > 140, KeyCode.Right)
        Assert.Greater(Craft.MapX, 140)
        ' While riding, the hero's x is expected to match the craft's.
        Assert.AreEqual(Craft.MapX, Hero.MapX)
        PlayFrame()
        PlayFrame(KeyCode.Space)
        Assert.IsFalse(Hero.IsUsingSpaceCraft, "space leaves the craft")
        ' Leaving the craft puts the hero above it, at a MapY smaller than the craft's MapY less
        ' its height.
        Assert.Less(Hero.MapY, Craft.MapY - Craft.CreatureHeight)
    End Sub
End Class
