''' <summary>
''' A straight-flying projectile that moves in one of four directions without gravity. It hides
''' itself when it hits a solid block, leaves the map, or has existed for ten seconds. The
''' constructor fixes its size, velocity and sprite from the direction and records its creation
''' time. UpdateLocation checks the block under the arrow before moving it, so a hit is found on the
''' update after the arrow enters a block. It never calls the base UpdateLocation, so all of its
''' motion and collision comes from its own code.
''' </summary>
Public Class Arrow
    Inherits BaseCreature
    Public Sub New(ByVal X As Integer, ByVal Y As Integer, ByVal AD As ArrowDirection)
        IsRendered = True
        MapX = X
        MapY = Y
        RenderStage = 0 ' Mapscreen blocks are rendered 1st, i.e. at the back

        ' Vertical arrows are 16 wide by 32 tall and horizontal ones 32 by 16, so HalfWidth and
        ' HalfHeight below come out as 8 and 16, or 16 and 8.
        If AD = ArrowDirection.ArrowDirectionDown Or AD = ArrowDirection.ArrowDirectionUp Then
            CreatureWidth = 16
            CreatureHeight = 32
        Else
            CreatureWidth = 32
            CreatureHeight = 16
        End If

        ' Each direction sets one velocity component to 6 and the other to 0; positive AccY is the
        ' downward direction here.
        If AD = ArrowDirection.ArrowDirectionDown Then
            AccX = 0
            AccY = 6
        End If

        If AD = ArrowDirection.ArrowDirectionLeft Then
            AccX = -6
            AccY = 0
        End If

        If AD = ArrowDirection.ArrowDirectionRight Then
            AccX = 6
            AccY = 0
        End If

        If AD = ArrowDirection.ArrowDirectionUp Then
            AccX = 0
            AccY = -6
        End If
        HalfWidth = CreatureWidth \ 2
        HalfHeight = CreatureHeight \ 2

        ' The gravity values are still filled in, but this class's UpdateLocation never reads them
        ' or calls the base version.
        IsAffectedByGravity = False
        CanBounce = False

        Gravity = 0.1
        MaxGravity = 10.0
        SolidBlocks = New List(Of MapBlockType)
        SolidBlocks.Add(MapBlockType.BrickBlock)
        SolidBlocks.Add(MapBlockType.RocksBlock)
        SolidBlocks.Add(MapBlockType.GrassBlock)
        SolidBlocks.Add(MapBlockType.BreakableBrick)
        SolidBlocks.Add(MapBlockType.FactoryBrick)

        If AD = ArrowDirection.ArrowDirectionDown Then
            CreatureSprites = GameSpritesObject.ArrowDownSprite
        End If

        If AD = ArrowDirection.ArrowDirectionUp Then
            CreatureSprites = GameSpritesObject.ArrowUpSprite
        End If

        If AD = ArrowDirection.ArrowDirectionLeft Then
            CreatureSprites = GameSpritesObject.ArrowLeftSprite
        End If

        If AD = ArrowDirection.ArrowDirectionRight Then
            CreatureSprites = GameSpritesObject.ArrowRightSprite
        End If

        CreatureSprites.CurrentFrameIndex = 0

        ' Start of the ten-second lifetime that UpdateLocation checks.
        ArrowShootTime = Environment.TickCount

    End Sub

    Public Overrides Sub UpdateLocation(ByVal Info As Object, ByVal UserInput As GameInputClass)
        If Not IsRendered Then Exit Sub
        Dim MapBlockX As Integer
        Dim MapBlockY As Integer
        Dim TimeSinceLastUpdate As Single

        ' Tiles are 16 pixels, and the row uses the top half of the body; for example MapX 40,
        ' MapY 100 and HalfHeight 16 give block (2, 5).
        MapBlockX = MapX \ 16
        MapBlockY = (MapY - HalfHeight) \ 16


        ' The GameMap lookup below would throw on an out-of-range index, so the arrow is hidden
        ' first; GetLength(0) bounds X and GetLength(1) bounds Y.
        If MapBlockX < 0 Or MapBlockX >= GameMapObject.GameMap.GetLength(0) Then
            IsRendered = False
            Exit Sub
        End If

        If MapBlockY < 0 Or MapBlockY >= GameMapObject.GameMap.GetLength(1) Then
            IsRendered = False
            Exit Sub
        End If

        For Each Block As MapBlockType In SolidBlocks ' If the arrow hit a brick we don't draw it and we return
            If GameMapObject.GameMap(MapBlockX, MapBlockY) = Block Then
                IsRendered = False
                Exit Sub
            End If

        Next


        ' Example: a GameTimeDiff of 1.5 with AccX 6 moves the arrow 9 pixels to the right in this
        ' update.
        TimeSinceLastUpdate = GameTimeObject.GameTimeDiff ' We use the elapsed time to update arrow coordinates

        MapY = TimeSinceLastUpdate * AccY + MapY
        MapX = TimeSinceLastUpdate * AccX + MapX


        If Environment.TickCount - ArrowShootTime > 10000 Then ' Arrow sits on the ground forever. We limit the life time to 10 seconds
            IsRendered = False
        End If

        If AccX = 0 And AccY = 0 Then ' If both arrow components are 0 we have a problem. Arrow disappears
            IsRendered = False
        End If

    End Sub

    ''' <summary>
    ''' The constructor uses these values to choose size, velocity and sprite.
    ''' </summary>
    Public Enum ArrowDirection
        ArrowDirectionUp = 0
        ArrowDirectionDown = 1
        ArrowDirectionLeft = 2
        ArrowDirectionRight = 3
    End Enum

    ''' <summary>
    ''' Environment.TickCount in milliseconds at construction, compared against a 10000 ms limit in
    ''' UpdateLocation.
    ''' </summary>
    Public ArrowShootTime As Long
End Class
