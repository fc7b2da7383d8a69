''' <summary>
''' A fixed 16-pixel hazard that ignores arrows and explosions and never moves, since its update
''' replaces the base movement entirely and only picks an animation frame.
''' </summary>
Public Class ElectricityEnemy : Inherits BaseCreature
    Public Sub New()
        IsAffactedByArrow = False
        IsAffactedByExplosion = False
        CreatureType = CretureTypeEnum.CreatureType_Electricity

        HPEffect = 5
        IsRendered = True

        MapX = 50
        MapY = 30

        AccY = 0

        SolidBlocks = New List(Of MapBlockType)
        StandOnBlocks = New List(Of MapBlockType)


        Direction = CreatueXDirection.RightDirection

        RenderStage = 0
        CreatureWidth = 16
        CreatureHeight = 16
        HalfWidth = CreatureWidth \ 2
        HalfHeight = CreatureHeight \ 2

        IsAffectedByGravity = False
        CanBounce = False

        Gravity = 0.1
        MaxGravity = 10

        CreatureSprites = GeneralOperations.GameSpritesObject.ElectricitySprite

        CreatureSprites.CurrentFrameIndex = 1

    End Sub
    Public Overrides Sub UpdateLocation(ByVal Info As Object, ByVal UserInput As GameInputClass)

        ' The masked tick count modulo 16 steps through frames 0 to 15, one per millisecond, so
        ' the frame seen depends on when each update runs.
        RenderStage = (Environment.TickCount And Integer.MaxValue) Mod 16

    End Sub
End Class
