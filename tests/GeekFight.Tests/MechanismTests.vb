Imports AgateLib.InputLib
Imports NUnit.Framework

''' <summary>
''' Puts gates, buttons, arrow traps, an alarm and teleports on NewMap's floor, then plays single
''' frames or timed runs to see how they act on one another by name.
''' </summary>
Public Class MechanismTests
    Inherits GameTest

    <Test>
    Public Sub SwitchesToggleTheGatesTheyName()
        Dim Hero As Hero = NewMap()
        Dim Door As Gate = Place(New Gate With {.ObjectName = "door"}, 400, Floor)
        Dim Other As Gate = Place(New Gate With {.ObjectName = "other"}, 600, Floor)
        Dim FactoryDoor As Gate3 = Place(New Gate3 With {.ObjectName = "factory"}, 500, Floor)
        ' Both switches sit at x 100, where NewMap puts the hero, so the first frame has him
        ' standing on both.
        Place(New OnOffButton With {.ObjectToAffact = "door"}, 100, Floor)
        Place(New OnOffButton2 With {.ObjectToAffact = "factory"}, 100, Floor)
        ' Place only adds to AllCreatureList, so FillListsWithCorrectTypeOfCreature is called once
        ' everything is placed and before playing.
        GameCreaturesObject.FillListsWithCorrectTypeOfCreature()
        PlayFrame()
        Assert.IsFalse(Door.Closed)
        Assert.IsFalse(FactoryDoor.Closed)
        ' The gate named "other" stays closed, so a switch changes only the gates that carry its
        ' name.
        Assert.IsTrue(Other.Closed)
        PlayFrame()
        Assert.IsFalse(Door.Closed, "standing on a switch toggles it once")
        ' Stepping off to x 200 for one frame and then back onto the switch toggles it again,
        ' which closes both gates.
        Hero.MapX = 200
        PlayFrame()
        Hero.MapX = 100
        PlayFrame()
        Assert.IsTrue(Door.Closed)
        Assert.IsTrue(FactoryDoor.Closed)
    End Sub

    <Test>
    Public Sub PushButtonsHoldTheirGatesOpenWhileSomeoneStandsOnOne()
        Dim Hero As Hero = NewMap()
        Dim Door As Gate2 = Place(New Gate2 With {.ObjectName = "door"}, 400, Floor)
        Dim FactoryDoor As Gate4 = Place(New Gate4 With {.ObjectName = "factory"}, 700, Floor)
        Place(New PushButton With {.ObjectToAffact = "door"}, 100, Floor)
        ' Two buttons name the same gate; it should stay open while either one is held.
        Place(New PushButton With {.ObjectToAffact = "door"}, 600, Floor)
        Place(New PushButton2 With {.ObjectToAffact = "factory"}, 100, Floor)
        GameCreaturesObject.FillListsWithCorrectTypeOfCreature()
        PlayFrame()
        Assert.IsFalse(Door.Closed)
        Assert.IsFalse(FactoryDoor.Closed)
        ' The heroine stands on the second door button while the hero leaves the first. Door stays
        ' held, and FactoryDoor, linked only to the button at x 100, closes.
        GameCreaturesObject.UserCharacter2 = New Heroine With {.MapX = 600, .MapY = Floor}
        Hero.MapX = 250
        PlayFrame()
        Assert.IsFalse(Door.Closed, "the heroine holds the linked button")
        Assert.IsTrue(FactoryDoor.Closed)
        ' With no one standing on any door button, the gate is expected to close; it is checked
        ' after two frames.
        GameCreaturesObject.UserCharacter2.MapX = 800
        PlayFrame()
        PlayFrame()
        Assert.IsTrue(Door.Closed)
    End Sub

    <Test>
    Public Sub AClosedGateStopsTheHero()
        Dim Hero As Hero = NewMap()
        Dim Door As Gate = Place(New Gate With {.ObjectName = "door"}, 200, Floor)
        GameCreaturesObject.FillListsWithCorrectTypeOfCreature()
        ' Holding Right for 1.5 s walks the hero from x 100 into the gate at x 200.
        PlayFor(1500, KeyCode.Right)
        ' The expected x has the two bodies touching, with MapX taken as the centre: for widths of
        ' 32 and 32 it is 200 - 64 \ 2 = 168, within 4.
        Assert.AreEqual(Door.MapX - (Door.CreatureWidth + Hero.CreatureWidth) \ 2, Hero.MapX, 4)
    End Sub

    <Test>
    Public Sub TheArrowButtonFiresItsSourcesOncePerPressAndArrowsHurt()
        NewMap()
        Dim Hero As Hero = GameCreaturesObject.UserCharacter1
        ' Two sources carry the name the button affects and one does not, so one press must give
        ' exactly two arrows.
        Dim Source As ArrowSource = Place(New ArrowSource(ArrowSource.ArrowSourceType.ArrowSourceRight) With {.ObjectName = "trap"}, 200, Floor - 8)
        Place(New ArrowSource(ArrowSource.ArrowSourceType.ArrowSourceLeft) With {.ObjectName = "trap"}, 360, Floor - 8)
        Place(New ArrowSource(ArrowSource.ArrowSourceType.ArrowSourceUp) With {.ObjectName = "elsewhere"}, 300, Floor - 8)
        Place(New ArrowButton With {.ObjectToAffact = "trap"}, 100, Floor)
        Dim Target As SpiderEnemy = Place(New SpiderEnemy, 500, Floor)
        GameCreaturesObject.FillListsWithCorrectTypeOfCreature()
        PlayFrame()
        Assert.AreEqual(2, GameCreaturesObject.ArrowList.Count)
        Dim Shot As Arrow = GameCreaturesObject.ArrowList(0)
        ' The first arrow comes from the right-facing source at x 200. It starts 32 to its right,
        ' at 232, and moves right.
        Assert.AreEqual(Source.MapX + 32, Shot.MapX)
        Assert.Greater(Shot.AccX, 0)
        ' A copy, so arrows added later do not appear in the snapshot.
        Dim Shots As New List(Of Arrow)(GameCreaturesObject.ArrowList)
        ' Plays until the spider at x 500 is gone and the hero, still on the button, has lost HP
        ' to the left-facing source at x 360; ten seconds at most.
        PlayUntil(Function() Not GameCreaturesObject.EnemyList.Contains(Target) AndAlso Hero.CurrentHP < 100)
        ' Every arrow still present must be one of the first two.
        Assert.IsTrue(GameCreaturesObject.ArrowList.All(AddressOf Shots.Contains), "no new arrow while the button stays down")
        Assert.IsFalse(GameCreaturesObject.EnemyList.Contains(Target))
        ' Starting from the 100 HP the condition above assumes, one hit of 10 leaves 90.
        Assert.AreEqual(90, Hero.CurrentHP, "an arrow costs the hero 10 HP")
    End Sub

    <Test>
    Public Sub TheAlarmTriggerMakesItsGeneratorBuildARobot()
        NewMap()
        Dim Generator As RobotGenerator = Place(New RobotGenerator With {.ObjectName = "gen", .RobotName = "x"}, 600, Floor)
        Place(New AlarmTrigger With {.ObjectToAffact = "gen"}, 100, Floor)
        GameCreaturesObject.FillListsWithCorrectTypeOfCreature()
        ' One frame on the alarm trigger sets its generator's flag. The robot appears later, so
        ' the test then plays until an enemy exists.
        PlayFrame()
        Assert.IsTrue(Generator.GenerateRobot)
        PlayUntil(Function() GameCreaturesObject.EnemyList.Count > 0)
        ' Once the robot is built, the flag is expected to clear, and the robot must be in both
        ' the enemy list and AllCreatureList.
        Assert.IsFalse(Generator.GenerateRobot)
        Dim Robot As RobotEnemy = GameCreaturesObject.EnemyList.OfType(Of RobotEnemy).Single()
        Assert.IsTrue(GameCreaturesObject.AllCreatureList.Contains(Robot))
    End Sub

    <Test>
    Public Sub DownOnATeleportMovesThePlayerToItsDestination()
        Dim Hero As Hero = NewMap()
        ' The hero at x 100 stands on "a". The teleport named "lost" points to a name that no
        ' teleport has.
        Place(New Teleport With {.ObjectName = "a", .TeleportTo = "b"}, 100, Floor)
        Dim Destination As Teleport = Place(New Teleport With {.ObjectName = "b", .TeleportTo = "a"}, 700, Floor)
        Place(New Teleport With {.ObjectName = "lost", .TeleportTo = "nowhere"}, 400, Floor)
        GameCreaturesObject.FillListsWithCorrectTypeOfCreature()
        PlayFrame()
        Assert.AreEqual(100, Hero.MapX, "no move without Down")
        ' Pressing Down while on "a" moves the hero to the x of "b".
        PlayFrame(KeyCode.Down)
        Assert.AreEqual(Destination.MapX, Hero.MapX)
        Hero.MapX = 400
        PlayFrame()
        ' On "lost", Down leaves the hero where he was instead of failing.
        PlayFrame(KeyCode.Down)
        Assert.AreEqual(400, Hero.MapX, "an unknown destination does nothing")
    End Sub
End Class
