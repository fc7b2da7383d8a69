Imports NUnit.Framework

''' <summary>
''' Saves a map built in code, loads it back into the global game objects, and compares tiles,
''' creatures, boxes and the links between named objects.
''' </summary>
Public Class MapFileTests
    Inherits GameTest

    <Test>
    Public Sub ASavedMapLoadsBackWithItsTilesCreaturesTextsAndLinks()
        ' Besides NewMap's grass floor, three more tile kinds in row 12 must survive the round
        ' trip.
        NewMap()
        GameMapObject.GameMap(10, 12) = MapBlockType.WaterBlock
        GameMapObject.GameMap(11, 12) = MapBlockType.TeleportGate
        GameMapObject.GameMap(12, 12) = MapBlockType.BreakableBrick
        ' The heroine is passed to SaveMap directly and is never set as UserCharacter2, so the
        ' loaded UserCharacter2 can only come from the file.
        Dim Heroine As New Heroine With {.MapX = 300, .MapY = Floor, .IsRendered = True}
        ' One of each creature kind. The Info and Action texts contain LF, so multi-line text must
        ' be saved. Every button or trigger names an object in this list, so the links can be
        ' checked after loading.
        Dim Saved As New List(Of BaseCreature) From {
            New Info With {.Message = "two" & vbLf & "lines"},
            New Action With {.ActionType = "load" & vbLf & "next map"},
            New Gate With {.ObjectName = "g1"},
            New Gate2 With {.ObjectName = "g2"},
            New Gate3 With {.ObjectName = "g3"},
            New Gate4 With {.ObjectName = "g4"},
            New Teleport With {.ObjectName = "t1", .TeleportTo = "t2"},
            New ArrowSource(ArrowSource.ArrowSourceType.ArrowSourceLeft) With {.ObjectName = "s1"},
            New OnOffButton With {.ObjectToAffact = "g1"},
            New OnOffButton2 With {.ObjectToAffact = "g3"},
            New PushButton With {.ObjectToAffact = "g2"},
            New PushButton2 With {.ObjectToAffact = "g4"},
            New ArrowButton With {.ObjectToAffact = "s1"},
            New RobotGenerator With {.ObjectName = "r1", .RobotName = "xyz"},
            New AlarmTrigger With {.ObjectToAffact = "r1"},
            New StupidEnemy, New PresistantEnemy, New MonkeyEnemy, New SpiderEnemy, New WolfmanEnemy, New BatEnemy,
            New RobotEnemy, New Robot2Enemy, New Robot3Enemy, New FlyingRobotEnemy, New FlyingRobot2Enemy,
            New FlyingRobot3Enemy, New ElectricityEnemy, New Smoke, New HoverCraft}
        For Each Creature As BaseCreature In Saved
            ' Each creature gets its own place from its list index: index 0 goes to (104, 200) and
            ' index 3 to (152, 203), so a swapped or reordered creature fails the position check.
            Creature.MapX = 104 + Saved.IndexOf(Creature) * 16
            Creature.MapY = 200 + Saved.IndexOf(Creature)
        Next
        ' Two boxes with different contents and coordinates, so both content and position must be
        ' saved for each box.
        Dim Boxes As New List(Of Box) From {New Box(Box.BoxContent.Glove, 520, 320), New Box(Box.BoxContent.Axe, 540, 330)}
        ' A copy taken before saving. The 20 by 20 empty map made next replaces the grid, so
        ' equality after loading shows that the load restored both the size and every tile.
        Dim Tiles As MapBlockType(,) = CType(GameMapObject.GameMap.Clone(), MapBlockType(,))
        Dim FileName As String = IO.Path.Combine(IO.Path.GetTempPath(), "saved test.map")

        GameMapObject.SaveMap(FileName, GameCreaturesObject.UserCharacter1, Heroine, Saved, Boxes)
        GameMapObject.CreateEmptyMap(20, 20)
        GameMapObject.LoadMap(FileName, False)

        Assert.AreEqual(Tiles, GameMapObject.GameMap)
        Dim Loaded As GameCreaturesClass = GameCreaturesObject
        Assert.AreEqual(New Single() {100, Floor, 300, Floor}, {Loaded.UserCharacter1.MapX, Loaded.UserCharacter1.MapY, Loaded.UserCharacter2.MapX, Loaded.UserCharacter2.MapY})
        ' Compared as sequences, so the loaded creatures must keep the saved order, not only the
        ' same set of types.
        Assert.AreEqual(Saved.Select(Function(Creature) Creature.GetType()), Loaded.AllCreatureList.Select(Function(Creature) Creature.GetType()))
        Assert.AreEqual(Saved.Select(Function(Creature) {Creature.MapX, Creature.MapY}), Loaded.AllCreatureList.Select(Function(Creature) {Creature.MapX, Creature.MapY}))
        ' Texts reduces each creature to its saved names and messages.
        Assert.AreEqual(Saved.Select(AddressOf Texts), Loaded.AllCreatureList.Select(AddressOf Texts))
        Assert.AreEqual(Boxes.Select(Function(Item) {Item.ItemType, Item.MapX, Item.MapY}), Loaded.BoxList.Select(Function(Item) {Item.ItemType, Item.MapX, Item.MapY}))

        ' After loading, the names given as strings must be resolved into references: each button
        ' holds the very gate object that carries the name it was given.
        Assert.AreEqual({Find(Of Gate)()}, Find(Of OnOffButton)().GatesToAffact)
        Assert.AreEqual({Find(Of Gate3)()}, Find(Of OnOffButton2)().GatesToAffact)
        Assert.AreEqual({Find(Of Gate2)()}, Find(Of PushButton)().GatesToAffact)
        ' The PushButton is also expected in its own ButtonsToAffact, as it is the only PushButton
        ' that names g2.
        Assert.AreEqual({Find(Of PushButton)()}, Find(Of PushButton)().ButtonsToAffact)
        Assert.AreEqual({Find(Of Gate4)()}, Find(Of PushButton2)().GatesToAffact)
        Assert.AreEqual({Find(Of ArrowSource)()}, Find(Of ArrowButton)().ArrowSources)
        Assert.AreEqual(ArrowSource.ArrowSourceType.ArrowSourceLeft, Find(Of ArrowSource)().ArrowSourceDirection)
        Assert.AreEqual({Find(Of RobotGenerator)()}, Find(Of AlarmTrigger)().ObjectsToAffact)
        ' AreSame requires the lookup by name to return the loaded instance itself, not an equal
        ' copy.
        Assert.AreSame(Find(Of Teleport)(), Loaded.GetTeleportByName("t1"))
        ' Thirteen of the saved creatures are enemy classes, StupidEnemy through ElectricityEnemy;
        ' Smoke and HoverCraft are expected in their own lists instead.
        Assert.AreEqual(13, Loaded.EnemyList.Count)
        Assert.AreEqual({Find(Of Smoke)()}, Loaded.EffectsList)
        Assert.AreEqual({Find(Of HoverCraft)()}, Loaded.AirCraftList)
    End Sub

    <Test>
    Public Sub AJpgAndAnMp3BesideAMapBecomeItsScrollingWallpaperAndMusic()
        ' The first map is expected to have a jpg and an mp3 beside it, and the second map
        ' neither.
        GameMapObject.LoadMap(Application.StartupPath & "\maps\Mechanisms.map", False)
        Assert.IsTrue(GameMapObject.Wallpaper.UseWallpaper)
        ' Worked example: with MyDisplayWidth 640 and a GameMapActualWidth of 3200, the expected
        ' ratio is (1600 - 640) / 3200 = 0.3, compared within 0.0001.
        Assert.AreEqual((1600 - GameDisplayObject.MyDisplayWidth) / GameMapObject.GameMapActualWidth, GameMapObject.Wallpaper.WallpaperXRatio, 0.0001)
        Assert.IsTrue(GameMapObject.MapMusic.Playing)
        ' Loading a map without those files must turn the wallpaper off and drop the music, so
        ' nothing carries over from the previous load.
        GameMapObject.LoadMap(Application.StartupPath & "\maps\Enemies.map", False)
        Assert.IsFalse(GameMapObject.Wallpaper.UseWallpaper)
        Assert.IsNull(GameMapObject.MapMusic)
    End Sub

    ''' <summary>
    ''' Single throws when no creature, or more than one, is assignable to T, so each Find also
    ''' checks that there is exactly one.
    ''' </summary>
    Private Shared Function Find(Of T As BaseCreature)() As T
        Return GameCreaturesObject.AllCreatureList.OfType(Of T).Single()
    End Function

    ''' <summary>
    ''' Select Case True takes the first matching TypeOf branch. Other creatures fall back to
    ''' reflection: the public field ObjectName, else the public field ObjectToAffact, else an empty
    ''' string. A property with either name is not found by GetField. Gate g1 gives "g1", and so
    ''' does an OnOffButton that affects g1.
    ''' </summary>
    Private Shared Function Texts(creature As BaseCreature) As String
        Select Case True
            Case TypeOf creature Is Info : Return CType(creature, Info).Message
            Case TypeOf creature Is Action : Return CType(creature, Action).ActionType
            ' Both names are joined with a slash, as in "t1/t2", so losing either one on load
            ' changes the text.
            Case TypeOf creature Is Teleport : Return CType(creature, Teleport).ObjectName & "/" & CType(creature, Teleport).TeleportTo
            Case TypeOf creature Is RobotGenerator : Return CType(creature, RobotGenerator).ObjectName & "/" & CType(creature, RobotGenerator).RobotName
            Case Else
                Dim Named = creature.GetType().GetField("ObjectName")
                If Named Is Nothing Then Named = creature.GetType().GetField("ObjectToAffact")
                Return If(Named Is Nothing, "", CStr(Named.GetValue(creature)))
        End Select
    End Function
End Class
