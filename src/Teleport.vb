' A 16-pixel teleport marker drawn with a pulsing transparency and a steady spin, both computed
' from the tick count at draw time. ObjectName and TeleportTo are public names shown in the debug
' label until the first update clears DebugRender; Closed is not read here.
Imports AgateLib
Imports AgateLib.DisplayLib
Imports AgateLib.Geometry

Public Class Teleport : Inherits BaseCreature
    Public ObjectName As String = ""
    Public TeleportTo As String = ""

    Public DebugRender As Boolean = True
    Private TextSurface As AgateLib.DisplayLib.FontSurface
    Private MsgBoxWidth As Integer = 0
    Private MsgBoxHeight As Integer = 0

    Public Closed As Boolean = True 'opens when matching code is in
    Public Sub New()
        IsAffactedByArrow = False
        IsAffactedByExplosion = False

        If TextSurface Is Nothing Then TextSurface = GameSpritesObject.FontTimesNewRomanSize10
        CreatureType = CretureTypeEnum.CreatureType_Teleport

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

        CreatureSprites = GameSpritesObject.TeleportSprite

        CreatureSprites.CurrentFrameIndex = 0


    End Sub
    Public Overrides Sub UpdateLocation(ByVal Info As Object, ByVal UserInput As GameInputClass)
        DebugRender = False

        RenderStage = 0


    End Sub
    Public Overrides Sub RenderCreature()
        Dim T As Int64 = (Environment.TickCount And Integer.MaxValue)
        ' A triangle wave with a two-second period: in even seconds alpha falls from 0.5 to 0, in
        ' odd seconds it rises from 0 to 0.5; tick 2500 gives 0.5 - 0.25 = 0.25.
        Dim Alpha As Single = (T Mod 1000) / 1000 / 2
        If T \ 1000 Mod 2 = 0 Then
            Alpha = 0.5 - Alpha
        End If

        ' One full turn every 4 seconds, held as whole degrees; tick 1000 gives 90, which the
        ' radian conversion below turns into π/2.
        Dim R As Int64 = (T Mod 4000) / 4000 * 360

        If Not IsRendered Then Return

        'visibility
        If MapX < GameMapObject.ViewX1 Or MapX > GameMapObject.ViewX2 Or _
        MapY < GameMapObject.ViewY1 Or MapY > GameMapObject.ViewY2 Then
            Return
        End If

        ' The offset keeps alpha between 0.25 and 0.75, so the marker never fully vanishes.
        CreatureSprites.Alpha = Alpha + 0.25
        CreatureSprites.RotationAngle = R / 180 * Math.PI
        If DebugRender Then
            Dim S As String = ObjectName & vbLf & TeleportTo
            ' When both names are empty only the line feed is left, so the label reads "not set"
            ' instead.
            If S = vbLf Then S = "not set"
            If MsgBoxWidth = 0 Then
                ' Measured once, so later name changes keep the first box size.
                MsgBoxWidth = TextSurface.StringDisplayWidth(S) + 4
                MsgBoxHeight = TextSurface.StringDisplayHeight(S) + 4
            End If
            Dim TX As Int64 = MapX - GameMapObject.ViewX1 + GameMapObject.ViewXShift - HalfWidth + SpriteXShift - MsgBoxWidth \ 2
            Dim TY As Int64 = MapY - GameMapObject.ViewY1 + GameMapObject.ViewYShift - CreatureHeight + SpriteYShift - 32 - MsgBoxHeight

            Display.DrawRect(TX, TY, MsgBoxWidth, MsgBoxHeight, AgateLib.Geometry.Color.White)
            Display.FillRect(TX + 1, TY + 1, MsgBoxWidth - 1, MsgBoxHeight - 1, AgateLib.Geometry.Color.Black)

            TextSurface.Color = AgateLib.Geometry.Color.FromArgb(255, 255, 255, 255)
            TextSurface.DrawText(TX + 2, TY + 2, S)
        End If


        CreatureSprites.Draw(MapX - GameMapObject.ViewX1 + GameMapObject.ViewXShift - HalfWidth + SpriteXShift, MapY - GameMapObject.ViewY1 + GameMapObject.ViewYShift - CreatureHeight + SpriteYShift)
    End Sub
End Class
