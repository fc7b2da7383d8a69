' Defines a 64x64 trigger marker that draws its ObjectToAffact label in a box with the trigger
' sprite beneath it. Drawing happens only while DebugRender is true. The first UpdateLocation call
' clears that flag, so after any update the trigger draws nothing. Like Action, it ignores
' gravity, bouncing, arrows and explosions, and has no solid or stand-on blocks. Its label box is
' measured once and then kept.
Imports AgateLib.Geometry
Imports AgateLib.DisplayLib
Public Class AlarmTrigger
    Inherits BaseCreature
    Public ObjectToAffact As String = ""
    Public DebugRender As Boolean = True
    Private TextSurface As FontSurface
    Private MsgBoxWidth As Integer = 0
    Private MsgBoxHeight As Integer = 0
    Public OnState As Boolean = False
    Public LastTimeCollide As Boolean = False
    ''' <summary>
    ''' The constructor creates this list empty. Nothing in this class adds to it.
    ''' </summary>
    Public ObjectsToAffact As List(Of RobotGenerator)
    Sub New()
        IsAffactedByArrow = False
        IsAffactedByExplosion = False
        If TextSurface Is Nothing Then TextSurface = GameSpritesObject.FontTimesNewRomanSize10
        CreatureType = CretureTypeEnum.CreatureType_AlarmTrigger
        HPEffect = 0
        IsRendered = True
        AccX = 0
        AccY = 0
        RenderStage = 0
        CreatureWidth = 64
        CreatureHeight = 64
        HalfWidth = CreatureWidth \ 2
        HalfHeight = CreatureHeight \ 2
        IsAffectedByGravity = False
        CanBounce = False
        Gravity = 0
        MaxGravity = 0
        SolidBlocks = New List(Of MapBlockType)
        StandOnBlocks = New List(Of MapBlockType)
        CreatureSprites = GameSpritesObject.AlarmTriggerSprite
        CreatureSprites.CurrentFrameIndex = 0
        ObjectsToAffact = New List(Of RobotGenerator)
    End Sub
    Public Overrides Sub UpdateLocation(ByVal Info As Object, ByVal UserInput As GameInputClass)
        ' Movement is ignored. Clearing the flag here makes the first update hide both the label
        ' and the sprite.
        DebugRender = False
    End Sub
    Public Overrides Sub RenderCreature()
        If Not IsRendered Then Exit Sub
        If MapX < GameMapObject.ViewX1 Or MapX > GameMapObject.ViewX2 Or MapY < GameMapObject.ViewY1 Or MapY > GameMapObject.ViewY2 Then Exit Sub
        If DebugRender Then
            ' The label is measured on the first render only, padded 4 pixels for the border and
            ' margin.
            If MsgBoxWidth = 0 Then
                MsgBoxWidth = TextSurface.StringDisplayWidth(ObjectToAffact) + 4
                MsgBoxHeight = TextSurface.StringDisplayHeight(ObjectToAffact) + 4
            End If
            ' This uses the same placement as Action: the box is centered on the sprite's left
            ' draw edge and lifted 32 pixels above its top.
            Dim RectX1 As Long = MapX - GameMapObject.ViewX1 + GameMapObject.ViewXShift - HalfWidth + SpriteXShift - MsgBoxWidth \ 2
            Dim RectY1 As Long = MapY - GameMapObject.ViewY1 + GameMapObject.ViewYShift - CreatureHeight + SpriteYShift - 32 - MsgBoxHeight
            Display.DrawRect(RectX1, RectY1, MsgBoxWidth, MsgBoxHeight, Color.White)
            Display.FillRect(RectX1 + 1, RectY1 + 1, MsgBoxWidth - 1, MsgBoxHeight - 1, Color.Black)
            TextSurface.Color = AgateLib.Geometry.Color.FromArgb(255, 255, 255, 255)
            TextSurface.DrawText(RectX1 + 2, RectY1 + 2, ObjectToAffact)
            ' The sprite sits inside the DebugRender block, so it is hidden together with the
            ' label.
            CreatureSprites.CurrentFrameIndex = RenderStage
            CreatureSprites.Draw(MapX - GameMapObject.ViewX1 + GameMapObject.ViewXShift - HalfWidth + SpriteXShift, MapY - GameMapObject.ViewY1 + GameMapObject.ViewYShift - CreatureHeight + SpriteYShift)
        End If

    End Sub
End Class
