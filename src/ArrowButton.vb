''' <summary>
''' A stationary 16-by-16 map object that shows sprite frame 1 or 0 depending on OnState and can
''' draw a text label above itself. Its UpdateLocation replaces the base physics entirely, so it
''' never moves. That method also switches DebugRender off, so the label is drawn only on renders
''' that happen before the first update. It is flagged as not affected by arrows or explosions.
''' </summary>
Public Class ArrowButton
    Inherits BaseCreature

    Public ObjectToAffact As String = ""
    Public DebugRender As Boolean = True
    Private TextSurface As AgateLib.DisplayLib.FontSurface
    Dim MsgBoxWidth As Integer = 0
    Dim MsgBoxHeight As Integer = 0
    ''' <summary>
    ''' Read on each UpdateLocation call: true selects sprite frame 1, false selects frame 0.
    ''' </summary>
    Public OnState As Boolean = False
    Public LastTimeCollide As Boolean = False
    Public ArrowSources As List(Of ArrowSource)

    Public Sub New()
        MyBase.New()
        IsAffactedByArrow = False
        IsAffactedByExplosion = False
        If TextSurface Is Nothing Then
            TextSurface = GameSpritesObject.FontTimesNewRomanSize10
        End If


        CreatureType = CretureTypeEnum.CreatureType_ArrowButton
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
        Gravity = 0.0
        MaxGravity = 0.0
        SolidBlocks = New List(Of MapBlockType)
        StandOnBlocks = New List(Of MapBlockType)

        CreatureSprites = GameSpritesObject.ArrowButtonSprite
        CreatureSprites.CurrentFrameIndex = 0
        ArrowSources = New List(Of ArrowSource)

    End Sub

    Public Overrides Sub UpdateLocation(ByVal Info As Object, ByVal UserInput As GeekFight.GameInputClass)
        DebugRender = False
        If OnState = True Then
            RenderStage = 1
        Else
            RenderStage = 0
        End If
        Return
    End Sub

    Public Overrides Sub RenderCreature()
        If Not (IsRendered) Then
            Return
        End If

        ' Only the anchor point (MapX, MapY) is tested against the view rectangle, so both the
        ' label and the sprite are skipped whenever that point is off screen.
        If (MapX < GameMapObject.ViewX1) Or (MapX > GameMapObject.ViewX2) Or (MapY < GameMapObject.ViewY1) Or (MapY > GameMapObject.ViewY2) Then
            Return
        End If

        Dim ScreenX As Long
        Dim ScreenY As Long
        If DebugRender Then
            ' The label size is measured once, on the first labelled draw, with 2 pixels of
            ' padding per side; a text 40 pixels wide gives a 44-pixel box. Changing
            ' ObjectToAffact afterwards does not resize it.
            If MsgBoxWidth = 0 Then
                MsgBoxWidth = TextSurface.StringDisplayWidth(ObjectToAffact) + 4
                MsgBoxHeight = TextSurface.StringDisplayHeight(ObjectToAffact) + 4
            End If

            ' The box's horizontal middle sits on the sprite's left edge. Because MapY is the
            ' bottom edge, the box's bottom sits 32 pixels above the sprite's top.
            ScreenX = MapX - GameMapObject.ViewX1 + GameMapObject.ViewXShift - HalfWidth + SpriteXShift - MsgBoxWidth \ 2
            ScreenY = MapY - GameMapObject.ViewY1 + GameMapObject.ViewYShift - CreatureHeight + SpriteYShift - 32 - MsgBoxHeight

            AgateLib.DisplayLib.Display.DrawRect(ScreenX, ScreenY, MsgBoxWidth, MsgBoxHeight, AgateLib.Geometry.Color.White)
            ' The fill starts one pixel inside the outline so the white border stays visible.
            AgateLib.DisplayLib.Display.FillRect(ScreenX + 1, ScreenY + 1, MsgBoxWidth - 1, MsgBoxHeight - 1, AgateLib.Geometry.Color.Black)
            TextSurface.Color = AgateLib.Geometry.Color.FromArgb(255, 255, 255, 255)
            TextSurface.DrawText(ScreenX + 2, ScreenY + 2, ObjectToAffact)
        End If


        ' The frame is set just before drawing so the drawn frame follows this object's
        ' RenderStage.
        CreatureSprites.CurrentFrameIndex = RenderStage
        CreatureSprites.Draw(MapX - GameMapObject.ViewX1 + GameMapObject.ViewXShift - HalfWidth + SpriteXShift, MapY - GameMapObject.ViewY1 + GameMapObject.ViewYShift - CreatureHeight + SpriteYShift)
        Return
    End Sub


End Class
