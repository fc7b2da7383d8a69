''' <summary>
''' HoverCraft is a vehicle ridden by the hero passed as Info. Only the craft that the hero is
''' currently using reacts to input: left and right set speed and facing frame, up jumps from the
''' ground, and space tries to dismount. While ridden, the craft runs its own base physics and the
''' rider is pinned to the craft's position with Unaffected refreshed. Any craft that is not being
''' ridden only runs base physics.
''' </summary>
Public Class HoverCraft
    Inherits BaseCreature

    ''' <summary>
    ''' The low gravity of 0.03, capped at 0.5, gives a slow fall. WaterBlock and TreeBranches are
    ''' solid for the craft, unlike for the heroine.
    ''' </summary>
    Public Sub New()
        Me.IsAffactedByArrow = False
        Me.IsAffactedByExplosion = False
        Me.CreatureType = CretureTypeEnum.CreatureType_HoverCraft
        Me.HPEffect = 0
        Me.IsRendered = True
        Me.AccX = 0
        Me.AccY = 0
        Me.RenderStage = 0
        Me.CreatureWidth = 48
        Me.CreatureHeight = 32
        Me.HalfWidth = Me.CreatureWidth \ 2
        Me.HalfHeight = Me.CreatureHeight \ 2
        Me.IsAffectedByGravity = True
        Me.CanBounce = False
        Me.Gravity = 0.03
        Me.MaxGravity = 0.5
        Me.SolidBlocks = New List(Of MapBlockType)
        Me.SolidBlocks.Add(MapBlockType.BrickBlock)
        Me.SolidBlocks.Add(MapBlockType.RocksBlock)
        Me.SolidBlocks.Add(MapBlockType.GrassBlock)
        Me.SolidBlocks.Add(MapBlockType.BreakableBrick)
        Me.SolidBlocks.Add(MapBlockType.TreeBranches)
        Me.SolidBlocks.Add(MapBlockType.WaterBlock)
        Me.SolidBlocks.Add(MapBlockType.FactoryBrick)
        Me.StandOnBlocks = New List(Of MapBlockType)
        Me.CreatureSprites = GeneralOperations.GameSpritesObject.HoverCraft
        Me.CreatureSprites.CurrentFrameIndex = 0
    End Sub

    ''' <summary>
    ''' This function will update the object location
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub UpdateLocation(ByVal Info As Object, ByVal UserInput As GameInputClass)
        ' Info must be a Hero, because CType throws an InvalidCastException otherwise. AccX is
        ' cleared on every update, so a craft with no rider or no steering does not drift
        ' sideways.
        Dim User As Hero = CType(Info, Hero)
        Me.AccX = 0
        If User.IsUsingSpaceCraft AndAlso User.CurrentSpaceCraft.Equals(Me) Then
            ' The hovercraft sound starts if it is not already playing. Nothing in this method
            ' stops it.
            If Not GeneralOperations.GameSoundsObject.HovercraftSound.IsPlaying Then
                GeneralOperations.GameSoundsObject.HovercraftSound.Play()
            End If


            ' If both keys are held, left wins because it is checked last. Frame 1 faces right and
            ' frame 0 faces left.
            If UserInput.IsRight Then
                Me.AccX = 3
                Me.Direction = CreatueXDirection.RightDirection
                Me.RenderStage = 1
            End If
            If UserInput.IsLeft Then
                Me.AccX = -3
                Me.Direction = CreatueXDirection.LeftDirection
                Me.RenderStage = 0
            End If
            ' The jump impulse of -4 applies only while the craft is standing.
            If Me.IsStanding AndAlso UserInput.IsUp Then
                Me.AccY = -4
            End If
            If UserInput.IsSpace Then
                ' TmpY is a row index and TmpX a column. For example, MapY 200 with a
                ' rider height of 32 gives (200 - 66) \ 16 = row 8. Rows 8 to 13 in the craft's
                ' column are tested.
                Dim TmpY As Single = Me.MapY - User.CreatureHeight - 2 - 32
                Dim TmpX As Single = Me.MapX
                TmpY = TmpY \ 16

                ' Dismounting is tried only when the first tested row is above 0. If any of the
                ' six rows in the craft's column holds a block that is solid for the rider, the
                ' dismount is refused and riding continues.
                If TmpY > 0 Then
                    TmpX = TmpX \ 16
                    If User.SolidBlocks.Contains(GeneralOperations.GameMapObject.GameMap(TmpX, TmpY)) Or
                        User.SolidBlocks.Contains(GeneralOperations.GameMapObject.GameMap(TmpX, TmpY + 1)) Or
                        User.SolidBlocks.Contains(GeneralOperations.GameMapObject.GameMap(TmpX, TmpY + 2)) Or
                        User.SolidBlocks.Contains(GeneralOperations.GameMapObject.GameMap(TmpX, TmpY + 3)) Or
                        User.SolidBlocks.Contains(GeneralOperations.GameMapObject.GameMap(TmpX, TmpY + 4)) Or
                        User.SolidBlocks.Contains(GeneralOperations.GameMapObject.GameMap(TmpX, TmpY + 5)) Then
                    Else
                        ' The rider is placed 2 px above the craft's top edge, keeps the craft's
                        ' facing, and gets an upward AccY of -3. Both space flags are set to true
                        ' on the shared input object.
                        User.IsUsingSpaceCraft = False
                        User.MapX = Me.MapX
                        User.MapY = Me.MapY - Me.CreatureHeight - 2
                        User.Direction = Me.Direction
                        User.AccY = -3
                        UserInput.IsSpace = True
                        UserInput.OldSpace = True
                    End If
                End If
                ' Base physics gets Nothing as its input in every branch, so input is handled only
                ' in this method.
                MyBase.UpdateLocation(Info, Nothing)
            Else
                MyBase.UpdateLocation(Info, Nothing)
                ' The rider is snapped to the craft after the craft has moved. Unaffected is set
                ' back to 100 on every update while riding.
                User.MapX = Me.MapX
                User.MapY = Me.MapY
                User.Unaffected = 100
            End If
        Else
            MyBase.UpdateLocation(Info, Nothing)
        End If
    End Sub
End Class
