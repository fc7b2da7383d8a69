''' <summary>
''' Drives a creature's behaviour as a table-driven state machine. On each update, GenerateInput
''' turns the tile map around the creature, a random roll and the nearest player's position into a
''' list of input flags. UpdateCreatureAction then asks the FSMRule at index CurrentState in
''' RuleList for the first rule whose input appears in that list. It applies that rule's action to
''' the creature's acceleration, direction or bomb lists and moves CurrentState to the rule's next
''' state. CurrentState is the only state kept between updates, so RuleList must be filled, with
''' every next state a valid index, before the first update.
''' </summary>
Public Class FiniteStateMachine

    ''' <summary>
    ''' Index into RuleList of the active state; because it starts at 0, RuleList needs at least one
    ''' rule before UpdateCreatureAction first runs.
    ''' </summary>
    Public CurrentState As Long = 0

    ''' <summary>
    ''' Action codes start at 1, and UpdateCreatureAction handles each of these twelve values in its
    ''' own branch.
    ''' </summary>
    Public Enum FiniteStateMachineActionsEnums

        FSMA_SetDirectionRight = 1
        FSMA_SetDirectionLeft = 2
        FSMA_SetAccX = 3
        FSMA_ReverseAccX = 4
        FSMA_IncreaseAccX = 5
        FSMA_DecreaseAccX = 6
        FSMA_Jump = 7
        FSMA_IncreaseAccY = 8
        FSMA_DecreaseACCY = 9
        FSMA_SetAccY = 10
        FSMA_NoAction = 11
        FSMA_ShootBouncingBomb = 12
    End Enum

    ''' <summary>
    ''' GenerateInput always adds exactly one flag from each complementary pair, so every list it
    ''' returns holds seven of these values.
    ''' </summary>
    Public Enum FiniteStateMachineInputEnums


        FSMI_NoBlockInFront
        FSMI_BlockInFront
        FSMI_NoNextBlockBelow
        FSMI_NextBlockBelow
        FSMI_CharVisible
        FSMI_CharInvisible
        FSMI_NextBlockAbove
        FSMI_NoNextBlockAbove
        FSMI_Random_ON
        FSMI_Random_OFF
        FSMI_BlockAbove
        FSMI_BlockBelow
        FSMI_NoBlockAbove
        FSMI_NoBlockBelow


    End Enum

    ''' <summary>
    ''' Rule table for one state: the four lists are parallel, so entry i of each list together
    ''' forms one rule (on this input, do this action with this parameter, then go to this state).
    ''' </summary>
    Public Class FSMRule

        Public CurrentState As Long

        Public CurrentStateInputs As New List(Of FiniteStateMachineInputEnums)

        Public CurrentStateActions As New List(Of FiniteStateMachineActionsEnums)

        Public NextStates As New List(Of Long)

        Public ActionParam As New List(Of Long)

        ''' <summary>
        ''' Appending to all four lists in one call keeps them the same length, which GetAction
        ''' relies on when it indexes all of them with the same counter.
        ''' </summary>
        Sub AddNewRule(ByVal NextInput As FiniteStateMachineInputEnums, ByVal NextAction As FiniteStateMachineActionsEnums, ByVal NextState As Long, ByVal ActionParameter As Long)

            CurrentStateInputs.Add(NextInput)
            CurrentStateActions.Add(NextAction)
            NextStates.Add(NextState)
            ActionParam.Add(ActionParameter)

        End Sub

        ''' <summary>
        ''' Rules are tried in the order they were added, and the first rule whose input appears
        ''' anywhere in InputList wins. A table that covers both sides of any one pair therefore
        ''' always matches something.
        ''' </summary>
        Sub GetAction(ByVal InputList As List(Of FiniteStateMachineInputEnums), ByRef Action As FiniteStateMachineActionsEnums, ByRef Params As Long, ByRef nextstate As Long)

            For ctr1 As Integer = 0 To Me.CurrentStateInputs.Count - 1
                For ctr2 As Integer = 0 To InputList.Count - 1
                    If CurrentStateInputs(ctr1) = InputList(ctr2) Then
                        Action = CurrentStateActions(ctr1)
                        Params = ActionParam(ctr1)
                        nextstate = NextStates(ctr1)
                        Exit Sub
                    End If
                Next
            Next

            ' With no match, Params and nextstate keep whatever the caller passed in;
            ' UpdateCreatureAction passes fresh zero locals, so an unmatched state falls back to
            ' state 0 with no action.
            Action = FiniteStateMachineActionsEnums.FSMA_NoAction

        End Sub


    End Class

    Public RuleList As New Generic.List(Of FSMRule)

    ''' <summary>
    ''' Threshold for FSMI_Random_ON: Next(1, 100) yields 1 to 99, so with 50 the values 1 to 49
    ''' turn it on, 49 chances in 99.
    ''' </summary>
    Public RandomFactor As Integer = 50

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Every probe is a pixel offset from MapX and MapY, turned into tile indices by integer
    ''' division by 16 and looked up in GameMap; a tile counts as a block only when the creature's
    ''' own SolidBlocks contains its value.
    ''' </summary>
    Public Function GenerateInput(ByVal Obj As BaseCreature, ByRef GameCreaturesObj As GameCreaturesClass, ByRef GameMapObj As GameMapClass, ByVal GameRandomObj As Random) As List(Of FiniteStateMachineInputEnums)

        Dim inputs As New List(Of FiniteStateMachineInputEnums)

        Dim x As Single
        Dim y As Integer

        ' Probes one pixel above MapY, 8 pixels past half the creature's width on the side it
        ' faces. Facing right with MapX 100, MapY 64 and width 16: x = 100 + 8 + 8 = 116, tile 7;
        ' y = 63, tile 3.
        If Obj.Direction = CreatueXDirection.LeftDirection Then
            x = Obj.MapX - (Obj.CreatureWidth / 2) - 8
            y = Obj.MapY - 1
            x \= 16
            y \= 16

            If Obj.SolidBlocks.Contains(GameMapObj.GameMap(x, y)) Then
                inputs.Add(FiniteStateMachineInputEnums.FSMI_BlockInFront)
            End If
        Else
            x = Obj.MapX + (Obj.CreatureWidth / 2) + 8
            y = Obj.MapY - 1
            x \= 16
            y \= 16
            If Obj.SolidBlocks.Contains(GameMapObj.GameMap(x, y)) Then
                inputs.Add(FiniteStateMachineInputEnums.FSMI_BlockInFront)
            End If
        End If

        ' Whichever side was probed, the opposite flag is added when no block was found, so rules
        ' can test either presence or absence.
        If inputs.Contains(FiniteStateMachineInputEnums.FSMI_BlockInFront) = False Then
            inputs.Add(FiniteStateMachineInputEnums.FSMI_NoBlockInFront)
        End If


        ' Checks the tile 9 pixels below MapY, a full creature width plus 8 pixels ahead; when
        ' that tile is not solid, FSMI_NoNextBlockBelow reports no floor ahead.
        If Obj.Direction = CreatueXDirection.LeftDirection Then
            x = Obj.MapX - Obj.CreatureWidth - 8
            y = Obj.MapY + 9
            x \= 16
            y \= 16
            If Obj.SolidBlocks.Contains(GameMapObj.GameMap(x, y)) Then
                inputs.Add(FiniteStateMachineInputEnums.FSMI_NextBlockBelow)
            End If
        Else
            x = Obj.MapX + Obj.CreatureWidth + 8
            y = Obj.MapY + 9
            x \= 16
            y \= 16
            If Obj.SolidBlocks.Contains(GameMapObj.GameMap(x, y)) Then
                inputs.Add(FiniteStateMachineInputEnums.FSMI_NextBlockBelow)
            End If
        End If
        If inputs.Contains(FiniteStateMachineInputEnums.FSMI_NextBlockBelow) = False Then
            inputs.Add(FiniteStateMachineInputEnums.FSMI_NoNextBlockBelow)
        End If


        ' Looks ahead on the row 9 pixels above the creature's top. The flag needs that tile to be
        ' solid, while the two tiles on the creature's side of it in the same row, and the tile
        ' directly above it, are not.
        If Obj.Direction = CreatueXDirection.LeftDirection Then
            x = Obj.MapX - Obj.CreatureWidth - 8
            y = (Obj.MapY - Obj.CreatureHeight - 9)
            x \= 16
            y \= 16
            If Obj.SolidBlocks.Contains(GameMapObj.GameMap(x, y)) _
              And Obj.SolidBlocks.Contains(GameMapObj.GameMap(x + 1, y)) = False _
              And Obj.SolidBlocks.Contains(GameMapObj.GameMap(x + 2, y)) = False _
              And Obj.SolidBlocks.Contains(GameMapObj.GameMap(x, y - 1)) = False Then
                inputs.Add(FiniteStateMachineInputEnums.FSMI_NextBlockAbove)
            End If
        Else
            x = Obj.MapX + Obj.CreatureWidth + 8
            y = (Obj.MapY - Obj.CreatureHeight - 9)
            x \= 16
            y \= 16
            If Obj.SolidBlocks.Contains(GameMapObj.GameMap(x, y)) _
              And Obj.SolidBlocks.Contains(GameMapObj.GameMap(x - 1, y)) = False _
              And Obj.SolidBlocks.Contains(GameMapObj.GameMap(x - 2, y)) = False _
              And Obj.SolidBlocks.Contains(GameMapObj.GameMap(x, y - 1)) = False Then
                inputs.Add(FiniteStateMachineInputEnums.FSMI_NextBlockAbove)
            End If
        End If
        If inputs.Contains(FiniteStateMachineInputEnums.FSMI_NextBlockAbove) = False Then
            inputs.Add(FiniteStateMachineInputEnums.FSMI_NoNextBlockAbove)
        End If

        If GameRandomObj.Next(1, 100) < RandomFactor Then
            inputs.Add(FiniteStateMachineInputEnums.FSMI_Random_ON)
        End If

        If inputs.Contains(FiniteStateMachineInputEnums.FSMI_Random_ON) = False Then
            inputs.Add(FiniteStateMachineInputEnums.FSMI_Random_OFF)
        End If

        'Char Visibility Logic
        Dim Playerdistance1 As Long = 9999999999
        ' Both distances start at a large sentinel so that a missing player loses the comparison
        ' below.
        Dim Playerdistance2 As Long = 9999999999
        ' Distance is Manhattan: horizontal plus vertical pixel gap.
        If GameCreaturesObj.UserCharacter1 IsNot Nothing Then
            Playerdistance1 = Math.Abs(Obj.MapX - GameCreaturesObj.UserCharacter1.MapX) + Math.Abs(Obj.MapY - GameCreaturesObj.UserCharacter1.MapY)
        End If

        If GameCreaturesObj.UserCharacter2 IsNot Nothing Then
            Playerdistance2 = Math.Abs(Obj.MapX - GameCreaturesObj.UserCharacter2.MapX) + Math.Abs(Obj.MapY - GameCreaturesObj.UserCharacter2.MapY)
        End If

        ' Only the nearer player is tested. On equal distances, including when neither player
        ' exists, neither branch runs and the creature reports FSMI_CharInvisible.
        If Playerdistance1 < Playerdistance2 Then
            ' Visible means within 70 pixels vertically and less than 150 pixels horizontally on
            ' the side the creature faces; a player behind it is never seen.
            If Math.Abs(Obj.MapY - GameCreaturesObj.UserCharacter1.MapY) < 70 Then
                If Obj.Direction = CreatueXDirection.LeftDirection Then
                    If GameCreaturesObj.UserCharacter1.MapX < Obj.MapX And Obj.MapX - GameCreaturesObj.UserCharacter1.MapX < 150 Then
                        inputs.Add(FiniteStateMachineInputEnums.FSMI_CharVisible)
                    End If
                Else
                    If GameCreaturesObj.UserCharacter1.MapX > Obj.MapX And GameCreaturesObj.UserCharacter1.MapX - Obj.MapX < 150 Then
                        inputs.Add(FiniteStateMachineInputEnums.FSMI_CharVisible)
                    End If
                End If
            End If
        ElseIf Playerdistance2 < Playerdistance1 Then
            If Math.Abs(Obj.MapY - GameCreaturesObj.UserCharacter2.MapY) < 70 Then
                If Obj.Direction = CreatueXDirection.LeftDirection Then
                    If GameCreaturesObj.UserCharacter2.MapX < Obj.MapX And Obj.MapX - GameCreaturesObj.UserCharacter2.MapX < 150 Then
                        inputs.Add(FiniteStateMachineInputEnums.FSMI_CharVisible)
                    End If
                Else
                    If GameCreaturesObj.UserCharacter2.MapX > Obj.MapX And GameCreaturesObj.UserCharacter2.MapX - Obj.MapX < 150 Then
                        inputs.Add(FiniteStateMachineInputEnums.FSMI_CharVisible)
                    End If
                End If
            End If
        End If
        If inputs.Contains(FiniteStateMachineInputEnums.FSMI_CharVisible) = False Then
            inputs.Add(FiniteStateMachineInputEnums.FSMI_CharInvisible)
        End If

        ' Same shape test as the look-ahead probe, but in the creature's own column above its
        ' head, checking the two tiles to the right and the one above.
        x = Obj.MapX
        y = (Obj.MapY - Obj.CreatureHeight - 9)
        x \= 16
        y \= 16
        If Obj.SolidBlocks.Contains(GameMapObj.GameMap(x, y)) _
        And Obj.SolidBlocks.Contains(GameMapObj.GameMap(x + 1, y)) = False _
        And Obj.SolidBlocks.Contains(GameMapObj.GameMap(x + 2, y)) = False _
        And Obj.SolidBlocks.Contains(GameMapObj.GameMap(x, y - 1)) = False Then
            inputs.Add(FiniteStateMachineInputEnums.FSMI_BlockAbove)
        End If
        If inputs.Contains(FiniteStateMachineInputEnums.FSMI_BlockAbove) = False Then
            inputs.Add(FiniteStateMachineInputEnums.FSMI_NoBlockAbove)
        End If


        ' Tile 9 pixels below MapY in the creature's own column; the flag also requires the two
        ' tiles to its right, and the tile above it, to be non-solid.
        x = Obj.MapX
        y = (Obj.MapY + 9)
        x \= 16
        y \= 16
        If Obj.SolidBlocks.Contains(GameMapObj.GameMap(x, y)) _
        And Obj.SolidBlocks.Contains(GameMapObj.GameMap(x + 1, y)) = False _
        And Obj.SolidBlocks.Contains(GameMapObj.GameMap(x + 2, y)) = False _
        And Obj.SolidBlocks.Contains(GameMapObj.GameMap(x, y - 1)) = False Then
            inputs.Add(FiniteStateMachineInputEnums.FSMI_BlockBelow)
        End If
        If inputs.Contains(FiniteStateMachineInputEnums.FSMI_BlockBelow) = False Then
            inputs.Add(FiniteStateMachineInputEnums.FSMI_NoBlockBelow)
        End If

        Return inputs

    End Function

    ''' <summary>
    ''' Decisions are made only while the creature stands, so an airborne creature keeps its motion
    ''' and its state until it lands.
    ''' </summary>
    Sub UpdateCreatureAction(ByVal OBJ As BaseCreature, ByRef GameCreaturesObj As GameCreaturesClass, ByRef GameMapObj As GameMapClass, ByVal GameRandomObj As Random, ByVal GameTimeObj As GameTimeClass)

        If OBJ.IsStanding = False Then
            Exit Sub
        End If

        Dim InputList As List(Of FiniteStateMachineInputEnums) = GenerateInput(OBJ, GameCreaturesObj, GameMapObj, GameRandomObj)

        Dim Params As Single

        ' CurrentState is used directly as a list index, so an out-of-range next state throws here
        ' on the following update.
        Dim CurrentRule As FSMRule = Me.RuleList.Item(CurrentState)

        Dim action As FiniteStateMachineActionsEnums


        Dim nextstate As Long

        ' All twelve action codes have a branch below and only one can match, so CurrentState
        ' always moves to nextstate on a standing update.
        CurrentRule.GetAction(InputList, action, Params, nextstate)

        If action = FiniteStateMachineActionsEnums.FSMA_DecreaseAccX Then

            ' Params is a percentage of the current value per time unit: AccX 2, Params 50 and
            ' GameTimeDiff 1 give 2 - 2 * 0.5 * 1 = 1.
            OBJ.AccX = OBJ.AccX - (OBJ.AccX * (Params / 100)) * GameTimeObj.GameTimeDiff
            CurrentState = nextstate

        End If

        If action = FiniteStateMachineActionsEnums.FSMA_DecreaseACCY Then

            OBJ.AccY = OBJ.AccY - (OBJ.AccY * (Params / 100)) * GameTimeObj.GameTimeDiff
            CurrentState = nextstate

        End If

        If action = FiniteStateMachineActionsEnums.FSMA_IncreaseAccX Then

            ' Params is in hundredths added per time unit: Params 50 with GameTimeDiff 2 adds 1 to
            ' AccX.
            OBJ.AccX = OBJ.AccX + ((Params / 100) * GameTimeObj.GameTimeDiff)
            CurrentState = nextstate

        End If

        If action = FiniteStateMachineActionsEnums.FSMA_IncreaseAccY Then

            OBJ.AccY = OBJ.AccY + ((Params / 100) * GameTimeObj.GameTimeDiff)
            CurrentState = nextstate

        End If

        If action = FiniteStateMachineActionsEnums.FSMA_Jump Then

            If OBJ.IsStanding Then
                ' Jump sets AccY outright to Params hundredths, with no scaling by elapsed time.
                OBJ.AccY = (Params / 100)
                CurrentState = nextstate

            End If

        End If

        If action = FiniteStateMachineActionsEnums.FSMA_NoAction Then

            CurrentState = nextstate

        End If


        If action = FiniteStateMachineActionsEnums.FSMA_ReverseAccX Then

            ' Flips the sign of horizontal motion without touching Direction, so facing and
            ' movement can disagree until a SetDirection action runs.
            OBJ.AccX = 0 - OBJ.AccX
            CurrentState = nextstate

        End If

        If action = FiniteStateMachineActionsEnums.FSMA_SetAccX Then

            OBJ.AccX = (Params / 100)
            CurrentState = nextstate

        End If

        If action = FiniteStateMachineActionsEnums.FSMA_SetAccY Then


            OBJ.AccY = (Params / 100)
            CurrentState = nextstate

        End If

        If action = FiniteStateMachineActionsEnums.FSMA_SetDirectionLeft Then

            ' Only the sign can change: AccX 3 becomes -3, while -3 or 0 stays as it is, so speed
            ' is kept and motion is forced left.
            If OBJ.AccX > 0 Then

                OBJ.AccX = -OBJ.AccX

            End If
            OBJ.Direction = CreatueXDirection.LeftDirection
            CurrentState = nextstate

        End If

        If action = FiniteStateMachineActionsEnums.FSMA_SetDirectionRight Then
            ' Mirror of the left case: a negative AccX becomes positive, while zero and positive
            ' values are kept.
            If OBJ.AccX < 0 Then

                OBJ.AccX = -OBJ.AccX

            End If
            OBJ.Direction = CreatueXDirection.RightDirection
            CurrentState = nextstate

        End If

        ' The bomb starts at the creature and joins the bomb and creature lists, as the bombs that
        ' robots lay do. It flies the way the creature faces, Params hundredths of a pixel a step.
        If action = FiniteStateMachineActionsEnums.FSMA_ShootBouncingBomb Then

            Dim Bomb As New IgnitedEnemyBouncingBomb(OBJ.MapX, OBJ.MapY, Params / 100, 0.1)
            ' The speed Params / 100 is negated for a left-facing creature, so a positive Params
            ' always throws the bomb toward the facing side.
            If OBJ.Direction = CreatueXDirection.LeftDirection Then Bomb.AccX = -Bomb.AccX
            GameCreaturesObj.DynamiteAndBombList.Add(Bomb)
            GameCreaturesObj.AllCreatureList.Add(Bomb)
            CurrentState = nextstate

        End If

    End Sub
End Class
