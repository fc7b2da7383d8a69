''' <summary>
''' A falling pickup crate placed at a given position, carrying one BoxContent value in ItemType and
''' showing a matching sprite. It keeps the base UpdateLocation, so it uses the shared physics with
''' slow gravity, no bounce, and snapping onto the tile it lands on.
''' </summary>
Public Class Box
    Inherits BaseCreature

    Public Enum BoxContent
        [Empty]
        Shoe
        Health
        Dynamite
        BounceingBomb
        Glove
        Axe

    End Enum

    Public ItemType As BoxContent

    Public Sub New(ByVal ContentType As BoxContent, ByVal X As Integer, ByVal Y As Integer)
        ' The implicit base constructor runs first, and these assignments override its defaults.
        ' The replaced solid list makes BreakableBrick stop the box while TreeBranches does not.
        IsAffactedByArrow = False
        IsAffactedByExplosion = False
        CreatureType = CretureTypeEnum.CreatureType_Box
        ItemType = ContentType
        IsRendered = True
        MapX = X
        MapY = Y
        AccX = 0
        AccY = 0
        RenderStage = 0
        CreatureWidth = 16
        CreatureHeight = 16
        HalfWidth = CreatureWidth \ 2
        HalfHeight = CreatureHeight \ 2
        IsAffectedByGravity = True
        CanBounce = False
        ' With GameTimeDiff 1, falling speed grows by 0.1 per tick, up to 10.
        Gravity = 0.1
        MaxGravity = 10.0
        StandOnBlocks = New List(Of MapBlockType)
        SolidBlocks = New List(Of MapBlockType)
        SolidBlocks.Add(MapBlockType.BrickBlock)
        SolidBlocks.Add(MapBlockType.RocksBlock)
        SolidBlocks.Add(MapBlockType.GrassBlock)
        SolidBlocks.Add(MapBlockType.BreakableBrick)
        SolidBlocks.Add(MapBlockType.FactoryBrick)
        ' Each of the seven contents has its own sprite. Any other value leaves CreatureSprites
        ' unset, and the frame reset below would fail.
        If ItemType = BoxContent.Dynamite Then
            CreatureSprites = GameSpritesObject.DynamiteBoxSprite
        End If
        If ItemType = BoxContent.Empty Then
            CreatureSprites = GameSpritesObject.EmptyBoxSprite
        End If

        If ItemType = BoxContent.Shoe Then
            CreatureSprites = GameSpritesObject.ShoeBoxSprite
        End If

        If ItemType = BoxContent.Health Then
            CreatureSprites = GameSpritesObject.HealthBoxSprite
        End If

        If ItemType = BoxContent.BounceingBomb Then
            CreatureSprites = GameSpritesObject.BombBoxSprite
        End If

        If ItemType = BoxContent.Glove Then
            CreatureSprites = GameSpritesObject.GloveBoxSprite
        End If

        If ItemType = BoxContent.Axe Then
            CreatureSprites = GameSpritesObject.AxeBoxSprite
        End If

        CreatureSprites.CurrentFrameIndex = 0
    End Sub


End Class
