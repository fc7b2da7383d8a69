' Keeps every creature of the loaded map in AllCreatureList and sorts them by CreatureType into
' category lists, which hold the same object references. FillListsWithCorrectTypeOfCreature then
' wires the controls to their targets: each button or trigger gets the gates, generators, arrow
' sources or sibling buttons whose name or target string matches its ObjectToAffact. The
' per-category Update methods advance those objects each tick, and the Render methods draw them.
' The GetXxxCollidingWithCreature and GetXxxByName lookups search the sorted lists, so
' FillListsWithCorrectTypeOfCreature must run after AllCreatureList is filled and before any of
' them. ClearAll empties everything for the next load.
Imports AgateLib
Imports AgateLib.Geometry
Imports AgateLib.WinForms

Public Class GameCreaturesClass
    ''' <summary>
    ''' UserCharacter1 starts as a new Hero, but UserCharacter2 stays Nothing until something
    ''' assigns it. ClearAll sets both to Nothing.
    ''' </summary>
    Public UserCharacter1 As New Hero
    Public UserCharacter2 As Heroine
    ''' <summary>
    ''' Master list of every creature. The category lists below contain the same instances, so a
    ''' change made through one list is seen through the other.
    ''' </summary>
    Public AllCreatureList As New List(Of BaseCreature)

    ''' <summary>
    ''' BoxList is typed List(Of Box), so adding a BaseCreature here relies on an implicit narrowing
    ''' conversion. A creature tagged CreatureType_Box that is not a Box would throw
    ''' InvalidCastException at the Add.
    ''' </summary>
    Public BoxList As New List(Of Box)
    ''' <summary>
    ''' Within this class, FillListsWithCorrectTypeOfCreature never adds to DynamiteAndBombList or
    ''' ArrowList. They are only iterated by their update loops and emptied by ClearAll.
    ''' </summary>
    Public DynamiteAndBombList As New List(Of BaseCreature)
    Public ArrowList As New List(Of Arrow)
    Public EnemyList As New List(Of BaseCreature)
    Public GateList As New List(Of BaseCreature)
    Public ButtonList As New List(Of BaseCreature)
    Public InfoList As New List(Of BaseCreature)

    Public ActionList As New List(Of BaseCreature)
    Public ArrowSourceList As New List(Of BaseCreature)
    Public EffectsList As New List(Of BaseCreature)
    Public AirCraftList As New List(Of BaseCreature)
    Public EnemyGeneratorList As New List(Of BaseCreature)

    ''' <summary>
    ''' Must run once per load on a filled AllCreatureList. Nothing is cleared first, so a second
    ''' call appends every creature again and adds duplicate links to each button.
    ''' </summary>
    Public Sub FillListsWithCorrectTypeOfCreature()

        For Each CurCreature As BaseCreature In Me.AllCreatureList
            ' Each CreatureType maps to exactly one category list; many enemy kinds share
            ' EnemyList, and all gate kinds plus Teleport share GateList. Hero and Heroine match
            ' empty branches, so they join no category list, although they stay in
            ' AllCreatureList.
            If (CurCreature.CreatureType = CretureTypeEnum.CreatureType_Action) Then
                Me.ActionList.Add(CurCreature)
            ElseIf (CurCreature.CreatureType = CretureTypeEnum.CreatureType_ArrowButton) Then
                Me.ButtonList.Add(CurCreature)
            ElseIf (CurCreature.CreatureType = CretureTypeEnum.CreatureType_ArrowSource) Then
                Me.ArrowSourceList.Add(CurCreature)
            ElseIf (CurCreature.CreatureType = CretureTypeEnum.CreatureType_BatEnemy) Then
                Me.EnemyList.Add(CurCreature)
            ElseIf (CurCreature.CreatureType = CretureTypeEnum.CreatureType_Box) Then
                Me.BoxList.Add(CurCreature)
            ElseIf (CurCreature.CreatureType = CretureTypeEnum.CreatureType_Gate) Then
                Me.GateList.Add(CurCreature)
            ElseIf (CurCreature.CreatureType = CretureTypeEnum.CreatureType_Gate2) Then
                Me.GateList.Add(CurCreature)
            ElseIf (CurCreature.CreatureType = CretureTypeEnum.CreatureType_Gate3) Then
                Me.GateList.Add(CurCreature)
            ElseIf (CurCreature.CreatureType = CretureTypeEnum.CreatureType_Gate4) Then
                Me.GateList.Add(CurCreature)
            ElseIf (CurCreature.CreatureType = CretureTypeEnum.CreatureType_Hero) Then
            ElseIf (CurCreature.CreatureType = CretureTypeEnum.CreatureType_Heroine) Then
            ElseIf (CurCreature.CreatureType = CretureTypeEnum.CreatureType_Info) Then
                Me.InfoList.Add(CurCreature)
            ElseIf (CurCreature.CreatureType = CretureTypeEnum.CreatureType_Monkey) Then
                Me.EnemyList.Add(CurCreature)
            ElseIf (CurCreature.CreatureType = CretureTypeEnum.CreatureType_OnOffButton) Then
                Me.ButtonList.Add(CurCreature)
            ElseIf (CurCreature.CreatureType = CretureTypeEnum.CreatureType_OnOffButton2) Then
                Me.ButtonList.Add(CurCreature)
            ElseIf (CurCreature.CreatureType = CretureTypeEnum.CreatureType_AlarmTrigger) Then
                Me.ButtonList.Add(CurCreature)
            ElseIf (CurCreature.CreatureType = CretureTypeEnum.CreatureType_PresistantEnemy) Then
                Me.EnemyList.Add(CurCreature)
            ElseIf (CurCreature.CreatureType = CretureTypeEnum.CreatureType_PushButton) Then
                Me.ButtonList.Add(CurCreature)
            ElseIf (CurCreature.CreatureType = CretureTypeEnum.CreatureType_PushButton2) Then
                Me.ButtonList.Add(CurCreature)
            ElseIf (CurCreature.CreatureType = CretureTypeEnum.CreatureType_Smoke) Then
                Me.EffectsList.Add(CurCreature)
            ElseIf (CurCreature.CreatureType = CretureTypeEnum.CreatureType_RobotGenerator) Then
                Me.EnemyGeneratorList.Add(CurCreature)
            ElseIf (CurCreature.CreatureType = CretureTypeEnum.CreatureType_SpiderEnemy) Then
                Me.EnemyList.Add(CurCreature)
            ElseIf (CurCreature.CreatureType = CretureTypeEnum.CreatureType_StupidEnemy) Then
                Me.EnemyList.Add(CurCreature)
            ElseIf (CurCreature.CreatureType = CretureTypeEnum.CreatureType_Teleport) Then
                Me.GateList.Add(CurCreature)
            ElseIf (CurCreature.CreatureType = CretureTypeEnum.CreatureType_WolfmanEnemy) Then
                Me.EnemyList.Add(CurCreature)
            ElseIf (CurCreature.CreatureType = CretureTypeEnum.CreatureType_RobotEnemy) Then
                Me.EnemyList.Add(CurCreature)
            ElseIf (CurCreature.CreatureType = CretureTypeEnum.CreatureType_Robot2Enemy) Then
                Me.EnemyList.Add(CurCreature)
            ElseIf (CurCreature.CreatureType = CretureTypeEnum.CreatureType_Robot3Enemy) Then
                Me.EnemyList.Add(CurCreature)
            ElseIf (CurCreature.CreatureType = CretureTypeEnum.CreatureType_FlyingRobot) Then
                Me.EnemyList.Add(CurCreature)
            ElseIf (CurCreature.CreatureType = CretureTypeEnum.CreatureType_FlyingRobot2) Then
                Me.EnemyList.Add(CurCreature)
            ElseIf (CurCreature.CreatureType = CretureTypeEnum.CreatureType_FlyingRobot3) Then
                Me.EnemyList.Add(CurCreature)
            ElseIf (CurCreature.CreatureType = CretureTypeEnum.CreatureType_Electricity) Then
                Me.EnemyList.Add(CurCreature)
            ElseIf (CurCreature.CreatureType = CretureTypeEnum.CreatureType_HoverCraft) Then
                Me.AirCraftList.Add(CurCreature)
            Else
                ' An unmapped type shows a modal message with the type value, then sorting goes on
                ' with the next creature, which lands in no category list.
                MsgBox(CurCreature.CreatureType)
            End If
        Next

        'OnOffButton to Gate
        For Each CurButton As BaseCreature In Me.ButtonList
            ' Links each OnOffButton to every Gate whose ObjectName equals the button's
            ' ObjectToAffact. If several gates share the name, all of them are added. The typed
            ' casts are safe because the CreatureType check guarantees the subtype.
            If (CurButton.CreatureType = CretureTypeEnum.CreatureType_OnOffButton) Then
                Dim CurOnOffButton As OnOffButton = CurButton
                For Each CurGate As BaseCreature In Me.GateList
                    If (CurGate.CreatureType = CretureTypeEnum.CreatureType_Gate) Then
                        Dim CurGate1 As Gate = CurGate
                        If (CurOnOffButton.ObjectToAffact = CurGate1.ObjectName) Then
                            CurOnOffButton.GatesToAffact.Add(CurGate1)
                        End If
                    End If
                Next
            End If
        Next

        'PushButton to Gate2
        For Each CurButton As BaseCreature In Me.ButtonList
            ' Same name matching as above, but pairs PushButton with Gate2 only. Gate, Gate3 and
            ' Gate4 are never linked to a PushButton even if the names match.
            If (CurButton.CreatureType = CretureTypeEnum.CreatureType_PushButton) Then
                Dim CurPushButton As PushButton = CurButton
                For Each CurGate As BaseCreature In Me.GateList
                    If (CurGate.CreatureType = CretureTypeEnum.CreatureType_Gate2) Then
                        Dim CurGate1 As Gate2 = CurGate
                        If (CurPushButton.ObjectToAffact = CurGate1.ObjectName) Then
                            CurPushButton.GatesToAffact.Add(CurGate1)
                        End If
                    End If
                Next
            End If
        Next

        'OnOffButton2 to Gate3
        For Each CurButton As BaseCreature In Me.ButtonList
            ' Pairs OnOffButton2 with Gate3 by name.
            If (CurButton.CreatureType = CretureTypeEnum.CreatureType_OnOffButton2) Then
                Dim CurOnOffButton As OnOffButton2 = CurButton
                For Each CurGate As BaseCreature In Me.GateList
                    If (CurGate.CreatureType = CretureTypeEnum.CreatureType_Gate3) Then
                        Dim CurGate1 As Gate3 = CurGate
                        If (CurOnOffButton.ObjectToAffact = CurGate1.ObjectName) Then
                            CurOnOffButton.GatesToAffact.Add(CurGate1)
                        End If
                    End If
                Next
            End If
        Next

        'PushButton2 to Gate4
        For Each CurButton As BaseCreature In Me.ButtonList
            ' Pairs PushButton2 with Gate4 by name.
            If (CurButton.CreatureType = CretureTypeEnum.CreatureType_PushButton2) Then
                Dim CurPushButton As PushButton2 = CurButton
                For Each CurGate As BaseCreature In Me.GateList
                    If (CurGate.CreatureType = CretureTypeEnum.CreatureType_Gate4) Then
                        Dim CurGate1 As Gate4 = CurGate
                        If (CurPushButton.ObjectToAffact = CurGate1.ObjectName) Then
                            CurPushButton.GatesToAffact.Add(CurGate1)
                        End If
                    End If
                Next
            End If
        Next

        'AlarmTrigger to RobotGenerator
        For Each CurButton As BaseCreature In Me.ButtonList
            ' Links AlarmTrigger to RobotGenerator through the separate ObjectsToAffact
            ' collection, and searches EnemyGeneratorList rather than GateList.
            If (CurButton.CreatureType = CretureTypeEnum.CreatureType_AlarmTrigger) Then
                Dim CurAlarmTrigger As AlarmTrigger = CurButton
                For Each CurGenerator As BaseCreature In Me.EnemyGeneratorList
                    If (CurGenerator.CreatureType = CretureTypeEnum.CreatureType_RobotGenerator) Then
                        Dim CurGenerator1 As RobotGenerator = CurGenerator
                        If (CurAlarmTrigger.ObjectToAffact = CurGenerator1.ObjectName) Then
                            CurAlarmTrigger.ObjectsToAffact.Add(CurGenerator1)
                        End If
                    End If
                Next
            End If
        Next

        'Now connect Pushbuttons to other buttons
        For Each CurButton As BaseCreature In Me.ButtonList
            ' Groups PushButtons that share a target by comparing ObjectToAffact on both sides,
            ' not ObjectName. The inner loop also visits the outer button, so each button lists
            ' itself. Example: three PushButtons all aimed at the same gate each end up with three
            ' entries in ButtonsToAffact.
            If (CurButton.CreatureType = CretureTypeEnum.CreatureType_PushButton) Then
                Dim CurButton1 As PushButton = CurButton
                For Each CurButton3 As BaseCreature In Me.ButtonList
                    If (CurButton3.CreatureType = CretureTypeEnum.CreatureType_PushButton) Then
                        Dim CurButton2 As PushButton = CurButton3
                        If (CurButton1.ObjectToAffact = CurButton2.ObjectToAffact) Then
                            CurButton1.ButtonsToAffact.Add(CurButton2)
                        End If
                    End If
                Next
            End If
        Next

        'Now connect pushbuttons2 to other buttons
        For Each CurButton As BaseCreature In Me.ButtonList
            ' Same self-inclusive grouping for PushButton2, kept apart from PushButton, so the two
            ' kinds never join each other's group.
            If (CurButton.CreatureType = CretureTypeEnum.CreatureType_PushButton2) Then
                Dim CurButton1 As PushButton2 = CurButton
                For Each CurButton3 As BaseCreature In Me.ButtonList
                    If (CurButton3.CreatureType = CretureTypeEnum.CreatureType_PushButton2) Then
                        Dim CurButton2 As PushButton2 = CurButton3
                        If (CurButton1.ObjectToAffact = CurButton2.ObjectToAffact) Then
                            CurButton1.ButtonsToAffact.Add(CurButton2)
                        End If
                    End If
                Next
            End If
        Next

        'Now connect ArrowSources to other buttons
        For Each CurButtonTemp As BaseCreature In Me.ButtonList
            ' An ArrowButton is bound to each ArrowSource whose ObjectName equals its
            ' ObjectToAffact. A button with no match keeps an empty ArrowSources list.
            If (CurButtonTemp.CreatureType = CretureTypeEnum.CreatureType_ArrowButton) Then
                Dim CurArrowButton1 As ArrowButton = CurButtonTemp
                For Each CurArrowSource As BaseCreature In Me.ArrowSourceList
                    If (CurArrowSource.CreatureType = CretureTypeEnum.CreatureType_ArrowSource) Then
                        Dim CurArrowSource1 As ArrowSource = CurArrowSource
                        If (CurArrowButton1.ObjectToAffact = CurArrowSource1.ObjectName) Then
                            CurArrowButton1.ArrowSources.Add(CurArrowSource1)
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Unlike most update loops, aircraft are advanced whether or not IsRendered is set.
    ''' </summary>
    Public Sub UpdateAllAirCrafts(ByVal Info As Object, ByVal CreatureControlInput As GameInputClass)
        For Each A As BaseCreature In Me.AirCraftList
            A.UpdateLocation(Info, CreatureControlInput)
        Next
    End Sub
    Public Sub UpdateAllBoxes(ByVal Info As Object, ByVal CreatureControlInput As GameInputClass)
        ' Only boxes flagged IsRendered are advanced, so hidden boxes keep their state until the
        ' flag is set again.
        For Each A As Box In Me.BoxList
            If (A.IsRendered = True) Then
                A.UpdateLocation(Info, CreatureControlInput)
            End If
        Next
    End Sub
    Public Sub UpdateAllDynamiteAndBomb(ByVal Info As Object, ByVal CreatureControlInput As GameInputClass)
        ' Entries must derive from BaseCreature; the loop only advances the ones flagged
        ' IsRendered.
        For Each A As BaseCreature In Me.DynamiteAndBombList
            If (A.IsRendered = True) Then
                A.UpdateLocation(Info, CreatureControlInput)
            End If
        Next
    End Sub
    Public Sub UpdateAllArrows(ByVal Info As Object, ByVal CreatureControlInput As GameInputClass)
        ' Iterating as Arrow means each entry must be an Arrow for the implicit cast to succeed.
        For Each A As Arrow In Me.ArrowList
            If (A.IsRendered = True) Then
                A.UpdateLocation(Info, CreatureControlInput)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Walks the master list, which includes every categorised object, Hero and Heroine entries as
    ''' well. Calling this in the same tick as a category update advances those creatures twice.
    ''' </summary>
    Public Sub UpdateAllCreatures(ByVal Info As Object, ByVal CreatureControlInput As GameInputClass)
        For Each A As BaseCreature In Me.AllCreatureList
            If (A.IsRendered = True) Then
                A.UpdateLocation(Info, CreatureControlInput)
            End If
        Next
    End Sub
    Public Sub UpdateAllEnemies(ByVal Info As Object, ByVal CreatureControlInput As GameInputClass)
        ' Covers all enemy kinds sorted into EnemyList, including Electricity, and skips any not
        ' flagged IsRendered.
        For Each A As BaseCreature In Me.EnemyList
            If (A.IsRendered = True) Then
                A.UpdateLocation(Info, CreatureControlInput)
            End If
        Next
    End Sub
    Public Sub UpdateAllArrowSources(ByVal Info As Object, ByVal CreatureControlInput As GameInputClass)
        ' Arrow sources are advanced only while IsRendered is set.
        For Each A As BaseCreature In Me.ArrowSourceList
            If (A.IsRendered = True) Then
                A.UpdateLocation(Info, CreatureControlInput)
            End If
        Next
    End Sub
    Public Sub UpdateAllEffects(ByVal Info As Object, ByVal CreatureControlInput As GameInputClass)
        ' Smoke effects are advanced only while IsRendered is set.
        For Each A As BaseCreature In Me.EffectsList
            If (A.IsRendered = True) Then
                A.UpdateLocation(Info, CreatureControlInput)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Each character receives the other character as its Info argument. The update is skipped when
    ''' the flag is False, when the character is Nothing, or while it is using a spacecraft.
    ''' </summary>
    Public Sub UpdateUserCharacterLocation(ByVal CreatureControlInput As GameInputClass, ByVal UpdateHero As Boolean, ByVal UpdateHeroine As Boolean)

        ' AndAlso short-circuits, so IsUsingSpaceCraft is only read once the character is known
        ' not to be Nothing.
        If (UpdateHero = True AndAlso Me.UserCharacter1 Is Nothing = False AndAlso Me.UserCharacter1.IsUsingSpaceCraft = False) Then
            Me.UserCharacter1.UpdateLocation(Me.UserCharacter2, CreatureControlInput)
        End If

        If (UpdateHeroine = True AndAlso Me.UserCharacter2 Is Nothing = False AndAlso Me.UserCharacter2.IsUsingSpaceCraft = False) Then
            Me.UserCharacter2.UpdateLocation(Me.UserCharacter1, CreatureControlInput)
        End If

    End Sub
    ''' <summary>
    ''' Buttons always get Nothing as input, whatever CreatureControlInput was passed. There is no
    ''' IsRendered filter, so every button updates each call.
    ''' </summary>
    Public Sub UpdateAllButtons(ByVal Info As Object, ByVal CreatureControlInput As GameInputClass)
        For Each A As BaseCreature In Me.ButtonList
            A.UpdateLocation(Info, Nothing)
        Next
    End Sub
    ''' <summary>
    ''' Gates and teleports all update with Nothing as input, rendered or not.
    ''' </summary>
    Public Sub UpdateAllGates(ByVal Info As Object, ByVal CreatureControlInput As GameInputClass)
        For Each A As BaseCreature In Me.GateList
            A.UpdateLocation(Info, Nothing)
        Next
    End Sub
    ''' <summary>
    ''' Generators update with Nothing as input and no IsRendered filter.
    ''' </summary>
    Public Sub UpdateAllEnemyGenerators(ByVal Info As Object, ByVal CreatureControlInput As GameInputClass)
        For Each A As BaseCreature In Me.EnemyGeneratorList
            A.UpdateLocation(Info, Nothing)
        Next
    End Sub
    ''' <summary>
    ''' There is no Nothing check, so calling this after ClearAll, or before a Hero is assigned,
    ''' throws NullReferenceException.
    ''' </summary>
    Public Sub RenderHero()
        UserCharacter1.RenderCreature()
    End Sub
    ''' <summary>
    ''' Requires UserCharacter2 to be set; it starts as Nothing.
    ''' </summary>
    Public Sub RenderHeroine()
        UserCharacter2.RenderCreature()
    End Sub
    ''' <summary>
    ''' Draws every entry in AllCreatureList, not only EnemyList, and applies no IsRendered filter.
    ''' </summary>
    Public Sub RenderEnemies()
        For Each A As BaseCreature In Me.AllCreatureList
            A.RenderCreature()
        Next
    End Sub
    Public Sub ClearAll()

        ' Dropping the references here is what lets UpdateUserCharacterLocation skip both
        ' characters until new ones are assigned.
        Me.UserCharacter1 = Nothing
        Me.UserCharacter2 = Nothing
        'in c++, we may need to destroy the objects referenced in the AllCreatureList.
        Me.AllCreatureList.Clear()
        ' Each category list must be emptied along with the master list. Otherwise stale objects
        ' would still be updated, and FillListsWithCorrectTypeOfCreature would append the new
        ' map's objects after them.
        Me.BoxList.Clear()
        Me.DynamiteAndBombList.Clear()
        Me.ArrowList.Clear()
        Me.EnemyList.Clear()
        Me.GateList.Clear()
        Me.ArrowSourceList.Clear()
        Me.ButtonList.Clear()
        Me.InfoList.Clear()

        Me.ActionList.Clear()
        Me.EffectsList.Clear()
        Me.AirCraftList.Clear()
        Me.EnemyGeneratorList.Clear()
    End Sub
    ''' <summary>
    ''' Removes matches only from AllCreatureList and BoxList. The same object stays in any other
    ''' category list and in button link lists, where it keeps being updated and can still be found.
    ''' </summary>
    Public Sub RemoveObjectsAtLocationXY(ByVal X As Long, ByVal Y As Long)
        Dim A As Integer
        ' Counting down keeps RemoveAt from shifting unvisited items. Example: with 5 items,
        ' removing index 3 moves index 4 down, but index 4 was already checked and the loop
        ' continues at 2.
        For A = Me.AllCreatureList.Count - 1 To 0 Step -1
            ' Only an exact position match removes an object; an overlapping footprint at other
            ' coordinates is kept. And evaluates both comparisons, which costs nothing here
            ' because the item is always present.
            If (Me.AllCreatureList.Item(A).MapX = X And Me.AllCreatureList.Item(A).MapY = Y) Then
                Me.AllCreatureList.RemoveAt(A)
            End If
        Next

        ' Boxes are checked separately so a removed box also stops being updated by
        ' UpdateAllBoxes.
        For A = Me.BoxList.Count - 1 To 0 Step -1
            If (Me.BoxList.Item(A).MapX = X And Me.BoxList.Item(A).MapY = Y) Then
                Me.BoxList.RemoveAt(A)
            End If
        Next

    End Sub
    ''' <summary>
    ''' Returns the first teleport in GateList order whose ObjectName equals the argument, or
    ''' Nothing if none matches. Duplicate names resolve to the earliest entry.
    ''' </summary>
    Public Function GetTeleportByName(ByVal TeleportName As String) As Teleport
        For Each A As BaseCreature In Me.GateList
            If (A.CreatureType = CretureTypeEnum.CreatureType_Teleport) Then
                Dim B As Teleport = A
                If (B.ObjectName = TeleportName) Then
                    Return B
                End If
            End If

        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Asks the creature whether the teleport's rectangle, given by MapX, MapY, CreatureWidth and
    ''' CreatureHeight, overlaps it. The first hit in GateList order wins; otherwise the result is
    ''' Nothing.
    ''' </summary>
    Public Function GetTeleportCollidingWithCreature(ByVal pCreature As BaseCreature) As Teleport
        For Each A As BaseCreature In Me.GateList
            If (A.CreatureType = CretureTypeEnum.CreatureType_Teleport) Then
                If (pCreature.DoesObjectCollideWithCreature(A.MapX, A.MapY, A.CreatureWidth, A.CreatureHeight) = True) Then
                    ' Returning A relies on an implicit narrowing conversion from BaseCreature to
                    ' Teleport, which is valid because of the type check.
                    Return A
                End If

            End If

        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Same collision search restricted to CreatureType_Gate. Callers must handle a Nothing result
    ''' when no gate overlaps.
    ''' </summary>
    Public Function GetGate1CollidingWithCreature(ByVal pCreature As BaseCreature) As Gate
        For Each A As BaseCreature In Me.GateList
            If (A.CreatureType = CretureTypeEnum.CreatureType_Gate) Then
                If (pCreature.DoesObjectCollideWithCreature(A.MapX, A.MapY, A.CreatureWidth, A.CreatureHeight) = True) Then
                    Return A
                End If
            End If

        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Collision search limited to Gate2 entries; first overlap in list order is returned.
    ''' </summary>
    Public Function GetGate2CollidingWithCreature(ByVal pCreature As BaseCreature) As Gate2
        For Each A As BaseCreature In Me.GateList
            If (A.CreatureType = CretureTypeEnum.CreatureType_Gate2) Then
                If (pCreature.DoesObjectCollideWithCreature(A.MapX, A.MapY, A.CreatureWidth, A.CreatureHeight) = True) Then
                    Return A
                End If
            End If

        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Collision search limited to Gate3 entries; returns Nothing when none overlaps.
    ''' </summary>
    Public Function GetGate3CollidingWithCreature(ByVal pCreature As BaseCreature) As Gate3
        For Each A As BaseCreature In Me.GateList
            If (A.CreatureType = CretureTypeEnum.CreatureType_Gate3) Then
                If (pCreature.DoesObjectCollideWithCreature(A.MapX, A.MapY, A.CreatureWidth, A.CreatureHeight) = True) Then
                    Return A
                End If
            End If

        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Collision search limited to Gate4 entries; first overlap in list order is returned.
    ''' </summary>
    Public Function GetGate4CollidingWithCreature(ByVal pCreature As BaseCreature) As Gate4
        For Each A As BaseCreature In Me.GateList
            If (A.CreatureType = CretureTypeEnum.CreatureType_Gate4) Then
                If (pCreature.DoesObjectCollideWithCreature(A.MapX, A.MapY, A.CreatureWidth, A.CreatureHeight) = True) Then
                    Return A
                End If
            End If

        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Searches ButtonList for the first OnOffButton overlapping the creature. OnOffButton2 entries
    ''' are not matched.
    ''' </summary>
    Public Function GetOnOffButtonCollidingWithCreature(ByVal pCreature As BaseCreature) As OnOffButton
        For Each A As BaseCreature In Me.ButtonList
            If (A.CreatureType = CretureTypeEnum.CreatureType_OnOffButton) Then
                If (pCreature.DoesObjectCollideWithCreature(A.MapX, A.MapY, A.CreatureWidth, A.CreatureHeight) = True) Then
                    Return A
                End If
            End If

        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Searches only PushButton entries, so a PushButton2 under the creature is not returned.
    ''' </summary>
    Public Function GetPushButtonCollidingWithCreature(ByVal pCreature As BaseCreature) As PushButton
        For Each A As BaseCreature In Me.ButtonList
            If (A.CreatureType = CretureTypeEnum.CreatureType_PushButton) Then
                If (pCreature.DoesObjectCollideWithCreature(A.MapX, A.MapY, A.CreatureWidth, A.CreatureHeight) = True) Then
                    Return A
                End If
            End If

        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the first ArrowButton overlapping the creature, or Nothing.
    ''' </summary>
    Public Function GetArrowButtonCollidingWithCreature(ByVal pCreature As BaseCreature) As ArrowButton
        For Each A As BaseCreature In Me.ButtonList
            If (A.CreatureType = CretureTypeEnum.CreatureType_ArrowButton) Then
                If (pCreature.DoesObjectCollideWithCreature(A.MapX, A.MapY, A.CreatureWidth, A.CreatureHeight) = True) Then
                    Return A
                End If
            End If

        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Name lookup among Gate entries only. A Gate2 with the same name is not returned; the first
    ''' match in list order wins.
    ''' </summary>
    Public Function GetGate1ByName(ByVal pName As String) As Gate
        For Each A As BaseCreature In Me.GateList
            If (A.CreatureType = CretureTypeEnum.CreatureType_Gate) Then
                Dim B As Gate = A
                If (B.ObjectName = pName) Then
                    Return B
                End If
            End If

        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Name lookup among Gate2 entries only, returning Nothing when no gate has that ObjectName.
    ''' </summary>
    Public Function GetGate2ByName(ByVal pName As String) As Gate2
        For Each A As BaseCreature In Me.GateList
            If (A.CreatureType = CretureTypeEnum.CreatureType_Gate2) Then
                Dim B As Gate2 = A
                If (B.ObjectName = pName) Then
                    Return B
                End If
            End If

        Next
        Return Nothing
    End Function

End Class
