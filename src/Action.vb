' Defines a stationary, non-physical 16x16 marker that draws a blinking sprite and, optionally, a
' caption box above it. The constructor turns off gravity, bouncing, arrow and explosion effects,
' and starts the message timer. Each render call fades the sprite in and out on a two-second
' cycle. The caption is typed out one character every 100 ms from construction. Its box size is
' measured on the first render and kept after that.
Imports AgateLib.Geometry
Imports AgateLib.DisplayLib
Public Class Action
    Inherits BaseCreature
    Public ActionType As String = "..."
    Public MsgTimer As Long = 0
    Public RenderMsg As Boolean = True
    Private TextSurface As FontSurface
    Private MsgBoxWidth As Integer = 0
    Private MsgBoxHeight As Integer = 0
    Sub New()
        IsAffactedByArrow = False
        IsAffactedByExplosion = False
        MsgTimer = Environment.TickCount
        If TextSurface Is Nothing Then TextSurface = GameSpritesObject.FontTimesNewRomanSize10
        CreatureType = CretureTypeEnum.CreatureType_Action
        HPEffect = 0
        IsRendered = True
        AccX = 0
        AccY = 0
        RenderStage = 0
        CreatureWidth = 16
        CreatureHeight = 16
        HalfWidth = CreatureWidth \ 2
        HalfHeight = CreatureHeight \ 2
        IsAffectedByGravity = False
        CanBounce = False
        Gravity = 0
        MaxGravity = 0
        SolidBlocks = New List(Of MapBlockType)
        StandOnBlocks = New List(Of MapBlockType)
        CreatureSprites = GameSpritesObject.ActionSprite
        CreatureSprites.CurrentFrameIndex = 0
    End Sub
    Public Overrides Sub RenderCreature()
        ' The tick count is masked to stay non-negative if it wraps, then reduced to milliseconds
        ' within the current second.
        Dim Alpha As Double = 1 - ((Environment.TickCount And Integer.MaxValue) Mod 1000) / 1000
        ' On even seconds the value is inverted, so alpha rises 0 to 1 and then falls back over
        ' two seconds. For example, 2500 ms falls in even second 2 with fraction 0.5, giving alpha
        ' 0.5.
        If (Environment.TickCount And Integer.MaxValue) \ 1000 Mod 2 = 0 Then Alpha = 1 - Alpha
        If Not IsRendered Then Exit Sub
        If MapX < GameMapObject.ViewX1 Or MapX > GameMapObject.ViewX2 Or MapY < GameMapObject.ViewY1 Or MapY > GameMapObject.ViewY2 Then Exit Sub
        CreatureSprites.CurrentFrameIndex = RenderStage
        CreatureSprites.Alpha = Alpha
        If RenderMsg Then
            ' A zero width means the box has not been measured yet. Later changes to ActionType
            ' keep the first size.
            If MsgBoxWidth = 0 Then
                MsgBoxWidth = TextSurface.StringDisplayWidth(ActionType) + 4
                MsgBoxHeight = TextSurface.StringDisplayHeight(ActionType) + 4
            End If
            ' The box is shifted left by half its width from the sprite's draw X, and its bottom
            ' edge sits 32 pixels above the sprite's top.
            Dim RectX1 As Long = MapX - GameMapObject.ViewX1 + GameMapObject.ViewXShift - HalfWidth + SpriteXShift - MsgBoxWidth \ 2
            Dim RectY1 As Long = MapY - GameMapObject.ViewY1 + GameMapObject.ViewYShift - CreatureHeight + SpriteYShift - 32 - MsgBoxHeight
            Display.DrawRect(RectX1, RectY1, MsgBoxWidth, MsgBoxHeight, Color.White)
            Display.FillRect(RectX1 + 1, RectY1 + 1, MsgBoxWidth - 1, MsgBoxHeight - 1, Color.Black)
            ' This counts characters revealed since MsgTimer. For example, 450 ms gives 4.
            Dim Letters As Long = (Environment.TickCount - MsgTimer) \ 100
            If Letters < ActionType.Length Then
                ' Text opacity follows the revealed fraction. For example, 4 of 8 letters gives
                ' CInt(127.5), which is 128.
                TextSurface.Color = AgateLib.Geometry.Color.FromArgb(CInt(Letters / ActionType.Length * 255), 255, 255, 255)
                TextSurface.DrawText(RectX1 + 2, RectY1 + 2, ActionType.Substring(0, Letters))
            Else
                TextSurface.Color = AgateLib.Geometry.Color.FromArgb(255, 255, 255, 255)
                TextSurface.DrawText(RectX1 + 2, RectY1 + 2, ActionType)
            End If
            ' The sprite is drawn at half its blink alpha while a caption is shown.
            CreatureSprites.Alpha = CreatureSprites.Alpha / 2
        End If
        CreatureSprites.Draw(MapX - GameMapObject.ViewX1 + GameMapObject.ViewXShift - HalfWidth + SpriteXShift, MapY - GameMapObject.ViewY1 + GameMapObject.ViewYShift - CreatureHeight + SpriteYShift)
    End Sub
End Class
