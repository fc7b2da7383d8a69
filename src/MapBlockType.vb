''' <summary>
''' Numbers each kind of map tile from 0 to 52 with no gaps. EmptyBlock is 0, the default for any
''' unset value of this type.
''' </summary>
Public Enum MapBlockType
    EmptyBlock = 0
    BrickBlock = 1
    GrassBlock = 2
    WaterBlock = 3
    RocksBlock = 4

    ''' <summary>
    ''' Grass (5) is a separate member from GrassBlock (2); only GrassBlock is in the projectiles'
    ''' solid list.
    ''' </summary>
    Grass = 5
    NotAssigned2 = 6
    leaves = 7
    TreeTrank = 8
    TreeBranches = 9
    NotAssigned4 = 10


    FullTree = 11
    FullTree2 = 12
    BrokenSpaceShip = 13
    Hut = 14
    SpaceShip = 15

    Window6x6 = 16
    GrayDoor = 17
    Brick6x6 = 18
    StreetLamp = 19
    Window6x6Transperent = 20
    GrayDoor_2 = 21
    Brick6x6_2 = 22
    Window6x6_2 = 23
    Brick6x6_3 = 24
    SmallBackgroundBrick_1 = 25
    SmallBackgroundBrick_2 = 26
    SmallBackgroundBrick_3 = 27
    ''' <summary>
    ''' BrickBlock, GrassBlock, RocksBlock, BreakableBrick and FactoryBrick are the five members
    ''' listed as SolidBlocks by every arrow and bomb class.
    ''' </summary>
    BreakableBrick = 28
    Wheel32x32 = 29
    FactoryArmH = 30
    FactoryArmH2 = 31
    FactoryArmV = 32
    FactoryArmV2 = 33
    FactoryBrick = 34

    ArmRoboHead = 35
    ArmRoboHeadV = 36
    ArmRoboBody = 37
    ArmRoboBodyV = 38
    ArmRoboWheel = 39
    ArmRoboWheelV = 40
    ArmRobo = 41
    ArmRoboV = 42

    FusionMachine = 43

    ArmRoboHead2 = 44
    ArmRoboHeadV2 = 45
    ArmRoboBody2 = 46
    ArmRoboBodyV2 = 47
    ArmRoboWheel2 = 48
    ArmRoboWheelV2 = 49
    ArmRobo2 = 50
    ArmRoboV2 = 51
    TeleportGate = 52


End Enum
