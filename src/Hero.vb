''' <summary>
''' A character that the player drives, that can hand control to a Heroine passed in as Info, or
''' that in demo mode is moved through AccX alone. Each UpdateLocation pauses the hero during an axe
''' swing, tracks air under water, turns input into AccX, AccY and a weapon choice, calls the base
''' class for movement, then picks an animation frame, starts or stops the running sound and records
''' the position in a ring buffer of HistoryItem entries. RenderCreature reads what the update left
''' behind: the blink counter Unaffected, the axe flags and RenderStage. The constructor must run
''' first, since it builds HistoryQueue and fetches the sound and sprites both steps use.
''' </summary>
Public Class Hero
    Inherits BaseCreature
    ''' <summary>
    ''' Must be True for keys 3 and 5 to affect the Heroine passed in Info; the constructor sets it
    ''' False.
    ''' </summary>
    Public CanSwitchWithOtherPlayer As Boolean

    Public MaxHP As Integer = 100
    Public CurrentHP As Integer = 100
    ''' <summary>
    ''' Blink counter: starts at 100, drops by 1 per update down to 0, and while above 0
    ''' RenderCreature skips frames where it rounds to an even number.
    ''' </summary>
    Public Unaffected As Single = 100
    Public RunningSound As AgateLib.AudioLib.SoundBuffer
    ''' <summary>
    ''' Ring buffer of 101 reused entries; HistoryQueueIndex points at the newest entry written.
    ''' </summary>
    Public HistoryQueue As List(Of HistoryItem)
    Public HistoryQueueIndex As Integer
    ''' <summary>
    ''' Updates since the hero was last airborne: reset to 0 while not standing, plus 1 each
    ''' standing update.
    ''' </summary>
    Public LastIsNotStandingIndex As Long = 0
    Public HasAxe As Boolean = False
    Public HeroAxeSprite As AgateLib.Sprites.Sprite
    Public IsUsingAxe As Boolean
    ''' <summary>
    ''' TickCount when the swing began; the swing lasts 3000 ms and its animation is timed from
    ''' here.
    ''' </summary>
    Public IsUsingAxeTimeStamp As Long
    Public IsUsingSpaceCraft As Boolean = False
    Public CurrentSpaceCraft As BaseCreature = Nothing

    Public Overrides Sub UpdateLocation(ByVal Info As Object, ByVal UserInput As GameInputClass)

        Dim LastMapXLocation As Single
        Dim isrunning As Boolean
        Dim TempHis As Hero.HistoryItem
        ' While swinging the update returns early, so the hero neither reads input, moves nor
        ' writes history; on the first update past 3000 ms the swing ends and that update carries
        ' on normally.
        If IsUsingAxe = True Then
            If System.Environment.TickCount - IsUsingAxeTimeStamp > 3000 Then
                IsUsingAxe = False
                ' Targets the tile 8 pixels ahead in the facing direction and 8 pixels below MapY,
                ' with 16-pixel tiles. Example facing right at MapX 100, MapY 40: bx = 108 \ 16 =
                ' 6, by = 48 \ 16 = 3.
                Dim bx As Long = MapX
                Dim by As Long = MapY + 8
                If Direction = CreatueXDirection.RightDirection Then
                    bx = MapX + 8
                Else
                    bx = MapX - 8
                End If
                bx = bx \ 16
                by = by \ 16
                ' Only a BreakableBrick is cleared; any other block at that tile is left as it is.
                If GeneralOperations.GameMapObject.GameMap(bx, by) = MapBlockType.BreakableBrick Then
                    GeneralOperations.GameMapObject.GameMap(bx, by) = MapBlockType.EmptyBlock
                End If
            Else

                Exit Sub
            End If
        End If
        isrunning = False
        ' In demo mode input, air and control switching are skipped; the facing is taken from the
        ' sign of AccX, and zero keeps the last facing.
        If IsInDemoMode = False Then
            If CoveredWithWater = True Then
                ' Air is the milliseconds left of 30000 since AirCounter was last reset. Example:
                ' submerged at tick 1000, now 25000 gives 6000; after 30 s every update costs 5
                ' HP, with no lower bound on CurrentHP here.
                Air = 30000 - (System.Environment.TickCount - AirCounter)
                If Air <= 0 Then
                    CurrentHP -= 5
                End If
            Else
                ' Out of water the timer restarts, so each dive gets the full 30000 ms.
                Air = 30000
                AirCounter = System.Environment.TickCount
            End If

            ' Key 3 swaps control: this hero leaves ControlModePlayer and the Heroine becomes the
            ' player, so the checks below already stop reading input for this hero in this same
            ' update.
            If Me.ControlMode = CreatureControlModeEnum.ControlModePlayer AndAlso UserInput.Is3 Then
                If CanSwitchWithOtherPlayer = True AndAlso Not Info Is Nothing Then
                    ControlMode = CreatureControlModeEnum.ControlModeSwithchedToPlayer
                    Dim tempChar As Heroine = Info
                    tempChar.ControlMode = CreatureControlModeEnum.ControlModePlayer
                End If
            End If
            ' Key 5 sets the Heroine to wait while this hero keeps control.
            If Me.ControlMode = CreatureControlModeEnum.ControlModePlayer AndAlso UserInput.Is5 Then
                If CanSwitchWithOtherPlayer = True AndAlso Not Info Is Nothing Then

                    Dim tempChar As Heroine = Info
                    tempChar.ControlMode = CreatureControlModeEnum.ControlModeWaitForPlayer
                End If


            End If
            If Me.ControlMode = CreatureControlModeEnum.ControlModePlayer AndAlso UserInput.IsUp Then
                ' A jump can only start from the ground, with an upward speed of 3.1.
                If IsStanding = True Then
                    AccY = -3.1
                End If
            End If
            ' Reset every update, so the hero stops as soon as no direction key is held; speed is
            ' 3, or 4 with shoes, and if both keys are held left is checked last and wins.
            AccX = 0
            If Me.ControlMode = CreatureControlModeEnum.ControlModePlayer AndAlso UserInput.IsRight Then
                AccX = 3
                If HasShoe = True Then AccX += 1
                Direction = CreatueXDirection.RightDirection
            End If

            If Me.ControlMode = CreatureControlModeEnum.ControlModePlayer AndAlso UserInput.IsLeft Then
                AccX = -3
                If HasShoe = True Then AccX -= 1
                Direction = CreatueXDirection.LeftDirection
            End If
            ' Keys 1, 2 and 6 choose dynamite, bouncing bomb or axe as the current weapon.
            If Me.ControlMode = CreatureControlModeEnum.ControlModePlayer AndAlso UserInput.Is1 Then
                CurrentWeapon = Box.BoxContent.Dynamite
            End If
            If Me.ControlMode = CreatureControlModeEnum.ControlModePlayer AndAlso UserInput.Is2 Then
                CurrentWeapon = Box.BoxContent.BounceingBomb
            End If
            If Me.ControlMode = CreatureControlModeEnum.ControlModePlayer AndAlso UserInput.Is6 Then
                CurrentWeapon = Box.BoxContent.Axe
            End If
        Else
            If AccX > 0 Then
                Direction = CreatueXDirection.RightDirection
            ElseIf AccX < 0 Then
                Direction = CreatueXDirection.LeftDirection
            End If
        End If
        Unaffected -= 1
        If Unaffected < 0 Then
            Unaffected = 0
        End If
        ' Saved before the base movement so that an actual change of position, not just a pressed
        ' key, decides whether the hero is running.
        LastMapXLocation = MapX
        MyBase.UpdateLocation(Info, Nothing)
        ' Frame choice: 3 or 7 in the air, a walk cycle when moving on the ground, 2 or 6 standing
        ' still; frames 4 to 7 are the left-facing versions of 0 to 3.
        If IsStanding = False Then
            If Direction = CreatueXDirection.LeftDirection Then
                RenderStage = 7
            Else
                RenderStage = 3
            End If
        Else
            If AccX <> 0 Then
                Dim c As Integer

                ' Walk cycle follows position, not time: each 10 pixels steps through frames 2, 0,
                ' 2, 1. Example: MapX 135 gives 13 Mod 4 = 1, frame 0, or 4 facing left.
                c = (MapX \ 10) Mod 4
                If c = 0 Then
                    RenderStage = 2
                End If
                If c = 1 Then
                    RenderStage = 0
                End If
                If c = 2 Then
                    RenderStage = 2
                End If
                If c = 3 Then
                    RenderStage = 1
                End If
                If Direction = CreatueXDirection.LeftDirection Then RenderStage += 4
            Else
                If Direction = CreatueXDirection.LeftDirection Then
                    RenderStage = 6
                Else
                    RenderStage = 2
                End If
            End If

        End If
        If LastMapXLocation <> MapX And IsStanding = True Then
            isrunning = True
        End If
        ' The sound starts only when running begins and stops when it ends, so it is not restarted
        ' while already playing.
        If (isrunning = True) And (RunningSound.IsPlaying = False) Then
            RunningSound.Play()
        Else
            If (isrunning = False) And (RunningSound.IsPlaying = True) Then
                RunningSound.Stop()
            End If
        End If
        TempHis = HistoryQueue(HistoryQueueIndex)
        If IsStanding = False Then
            LastIsNotStandingIndex = 0
        Else
            LastIsNotStandingIndex += 1
        End If
        ' Both branches advance the index, wrapping at 101 so the oldest entry is overwritten
        ' (index 100 goes to 0), and fill the entry in place, which works because HistoryItem is a
        ' class held by reference. Positions are truncated to whole pixels.
        If (AccX <> 0) Or (AccY <> 0) Then
            HistoryQueueIndex = (HistoryQueueIndex + 1) Mod HistoryQueue.Count
            TempHis = HistoryQueue(HistoryQueueIndex)
            TempHis.MapX = Math.Truncate(MapX)
            TempHis.MapY = Math.Truncate(MapY)
            TempHis.IsStanding = IsStanding
            TempHis.RenderStage = RenderStage
        ElseIf LastIsNotStandingIndex < 110 Then
            HistoryQueueIndex = (HistoryQueueIndex + 1) Mod HistoryQueue.Count
            TempHis = HistoryQueue(HistoryQueueIndex)
            TempHis.MapX = Math.Truncate(MapX)
            TempHis.MapY = Math.Truncate(MapY)
            TempHis.IsStanding = IsStanding
            TempHis.RenderStage = RenderStage
        End If

    End Sub
    Public CurrentWeapon As Box.BoxContent = Box.BoxContent.Empty
    Public HasShoe As Boolean = False
    Public DynamiteCount As Integer = 0
    Public BouncingBombCount As Integer = 0
    Public HasGlove As Boolean = False
    ''' <summary>
    ''' Set at construction, so time counts from creation until the first dry update resets it.
    ''' </summary>
    Public AirCounter As Long = System.Environment.TickCount
    ''' <summary>
    ''' Remaining underwater time in milliseconds, recomputed each player update.
    ''' </summary>
    Public Air As Integer = 30000
    Public IsInDemoMode As Boolean = False
    Public Overrides Sub RenderCreature()
        Dim SpriteObject As AgateLib.Sprites.Sprite
        Dim SpriteWidth As Integer
        Dim ind As Integer
        Dim ElpasedTime As Long
        Dim SwingStep As Integer
        If IsRendered = False Then Exit Sub
        If (Me.MapX < GameMapObject.ViewX1) Or (Me.MapX > GameMapObject.ViewX2) Or (MapY < GameMapObject.ViewY1) Or (MapY > GameMapObject.ViewY2) Then Exit Sub
        ' Blink: while Unaffected is positive, frames where it rounds to an even number draw
        ' nothing, axe included.
        If Unaffected > 0 Then
            If (Math.Round(Unaffected) Mod 2) = 0 Then Exit Sub
        End If
        ' The held axe shows only when it is the chosen weapon, owned, not mid-swing and the hero
        ' is player-controlled; it is drawn before the body so the body covers it.
        If (CurrentWeapon = Box.BoxContent.Axe) AndAlso HasAxe AndAlso Not IsUsingAxe AndAlso Me.ControlMode = CreatureControlModeEnum.ControlModePlayer Then
            If Direction = CreatueXDirection.LeftDirection Then
                ' SpriteWidth is an extra leftward offset from the body's left edge, 5 facing left
                ' and 10 facing right; SpriteXShift is not applied to the held axe.
                SpriteObject = GameSpritesObject.AxeLeftSprite : SpriteWidth = 5
            Else
                SpriteObject = GameSpritesObject.AxeRightSprite : SpriteWidth = 10
            End If
            If IsRendered = False Then Exit Sub
            If (Me.MapX < GameMapObject.ViewX1) Or (Me.MapX > GameMapObject.ViewX2) Or (MapY < GameMapObject.ViewY1) Or (MapY > GameMapObject.ViewY2) Then Exit Sub

            SpriteObject.Draw(MapX - GameMapObject.ViewX1 + GameMapObject.ViewXShift - HalfWidth - SpriteWidth, MapY - GameMapObject.ViewY1 + GameMapObject.ViewYShift - CreatureHeight + SpriteYShift)
        End If
        If IsUsingAxe = True Then
            ' The swing loops every 250 ms in 62 ms steps, playing frames 0, 1, 2, 1; facing right
            ' adds 3. At 248 to 249 ms, SwingStep is 4 and ind stays 0. At 1130 ms elapsed:
            ' 130 \ 62 = 2, which gives frame 2, or 5 facing right.
            ElpasedTime = (System.Environment.TickCount - IsUsingAxeTimeStamp) Mod 250
            SwingStep = ElpasedTime \ 62
            ind = 0
            If SwingStep = 0 Then
                ind = 0
            End If
            If SwingStep = 1 Then
                ind = 1
            End If
            If SwingStep = 2 Then
                ind = 2
            End If
            If SwingStep = 3 Then
                ind = 1
            End If
            If Direction = CreatueXDirection.RightDirection Then
                ind += 3
            End If
            ' During the swing the axe sprite replaces the body sprite: frames 0 to 2 facing left,
            ' 3 to 5 facing right.
            HeroAxeSprite.CurrentFrameIndex = ind
            HeroAxeSprite.Draw(MapX - GameMapObject.ViewX1 + GameMapObject.ViewXShift - HalfWidth + SpriteXShift, MapY - GameMapObject.ViewY1 + GameMapObject.ViewYShift - CreatureHeight + SpriteYShift)
        Else
            CreatureSprites.CurrentFrameIndex = RenderStage
            CreatureSprites.Draw(MapX - GameMapObject.ViewX1 + GameMapObject.ViewXShift - HalfWidth + SpriteXShift, MapY - GameMapObject.ViewY1 + GameMapObject.ViewYShift - CreatureHeight + SpriteYShift)
        End If
    End Sub
    Public Sub New()
        IsAffactedByArrow = True
        IsAffactedByExplosion = True
        CreatureType = CretureTypeEnum.CreatureType_Hero
        IsRendered = True
        MapX = 50
        MapY = 30
        AccY = 0
        ' The hero collides with these five block types; StandOnBlocks stays empty.
        SolidBlocks = New List(Of MapBlockType)
        StandOnBlocks = New List(Of MapBlockType)
        SolidBlocks.Add(MapBlockType.BrickBlock)
        SolidBlocks.Add(MapBlockType.RocksBlock)
        SolidBlocks.Add(MapBlockType.GrassBlock)
        SolidBlocks.Add(MapBlockType.BreakableBrick)
        SolidBlocks.Add(MapBlockType.FactoryBrick)
        Direction = CreatueXDirection.RightDirection
        RenderStage = 0
        ' An 18 by 32 box with MapX at its centre and MapY at its bottom edge; SpriteXShift -2
        ' draws the image 2 pixels left of that.
        CreatureWidth = 18
        SpriteXShift = -2
        CreatureHeight = 32
        HalfWidth = CreatureWidth \ 2
        HalfHeight = CreatureHeight \ 2
        IsAffectedByGravity = True
        CanBounce = False
        Gravity = 0.1
        MaxGravity = 10
        CreatureSprites = GameSpritesObject.HeroSprite
        CreatureSprites.CurrentFrameIndex = 1
        ControlMode = CreatureControlModeEnum.ControlModePlayer
        RunningSound = GameSoundsObject.RunningSound
        HistoryQueue = New List(Of HistoryItem)
        ' 0 To 100 is inclusive, so the ring holds 101 entries, each starting at position 0, 0.
        For n As Integer = 0 To 100
            HistoryQueue.Add(New HistoryItem)
        Next
        HistoryQueueIndex = 0
        CanSwitchWithOtherPlayer = False
        HeroAxeSprite = GameSpritesObject.HeroAxeSprite
    End Sub
    ''' <summary>
    ''' One recorded step: whole-pixel position, ground contact and frame index, written in place by
    ''' UpdateLocation.
    ''' </summary>
    Public Class HistoryItem
        Public MapX As Single
        Public MapY As Single
        Public IsStanding As Boolean
        Public RenderStage As Integer
    End Class

End Class
