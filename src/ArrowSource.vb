''' <summary>
''' A stationary 16-by-16 map object whose sprite is picked once, in the constructor, from the
''' direction it is given. Its UpdateLocation replaces the base physics and only switches
''' DebugRender off. So the object never moves, RenderStage stays 0, and the ObjectName label
''' appears only on renders before the first update. Rendering culls by the anchor point, optionally
''' draws the label box, then draws the chosen sprite.
''' </summary>
Public Class ArrowSource
    Inherits BaseCreature

    Public Enum ArrowSourceType
        ArrowSourceUp
        ArrowSourceDown
        ArrowSourceRight
        ArrowSourceLeft
    End Enum
    Public ObjectName As String = ""
    Public DebugRender As Boolean = True
    Private TextSurface As AgateLib.DisplayLib.FontSurface
    Dim MsgBoxWidth As Integer = 0
    Dim MsgBoxHeight As Integer = 0
    ''' <summary>
    ''' Fixed at construction; changing it later does not swap the sprite chosen in New.
    ''' </summary>
    Public ArrowSourceDirection As ArrowSourceType

    Public Sub New(ByVal AT As ArrowSourceType)
        MyBase.New()
        IsAffactedByArrow = False
        IsAffactedByExplosion = False
        ArrowSourceDirection = AT
        If TextSurface Is Nothing Then
            TextSurface = GameSpritesObject.FontTimesNewRomanSize10
        End If

        CreatureType = CretureTypeEnum.CreatureType_ArrowSource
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

        ' Exactly one of these checks matches for each of the four enum members. Any other value
        ' leaves CreatureSprites unset, and the frame reset below would then fail on Nothing.
        If AT = ArrowSourceType.ArrowSourceDown Then
            CreatureSprites = GameSpritesObject.ArrowSourceDownSprite
        End If
        If AT = ArrowSourceType.ArrowSourceUp Then
            CreatureSprites = GameSpritesObject.ArrowSourceUpSprite
        End If

        If AT = ArrowSourceType.ArrowSourceLeft Then
            CreatureSprites = GameSpritesObject.ArrowSourceLeftSprite
        End If

        If AT = ArrowSourceType.ArrowSourceRight Then
            CreatureSprites = GameSpritesObject.ArrowSOurceRightSprite
        End If


        CreatureSprites.CurrentFrameIndex = 0
    End Sub

    Public Overrides Sub UpdateLocation(ByVal Info As Object, ByVal UserInput As GeekFight.GameInputClass)
        DebugRender = False

        Return
    End Sub

    Public Overrides Sub RenderCreature()
        If Not (IsRendered) Then
            Return
        End If

        If (MapX < GameMapObject.ViewX1) Or (MapX > GameMapObject.ViewX2) Or (MapY < GameMapObject.ViewY1) Or (MapY > GameMapObject.ViewY2) Then
            Return
        End If

        Dim ScreenX As Long
        Dim ScreenY As Long
        If DebugRender Then
            ' Measured once, on the first labelled draw. For example, a name 30 pixels wide yields
            ' a 34-pixel box, leaving 2 pixels of padding around text drawn at +2,+2.
            If MsgBoxWidth = 0 Then
                MsgBoxWidth = TextSurface.StringDisplayWidth(ObjectName) + 4
                MsgBoxHeight = TextSurface.StringDisplayHeight(ObjectName) + 4
            End If

            ' MapX is the horizontal centre and MapY the bottom edge, so the sprite's top-left is
            ' (MapX - HalfWidth, MapY - CreatureHeight). The box is shifted left by half its width
            ' and lifted 32 pixels plus its own height above that top.
            ScreenX = MapX - GameMapObject.ViewX1 + GameMapObject.ViewXShift - HalfWidth + SpriteXShift - MsgBoxWidth \ 2
            ScreenY = MapY - GameMapObject.ViewY1 + GameMapObject.ViewYShift - CreatureHeight + SpriteYShift - 32 - MsgBoxHeight

            AgateLib.DisplayLib.Display.DrawRect(ScreenX, ScreenY, MsgBoxWidth, MsgBoxHeight, AgateLib.Geometry.Color.White)
            AgateLib.DisplayLib.Display.FillRect(ScreenX + 1, ScreenY + 1, MsgBoxWidth - 1, MsgBoxHeight - 1, AgateLib.Geometry.Color.Black)
            TextSurface.Color = AgateLib.Geometry.Color.FromArgb(255, 255, 255, 255)
            TextSurface.DrawText(ScreenX + 2, ScreenY + 2, ObjectName)
        End If


        ' Nothing in this class changes RenderStage after the constructor, so this selects frame
        ' 0.
        CreatureSprites.CurrentFrameIndex = RenderStage
        CreatureSprites.Draw(MapX - GameMapObject.ViewX1 + GameMapObject.ViewXShift - HalfWidth + SpriteXShift, MapY - GameMapObject.ViewY1 + GameMapObject.ViewYShift - CreatureHeight + SpriteYShift)
        Return
    End Sub
End Class
