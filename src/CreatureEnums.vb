''' <summary>
''' Shared enumerations for a creature's horizontal facing, who controls it, and which kind of
''' creature it is. CreatueXDirection starts at 1, so a field of that type left at its default 0
''' matches neither member.
''' </summary>
Public Enum CreatueXDirection
    LeftDirection = 1
    RightDirection = 2
End Enum

''' <summary>
''' Values run from 0 to 5, and ControlModePlayer is 0, which is the default for an unset field of
''' this type.
''' </summary>
Public Enum CreatureControlModeEnum
    ControlModePlayer = 0
    ControlModeFriendAI = 1
    ControlModeEnemyAI = 2
    ControlModeFollowPlayer = 3
    ControlModeWaitForPlayer = 4
    ControlModeSwithchedToPlayer = 5
End Enum

''' <summary>
''' Creature kinds are numbered from 0 to 33 with no gaps; new kinds must take unused numbers.
''' </summary>
Public Enum CretureTypeEnum
    CreatureType_Hero = 0
    CreatureType_Box = 1
    CreatureType_Smoke = 2
    CreatureType_Monkey = 3
    CreatureType_StupidEnemy = 4
    CreatureType_PresistantEnemy = 5
    CreatureType_Info = 6
    CreatureType_SpiderEnemy = 7
    CreatureType_OnOffButton = 8
    CreatureType_Gate = 9
    CreatureType_Action = 10
    CreatureType_WolfmanEnemy = 11
    CreatureType_Teleport = 12
    CreatureType_BatEnemy = 13
    CreatureType_Heroine = 14
    CreatureType_PushButton = 15
    CreatureType_Gate2 = 16
    CreatureType_ArrowButton = 17
    CreatureType_Arrow = 18
    CreatureType_ArrowSource = 19
    CreatureType_HoverCraft = 20
    CreatureType_RobotEnemy = 21
    CreatureType_RobotGenerator = 22
    CreatureType_AlarmTrigger = 23
    CreatureType_FlyingRobot = 24
    CreatureType_Robot2Enemy = 25
    CreatureType_Robot3Enemy = 26
    CreatureType_Gate3 = 27
    CreatureType_OnOffButton2 = 28
    CreatureType_Electricity = 29
    CreatureType_FlyingRobot2 = 30
    CreatureType_Gate4 = 31
    CreatureType_PushButton2 = 32
    CreatureType_FlyingRobot3 = 33
End Enum
