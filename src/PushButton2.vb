' A 32-pixel switch that draws frame 1 while OnState is true and frame 0 otherwise. OnState,
' LastTimeCollide and the target gate and button lists are public and are not changed here. Until
' the first update clears DebugRender, rendering also shows a label with ObjectToAffact above the
' button.
Imports AgateLib
Imports AgateLib.DisplayLib
Imports AgateLib.Geometry

Public Class PushButton2 : Inherits BaseCreature

    Public ObjectToAffact As String = ""
    Public DebugRender As Boolean = True
    Private TextSurface As AgateLib.DisplayLib.FontSurface
    Private MsgBoxWidth As Integer = 0
    Private MsgBoxHeight As Integer = 0


    Public OnState As Boolean = False
    Public LastTimeCollide As Boolean = False
    Public GatesToAffact As List(Of Gate4)
    Public ButtonsToAffact As List(Of PushButton2)

    Public Sub New()
        IsAffactedByArrow = False
        IsAffactedByExplosion = False

        If TextSurface Is Nothing Then TextSurface = GameSpritesObject.FontTimesNewRomanSize10
        CreatureType = CretureTypeEnum.CreatureType_PushButton2
        HPEffect = 0
        IsRendered = True
        AccX = 0
        AccY = 0

        RenderStage = 0
        CreatureWidth = 32
        CreatureHeight = 32
        HalfWidth = CreatureWidth \ 2
        HalfHeight = CreatureHeight \ 2

        IsAffectedByGravity = False
        CanBounce = False
        Gravity = 0
        MaxGravity = 0

        SolidBlocks = New List(Of MapBlockType)
        StandOnBlocks = New List(Of MapBlockType)

        CreatureSprites = GameSpritesObject.PushButton2Sprite
        CreatureSprites.CurrentFrameIndex = 0

        ButtonsToAffact = New List(Of PushButton2)
        GatesToAffact = New List(Of Gate4)
    End Sub
    Public Overrides Sub UpdateLocation(ByVal Info As Object, ByVal UserInput As GameInputClass)
        DebugRender = False

        If OnState Then
            RenderStage = 1
        Else
            RenderStage = 0
        End If


    End Sub
    Public Overrides Sub RenderCreature()
        If Not IsRendered Then Return

        'visibility
        If MapX < GameMapObject.ViewX1 Or MapX > GameMapObject.ViewX2 Or _
        MapY < GameMapObject.ViewY1 Or MapY > GameMapObject.ViewY2 Then
            Return
        End If

        If DebugRender Then
            'draw edit box
            If MsgBoxWidth = 0 Then
                ' The box size is measured once on first draw, so later changes to ObjectToAffact
                ' keep the old box size.
                MsgBoxWidth = TextSurface.StringDisplayWidth(ObjectToAffact) + 4
                MsgBoxHeight = TextSurface.StringDisplayHeight(ObjectToAffact) + 4
            End If
            ' Converts map to screen coordinates, centers the box over the sprite and lifts it 32
            ' pixels plus its own height above the sprite's top edge.
            Dim TX As Int64 = MapX - GameMapObject.ViewX1 + GameMapObject.ViewXShift - HalfWidth + SpriteXShift - MsgBoxWidth \ 2
            Dim TY As Int64 = MapY - GameMapObject.ViewY1 + GameMapObject.ViewYShift - CreatureHeight + SpriteYShift - 32 - MsgBoxHeight

            Display.DrawRect(TX, TY, MsgBoxWidth, MsgBoxHeight, AgateLib.Geometry.Color.White)
            ' Filling inside the one-pixel inset leaves the white outline visible as a border.
            Display.FillRect(TX + 1, TY + 1, MsgBoxWidth - 1, MsgBoxHeight - 1, AgateLib.Geometry.Color.Black)

            TextSurface.Color = AgateLib.Geometry.Color.FromArgb(255, 255, 255, 255)
            TextSurface.DrawText(TX + 2, TY + 2, ObjectToAffact)
        End If


        CreatureSprites.CurrentFrameIndex = RenderStage
        ' MapX is the sprite's horizontal center and MapY its bottom edge: MapX 200 with ViewX1
        ' 100 and no shifts draws at x = 200 - 100 - 16 = 84.
        CreatureSprites.Draw(MapX - GameMapObject.ViewX1 + GameMapObject.ViewXShift - HalfWidth + SpriteXShift, MapY - GameMapObject.ViewY1 + GameMapObject.ViewYShift - CreatureHeight + SpriteYShift)
    End Sub
End Class
