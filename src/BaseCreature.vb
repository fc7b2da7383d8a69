''' <summary>
''' Shared state and default behaviour for the map objects derived from it: position, velocity,
''' collision block lists, a sprite, and per-tick physics against the tile grid
''' GameMapObject.GameMap, whose cells are 16 pixels square. MapX is the horizontal centre and MapY
''' the bottom edge in pixels; AccX and AccY are velocities scaled by GameTimeObject.GameTimeDiff.
''' Each tick, UpdateLocation (by default UpdateLocationBase) proposes a new position, tests the
''' tiles around it, adjusts velocity for bouncing, stopping or gravity, then commits the position.
''' RenderCreature draws the sprite relative to the view. Subclass constructors set fields after
''' this constructor runs and may override either method.
''' </summary>
Public Class BaseCreature
    Public CreatureType As CretureTypeEnum
    Public IsRendered As Boolean
    Public IsAffectedByGravity As Boolean
    Public MapX As Single
    Public MapY As Single
    Public AccY As Single
    Public AccX As Single
    ''' <summary>
    ''' Tile types that block movement in every direction; the constructor fills five defaults that
    ''' subclasses may replace.
    ''' </summary>
    Public SolidBlocks As List(Of MapBlockType)
    ''' <summary>
    ''' Tile types that only stop downward movement; they are checked in the falling scans but never
    ''' for sideways or upward motion.
    ''' </summary>
    Public StandOnBlocks As List(Of MapBlockType)
    Public Direction As CreatueXDirection
    Public RenderStage As Integer
    Public CreatureWidth As Integer
    Public CreatureHeight As Integer
    Public CreatureSprites As AgateLib.Sprites.Sprite
    Public CanBounce As Boolean
    Public IsStanding As Boolean
    ''' <summary>
    ''' Added to AccY per unit of GameTimeDiff while nothing is hit vertically; AccY is then capped
    ''' at MaxGravity.
    ''' </summary>
    Public Gravity As Single
    Public MaxGravity As Single
    Public HPEffect As Integer
    ''' <summary>
    ''' Set during one update when water touches the head or feet row. The next update consumes it,
    ''' moving at 1/2.5 speed and clearing it.
    ''' </summary>
    Public SteppedInWater As Boolean
    Public SpriteXShift As Integer = 0
    Public SpriteYShift As Integer = 0
    ''' <summary>
    ''' True after an update in which row TopY + 1 holds water in any checked column.
    ''' </summary>
    Public CoveredWithWater As Boolean = False
    Public ControlMode As CreatureControlModeEnum

    Public IsAffactedByArrow As Boolean = False
    Public IsAffactedByExplosion As Boolean = False
    ''' <summary>
    ''' Derived from the size by integer halving, so any code that changes CreatureWidth or
    ''' CreatureHeight must recompute these.
    ''' </summary>
    Protected HalfWidth As Integer
    Protected HalfHeight As Integer


    Public Sub New()

        ' These are defaults for a falling, bouncing 16-pixel creature.
        IsRendered = True
        MapX = 50.0F
        MapY = 30.0F
        AccY = 0.0F
        SolidBlocks = New List(Of MapBlockType)
        StandOnBlocks = New List(Of MapBlockType)
        SolidBlocks.Add(MapBlockType.BrickBlock)
        SolidBlocks.Add(MapBlockType.RocksBlock)
        SolidBlocks.Add(MapBlockType.GrassBlock)
        SolidBlocks.Add(MapBlockType.TreeBranches)
        SolidBlocks.Add(MapBlockType.FactoryBrick)
        Direction = CreatueXDirection.RightDirection
        RenderStage = 0
        CreatureWidth = 16
        CreatureHeight = 16
        HalfWidth = CreatureWidth \ 2
        HalfHeight = CreatureHeight \ 2
        IsAffectedByGravity = True
        CanBounce = True
        Gravity = 3.0
        MaxGravity = 30.0

    End Sub

    ''' <summary>
    ''' Horizontal collision is resolved first against NewMapX; vertical checks then use the current
    ''' MapX with NewMapY. The result is written back only at the end, so an early return leaves the
    ''' position unchanged.
    ''' </summary>
    Public Sub UpdateLocationBase(ByVal Info As Object, ByVal CreatureControlInput As GameInputClass)
        ' A creature switched off, including by the edge check below, is frozen and skips all
        ' physics.
        If Not (IsRendered) Then
            Return
        End If


        Dim NewMapX As Double
        Dim NewMapY As Double

        ' Example: with AccX = 10 and GameTimeDiff = 1, the creature moves 10 pixels normally but
        ' 4 pixels in water. The flag is cleared here and set again further down only if water is
        ' still touched.
        If SteppedInWater = False Then
            NewMapX = MapX + AccX * GameTimeObject.GameTimeDiff
            NewMapY = MapY + AccY * GameTimeObject.GameTimeDiff
        Else
            NewMapX = MapX + (AccX / 2.5) * GameTimeObject.GameTimeDiff
            NewMapY = MapY + (AccY / 2.5) * GameTimeObject.GameTimeDiff
            SteppedInWater = False
        End If


        Dim iNewMapY As Integer
        Dim iXWidth As Integer
        Dim iYHeight As Integer

        Dim LeftX As Integer
        Dim RightX As Integer
        Dim TopY As Integer
        Dim BottomY As Integer

        Dim i As Integer
        Dim j As Integer
        ' Only the side the creature moves toward is tested, and no horizontal test runs when AccX
        ' is 0.
        If AccX < 0 Then
            'leftDirection
            iXWidth = NewMapX - HalfWidth
            ' Assignment to Integer rounds to nearest. The rows span the body from one pixel below
            ' the top to one pixel above the feet; with NewMapY = 100 and height 16, that is
            ' pixels 85 to 99, rows 5 to 6.
            iYHeight = NewMapY - 1
            iNewMapY = NewMapY - CreatureHeight + 1
            TopY = iNewMapY \ 16
            BottomY = iYHeight \ 16
            LeftX = iXWidth \ 16

            For i = 0 To SolidBlocks.Count - 1
                For j = TopY To BottomY
                    ' On the first solid tile in the leading column the move is cancelled. A
                    ' bouncer without gravity reverses AccX fully; one with gravity reverses and
                    ' divides by 1.5 (AccX = -6 becomes 4). A non-bouncer stops.
                    If SolidBlocks(i) = GameMapObject.GameMap(LeftX, j) Then
                        NewMapX = MapX
                        If CanBounce = True Then
                            If IsAffectedByGravity = False Then
                                AccX = -AccX
                            Else
                                AccX = (-AccX) / 1.5
                            End If
                        Else
                            AccX = 0
                        End If
                        ' Leaves both loops so velocity changes only once per tick.
                        GoTo EndLeftXModify
                    End If
                Next
            Next
EndLeftXModify:
        ElseIf AccX > 0 Then
            'Right Direction

            iXWidth = NewMapX + HalfWidth
            iYHeight = NewMapY - 1
            iNewMapY = NewMapY - CreatureHeight + 1
            TopY = iNewMapY \ 16
            BottomY = iYHeight \ 16
            RightX = iXWidth \ 16


            For i = 0 To SolidBlocks.Count - 1
                For j = TopY To BottomY
                    ' Mirrors the left case, using the column under NewMapX + HalfWidth.
                    If SolidBlocks(i) = GameMapObject.GameMap(RightX, j) Then
                        NewMapX = MapX
                        If CanBounce = True Then
                            If IsAffectedByGravity = False Then
                                AccX = -AccX
                            Else
                                AccX = (-AccX) / 1.5
                            End If
                        Else
                            AccX = 0
                        End If
                        GoTo EndRightXModify
                    End If
                Next
            Next
EndRightXModify:
        End If

        ' The probe looks one pixel above the head and one below the feet. With MapX = 100,
        ' HalfWidth 8 and NewMapY = 100, columns 5 to 6 and rows 5 to 6 are checked.
        LeftX = MapX - HalfWidth
        RightX = MapX + HalfWidth
        iNewMapY = NewMapY - CreatureHeight - 1
        BottomY = NewMapY + 1


        LeftX = LeftX \ 16
        RightX = RightX \ 16
        TopY = iNewMapY \ 16
        BottomY = BottomY \ 16

        ' Within three cells of any map edge the creature is switched off and its new position
        ' discarded. The margin also keeps the row and column lookups below inside the array.
        If RightX >= GameMapObject.GameMap.GetLength(0) - 3 Or LeftX < 3 Then
            IsRendered = False
            Return
        End If

        If BottomY >= GameMapObject.GameMap.GetLength(1) - 3 Or TopY < 3 Then
            IsRendered = False
            Return
        End If

        ' Water flags are refreshed only for creatures that use gravity or bounce; others keep
        ' their previous values.
        If IsAffectedByGravity = True Then
            CoveredWithWater = False
            For i = LeftX To RightX
                If (GameMapObject.GameMap(i, BottomY) = MapBlockType.WaterBlock) Or (GameMapObject.GameMap(i, TopY) = MapBlockType.WaterBlock) Then
                    SteppedInWater = True
                End If

                If GameMapObject.GameMap(i, TopY + 1) = MapBlockType.WaterBlock Then
                    CoveredWithWater = True
                End If
            Next

            ' AccY >= 0 counts as falling, so a resting creature keeps probing the row under its
            ' feet.
            If AccY >= 0 Then
                'Moving down

                IsStanding = False
                Dim ColliderExists As Boolean = False

                Dim Collide As Boolean = False


                For i = 0 To SolidBlocks.Count - 1
                    For j = LeftX To RightX
                        If SolidBlocks(i) = GameMapObject.GameMap(j, BottomY) Then
                            Collide = True
                            Exit For
                        End If
                    Next

                    ' A bouncer keeps its NewMapY and reverses with damping (AccY = 9 becomes -6).
                    ' A non-bouncer stops, is snapped to the top of the hit row and marked
                    ' standing: feet at 95 probe pixel 96, row 6, so MapY becomes 96.
                    If Collide = True Then
                        If CanBounce = True Then
                            If AccY > 0 Then
                                AccY = (-AccY) / 1.5
                            End If
                        Else
                            AccY = 0
                            NewMapY = BottomY * 16

                            IsStanding = True
                        End If
                        ColliderExists = True
                        Exit For
                    End If
                Next


                ' Collide is not reset after the solid scan. If StandOnBlocks is non-empty, this
                ' loop's first pass repeats the solid hit's outcome, which the AccY > 0 guard and
                ' the identical snap leave unchanged.
                For i = 0 To StandOnBlocks.Count - 1
                    For j = LeftX To RightX
                        If StandOnBlocks(i) = GameMapObject.GameMap(j, BottomY) Then
                            Collide = True
                            Exit For
                        End If
                    Next

                    If Collide = True Then
                        If CanBounce = True Then
                            If AccY > 0 Then
                                AccY = (-AccY) / 1.5
                            End If

                        Else
                            AccY = 0
                            NewMapY = BottomY * 16
                            IsStanding = True
                        End If
                        ColliderExists = True
                        Exit For
                    End If
                Next

                ' Gravity accumulates only when neither scan hit. For example, Gravity 3 with
                ' GameTimeDiff 1 takes AccY from 0 to 3, 6 and so on, up to MaxGravity 30.
                If ColliderExists = False Then
                    AccY = AccY + Gravity * GameTimeObject.GameTimeDiff
                    If AccY > MaxGravity Then
                        AccY = MaxGravity
                    End If
                End If


            Else
                ' Moving up

                IsStanding = False
                Dim ColliderExists As Boolean = False
                Dim Collide As Boolean = False


                ' Rising checks only SolidBlocks, so StandOnBlocks tiles can be passed from below.
                For i = 0 To SolidBlocks.Count - 1
                    For j = LeftX To RightX
                        If SolidBlocks(i) = GameMapObject.GameMap(j, TopY) Then
                            Collide = True
                            Exit For
                        End If
                    Next

                    ' A bouncer turns a rise into a damped fall (AccY = -9 becomes 6). A
                    ' non-bouncer just loses its upward speed, and Y is not snapped.
                    If Collide = True Then
                        If CanBounce = True Then
                            If AccY < 0 Then
                                AccY = (-AccY) / 1.5
                            End If
                        Else
                            AccY = 0

                        End If
                        ColliderExists = True
                        Exit For
                    End If
                Next

                ' A rising creature slows under gravity; the cap only matters once AccY turns
                ' positive.
                If ColliderExists = False Then
                    AccY = AccY + Gravity * GameTimeObject.GameTimeDiff
                    If AccY > MaxGravity Then
                        AccY = MaxGravity
                    End If
                End If

            End If


        Else
            'not affected by gravity

            If CanBounce = True Then
                ' Without gravity, only bouncers get vertical checks; gravity-free non-bouncers
                ' keep AccY and pass through tiles vertically.
                CoveredWithWater = False
                For i = LeftX To RightX
                    If (GameMapObject.GameMap(i, BottomY) = MapBlockType.WaterBlock) Or (GameMapObject.GameMap(i, TopY) = MapBlockType.WaterBlock) Then
                        SteppedInWater = True
                    End If

                    If GameMapObject.GameMap(i, TopY + 1) = MapBlockType.WaterBlock Then
                        CoveredWithWater = True
                    End If
                Next

                If AccY >= 0 Then
                    'Moving down

                    IsStanding = False
                    Dim ColliderExists As Boolean = False

                    Dim Collide As Boolean = False


                    For i = 0 To SolidBlocks.Count - 1
                        For j = LeftX To RightX
                            If SolidBlocks(i) = GameMapObject.GameMap(j, BottomY) Then
                                Collide = True
                                Exit For
                            End If
                        Next

                        If Collide = True Then

                            ' Gravity-free bounces reverse AccY at full strength, with no damping
                            ' and no added gravity, so speed is kept.
                            AccY = -AccY
                            ColliderExists = True
                            Exit For
                        End If
                    Next


                    For i = 0 To StandOnBlocks.Count - 1
                        For j = LeftX To RightX
                            If StandOnBlocks(i) = GameMapObject.GameMap(j, BottomY) Then
                                Collide = True
                                Exit For
                            End If
                        Next

                        If Collide = True Then

                            ' The guard stops a second flip while Collide is still true from the
                            ' solid scan above.
                            If AccY > 0 Then AccY = -AccY

                            ColliderExists = True
                            Exit For
                        End If
                    Next


                Else
                    ' Moving up

                    IsStanding = False
                    Dim ColliderExists As Boolean = False
                    Dim Collide As Boolean = False


                    For i = 0 To SolidBlocks.Count - 1
                        For j = LeftX To RightX
                            If SolidBlocks(i) = GameMapObject.GameMap(j, TopY) Then
                                Collide = True
                                Exit For
                            End If
                        Next

                        If Collide = True Then

                            AccY = -AccY
                            ColliderExists = True
                            Exit For
                        End If
                    Next

                End If


            End If
        End If

        ' The position is committed only here, after all checks, with the Double values narrowed
        ' to Single.
        MapX = NewMapX
        MapY = NewMapY
    End Sub

    Public Overridable Sub UpdateLocation(ByVal Info As Object, ByVal CreatureControlInput As GameInputClass)
        UpdateLocationBase(Info, CreatureControlInput)
    End Sub

    Public Overridable Sub RenderCreature()
        If Not (IsRendered) Then
            Return
        End If

        ' Only the anchor point is tested, so a sprite whose anchor is just outside the view is
        ' not drawn even if part of it would be visible.
        If (MapX < GameMapObject.ViewX1) Or (MapX > GameMapObject.ViewX2) Or (MapY < GameMapObject.ViewY1) Or (MapY > GameMapObject.ViewY2) Then
            Return
        End If


        CreatureSprites.CurrentFrameIndex = RenderStage
        ' Converts map space to screen space and shifts from the centre/bottom anchor to the
        ' sprite's top-left; SpriteXShift and SpriteYShift add per-creature offsets.
        CreatureSprites.Draw(MapX - GameMapObject.ViewX1 + GameMapObject.ViewXShift - HalfWidth + SpriteXShift, MapY - GameMapObject.ViewY1 + GameMapObject.ViewYShift - CreatureHeight + SpriteYShift)
        Return
    End Sub


    ''' <summary>
    ''' Treats the object and this creature as boxes centred on their given points. It returns True
    ''' when they overlap on both axes, with touching edges counting as overlap.
    ''' </summary>
    Public Function DoesObjectCollideWithCreature(ByVal ObjX As Single, ByVal ObjY As Single, ByVal ObjWidth As Integer, ByVal ObjHeight As Integer) As Boolean


        ' Halving uses floating division, and the assignment rounds to the nearest integer.
        Dim ObjL As Integer = ObjX - ObjWidth / 2
        Dim ObjR As Integer = ObjX + ObjWidth / 2
        Dim ObjT As Integer = ObjY - ObjHeight / 2
        Dim ObjB As Integer = ObjY + ObjHeight / 2

        Dim CreatureL As Integer = MapX - CreatureWidth / 2
        Dim CreatureR As Integer = MapX + CreatureWidth / 2
        Dim CreatureT As Integer = MapY - CreatureHeight / 2
        Dim CreatureB As Integer = MapY + CreatureHeight / 2

        ' Example: a creature at MapX 100 with width 16 spans 92 to 108. An object at 115 with
        ' width 14 spans 108 to 122; ObjL = 108 lies in range, so the X test passes.
        If (ObjL >= CreatureL And ObjL <= CreatureR) OrElse (ObjR >= CreatureL And ObjR <= CreatureR) OrElse (ObjL >= CreatureL And ObjR <= CreatureR) OrElse (CreatureL >= ObjL And CreatureR <= ObjR) Then
            If (ObjT >= CreatureT And ObjT <= CreatureB) OrElse (ObjB >= CreatureT And ObjB <= CreatureB) OrElse (ObjT >= CreatureT And ObjB <= CreatureB) OrElse (CreatureT >= ObjT And CreatureB <= ObjB) Then
                Return True
            End If
        End If
        Return False
    End Function


End Class
