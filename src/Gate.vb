''' <summary>
''' Four nearly identical classes define fixed 64 by 64 gate objects that differ only in their
''' creature type tag and sprite sheet. Each gate is a two-frame switch: Closed is read by
''' UpdateLocation, which turns it into RenderStage 0 (closed) or 1 (open), and RenderCreature draws
''' that frame. The constructor makes the gate immune to arrows, explosions and gravity and gives it
''' no solid or stand-on blocks. RenderCreature can also draw a boxed name label, but UpdateLocation
''' clears DebugRender on every call, so the label only shows in frames rendered before the first
''' update.
''' </summary>
Public Class Gate
    Inherits BaseCreature

    ''' <summary>
    ''' Text of the debug label; its size is measured once, on the first labelled draw, so changing
    ''' it later keeps the first box size.
    ''' </summary>
    Public ObjectName As String = ""
    ''' <summary>
    ''' Starts True so a freshly created gate can show its label, but UpdateLocation sets it back to
    ''' False on every update.
    ''' </summary>
    Public DebugRender As Boolean = True
    ''' <summary>
    ''' Font for the label, assigned in the constructor from the shared sprite object.
    ''' </summary>
    Private TextSurface As AgateLib.DisplayLib.FontSurface
    ''' <summary>
    ''' Label box size in pixels: text size plus 4, a 2-pixel margin on each side; 0 means not
    ''' measured yet.
    ''' </summary>
    Private MsgBoxWidth As Integer = 0
    Private MsgBoxHeight As Integer = 0
    ''' <summary>
    ''' Read by UpdateLocation: True selects frame 0, False frame 1. Nothing in this class changes
    ''' it.
    ''' </summary>
    Public Closed As Boolean = True

    ''' <summary>
    ''' Only maps Closed to a frame index; no base movement is called, so MapX and MapY stay where
    ''' the gate was placed.
    ''' </summary>
    Public Overrides Sub UpdateLocation(ByVal Info As Object, ByVal UserInput As GameInputClass)
        DebugRender = False
        If Closed = True Then
            RenderStage = 0

        Else
            RenderStage = 1
        End If

    End Sub
    Public Sub New()
        IsAffactedByArrow = False
        IsAffactedByExplosion = False
        ' TextSurface has no initializer, so in a new object this is always Nothing and the shared
        ' font is always assigned.
        If (TextSurface Is Nothing) Then
            TextSurface = GameSpritesObject.FontTimesNewRomanSize10
        End If
        CreatureType = CretureTypeEnum.CreatureType_Gate
        HPEffect = 0
        IsRendered = True
        AccX = 0
        AccY = 0
        RenderStage = 0
        ' RenderCreature draws the sprite HalfWidth (32) left of MapX and CreatureHeight (64)
        ' above MapY, so MapX is the horizontal centre and MapY the bottom edge.
        CreatureWidth = 64
        CreatureHeight = 64
        HalfWidth = CreatureWidth \ 2
        HalfHeight = CreatureHeight \ 2
        IsAffectedByGravity = False
        CanBounce = False
        Gravity = 0
        MaxGravity = 0
        ' Empty lists: the gate collides with and stands on no map block.
        SolidBlocks = New List(Of MapBlockType)
        StandOnBlocks = New List(Of MapBlockType)
        CreatureSprites = GameSpritesObject.GateSprite
        ' Starts on frame 0, matching RenderStage 0, the closed frame.
        CreatureSprites.CurrentFrameIndex = 0
    End Sub
    Public Overrides Sub RenderCreature()
        If IsRendered = False Then Exit Sub
        ' Culls on the anchor point only: if MapX or MapY is outside the view rectangle nothing is
        ' drawn, even when part of the 64-pixel sprite would still be on screen.
        If (Me.MapX < GameMapObject.ViewX1) Or (Me.MapX > GameMapObject.ViewX2) Or (MapY < GameMapObject.ViewY1) Or (MapY > GameMapObject.ViewY2) Then Exit Sub
        If DebugRender = True Then
            Dim xx, yy As Long
            If MsgBoxWidth = 0 Then
                ' Measured on first use and cached in the fields, so later draws skip the font
                ' measurement.
                MsgBoxWidth = TextSurface.StringDisplayWidth(ObjectName) + 4
                MsgBoxHeight = TextSurface.StringDisplayHeight(ObjectName) + 4
            End If
            ' Map to screen by subtracting the view origin and adding the view shift, then move to
            ' the sprite's left edge and back by half the box, centring the label on that edge.
            ' Example with zero shifts: MapX 100, ViewX1 0, box width 40 gives 100 - 32 - 20 = 48.
            xx = MapX - GameMapObject.ViewX1 + GameMapObject.ViewXShift - HalfWidth + SpriteXShift - MsgBoxWidth \ 2
            ' The box bottom sits 32 pixels above the sprite top. Example with zero shifts: MapY
            ' 200, ViewY1 0, box height 16 gives 200 - 64 - 32 - 16 = 88.
            yy = MapY - GameMapObject.ViewY1 + GameMapObject.ViewYShift - CreatureHeight + SpriteYShift - 32 - MsgBoxHeight
            AgateLib.DisplayLib.Display.DrawRect(xx, yy, MsgBoxWidth, MsgBoxHeight, AgateLib.Geometry.Color.White)
            ' White outline first, then a black fill starting one pixel inside it, so the fill
            ' does not cover the top and left outline.
            AgateLib.DisplayLib.Display.FillRect(xx + 1, yy + 1, MsgBoxWidth - 1, MsgBoxHeight - 1, AgateLib.Geometry.Color.Black)
            TextSurface.Color = AgateLib.Geometry.Color.FromArgb(255, 255, 255, 255)
            ' Text starts 2 pixels in from the box corner, matching the margin added to the
            ' measured size.
            TextSurface.DrawText(xx + 2, yy + 2, ObjectName)
        End If
        ' The frame index is set right before each draw, so the drawn frame follows this gate's
        ' RenderStage whatever index the sprite object held before.
        CreatureSprites.CurrentFrameIndex = RenderStage
        CreatureSprites.Draw(MapX - GameMapObject.ViewX1 + GameMapObject.ViewXShift - HalfWidth + SpriteXShift, MapY - GameMapObject.ViewY1 + GameMapObject.ViewYShift - CreatureHeight + SpriteYShift)
    End Sub
End Class
''' <summary>
''' Same behaviour as Gate, tagged CreatureType_Gate2 and drawn with Gate2Sprite; the logic is
''' duplicated rather than shared, so a change to one gate class does not reach the other three.
''' </summary>
Public Class Gate2
    Inherits BaseCreature
    Public ObjectName As String = ""
    Public DebugRender As Boolean = True
    Private TextSurface As AgateLib.DisplayLib.FontSurface
    Private MsgBoxWidth As Integer = 0
    Private MsgBoxHeight As Integer = 0

    Public Closed As Boolean = True

    Public Overrides Sub UpdateLocation(ByVal Info As Object, ByVal UserInput As GameInputClass)
        ' As in Gate: clears the label flag and maps Closed to frame 0 or 1.
        DebugRender = False
        If Closed = True Then
            RenderStage = 0

        Else
            RenderStage = 1
        End If
    End Sub

    Public Sub New()
        IsAffactedByArrow = False
        IsAffactedByExplosion = False
        If (TextSurface Is Nothing) Then
            TextSurface = GameSpritesObject.FontTimesNewRomanSize10
        End If
        CreatureType = CretureTypeEnum.CreatureType_Gate2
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
        CreatureSprites = GameSpritesObject.Gate2Sprite
        CreatureSprites.CurrentFrameIndex = 0
    End Sub
    Public Overrides Sub RenderCreature()
        If IsRendered = False Then Exit Sub
        ' Culls on the anchor point only, like Gate.
        If (Me.MapX < GameMapObject.ViewX1) Or (Me.MapX > GameMapObject.ViewX2) Or (MapY < GameMapObject.ViewY1) Or (MapY > GameMapObject.ViewY2) Then Exit Sub

        If DebugRender = True Then
            Dim xx, yy As Long
            ' Label size is measured once and then cached.
            If MsgBoxWidth = 0 Then
                MsgBoxWidth = TextSurface.StringDisplayWidth(ObjectName) + 4
                MsgBoxHeight = TextSurface.StringDisplayHeight(ObjectName) + 4
            End If
            xx = MapX - GameMapObject.ViewX1 + GameMapObject.ViewXShift - HalfWidth + SpriteXShift - MsgBoxWidth \ 2
            yy = MapY - GameMapObject.ViewY1 + GameMapObject.ViewYShift - CreatureHeight + SpriteYShift - 32 - MsgBoxHeight
            AgateLib.DisplayLib.Display.DrawRect(xx, yy, MsgBoxWidth, MsgBoxHeight, AgateLib.Geometry.Color.White)
            AgateLib.DisplayLib.Display.FillRect(xx + 1, yy + 1, MsgBoxWidth - 1, MsgBoxHeight - 1, AgateLib.Geometry.Color.Black)
            TextSurface.Color = AgateLib.Geometry.Color.FromArgb(255, 255, 255, 255)
            TextSurface.DrawText(xx + 2, yy + 2, ObjectName)
        End If
        ' Frame chosen by UpdateLocation is applied just before drawing.
        CreatureSprites.CurrentFrameIndex = RenderStage
        CreatureSprites.Draw(MapX - GameMapObject.ViewX1 + GameMapObject.ViewXShift - HalfWidth + SpriteXShift, MapY - GameMapObject.ViewY1 + GameMapObject.ViewYShift - CreatureHeight + SpriteYShift)
    End Sub

End Class
''' <summary>
''' Same behaviour as Gate, tagged CreatureType_Gate3 and drawn with Gate3Sprite.
''' </summary>
Public Class Gate3
    Inherits BaseCreature
    Public ObjectName As String = ""
    Public DebugRender As Boolean = True
    Private TextSurface As AgateLib.DisplayLib.FontSurface
    Private MsgBoxWidth As Integer = 0
    Private MsgBoxHeight As Integer = 0

    Public Closed As Boolean = True

    Public Overrides Sub UpdateLocation(ByVal Info As Object, ByVal UserInput As GameInputClass)
        ' Clears the label flag and maps Closed to frame 0 or 1.
        DebugRender = False
        If Closed = True Then
            RenderStage = 0

        Else
            RenderStage = 1
        End If
    End Sub

    Public Sub New()
        IsAffactedByArrow = False
        IsAffactedByExplosion = False
        If (TextSurface Is Nothing) Then
            TextSurface = GameSpritesObject.FontTimesNewRomanSize10
        End If
        CreatureType = CretureTypeEnum.CreatureType_Gate3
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
        CreatureSprites = GameSpritesObject.Gate3Sprite
        CreatureSprites.CurrentFrameIndex = 0
    End Sub
    Public Overrides Sub RenderCreature()
        If IsRendered = False Then Exit Sub
        ' Nothing is drawn when the anchor point leaves the view.
        If (Me.MapX < GameMapObject.ViewX1) Or (Me.MapX > GameMapObject.ViewX2) Or (MapY < GameMapObject.ViewY1) Or (MapY > GameMapObject.ViewY2) Then Exit Sub

        If DebugRender = True Then
            Dim xx, yy As Long
            If MsgBoxWidth = 0 Then
                MsgBoxWidth = TextSurface.StringDisplayWidth(ObjectName) + 4
                MsgBoxHeight = TextSurface.StringDisplayHeight(ObjectName) + 4
            End If
            xx = MapX - GameMapObject.ViewX1 + GameMapObject.ViewXShift - HalfWidth + SpriteXShift - MsgBoxWidth \ 2
            yy = MapY - GameMapObject.ViewY1 + GameMapObject.ViewYShift - CreatureHeight + SpriteYShift - 32 - MsgBoxHeight
            AgateLib.DisplayLib.Display.DrawRect(xx, yy, MsgBoxWidth, MsgBoxHeight, AgateLib.Geometry.Color.White)
            AgateLib.DisplayLib.Display.FillRect(xx + 1, yy + 1, MsgBoxWidth - 1, MsgBoxHeight - 1, AgateLib.Geometry.Color.Black)
            TextSurface.Color = AgateLib.Geometry.Color.FromArgb(255, 255, 255, 255)
            TextSurface.DrawText(xx + 2, yy + 2, ObjectName)
        End If
        ' Frame 0 closed, 1 open.
        CreatureSprites.CurrentFrameIndex = RenderStage
        CreatureSprites.Draw(MapX - GameMapObject.ViewX1 + GameMapObject.ViewXShift - HalfWidth + SpriteXShift, MapY - GameMapObject.ViewY1 + GameMapObject.ViewYShift - CreatureHeight + SpriteYShift)
    End Sub

End Class
''' <summary>
''' Same behaviour as Gate, tagged CreatureType_Gate4 and drawn with Gate4Sprite.
''' </summary>
Public Class Gate4
    Inherits BaseCreature
    Public ObjectName As String = ""
    Public DebugRender As Boolean = True
    Private TextSurface As AgateLib.DisplayLib.FontSurface
    Private MsgBoxWidth As Integer = 0
    Private MsgBoxHeight As Integer = 0

    Public Closed As Boolean = True

    Public Overrides Sub UpdateLocation(ByVal Info As Object, ByVal UserInput As GameInputClass)
        ' Clears the label flag and maps Closed to frame 0 or 1.
        DebugRender = False
        If Closed = True Then
            RenderStage = 0

        Else
            RenderStage = 1
        End If
    End Sub

    Public Sub New()
        IsAffactedByArrow = False
        IsAffactedByExplosion = False
        If (TextSurface Is Nothing) Then
            TextSurface = GameSpritesObject.FontTimesNewRomanSize10
        End If
        CreatureType = CretureTypeEnum.CreatureType_Gate4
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
        CreatureSprites = GameSpritesObject.Gate4Sprite
        CreatureSprites.CurrentFrameIndex = 0
    End Sub
    Public Overrides Sub RenderCreature()
        If IsRendered = False Then Exit Sub
        ' Nothing is drawn when the anchor point leaves the view.
        If (Me.MapX < GameMapObject.ViewX1) Or (Me.MapX > GameMapObject.ViewX2) Or (MapY < GameMapObject.ViewY1) Or (MapY > GameMapObject.ViewY2) Then Exit Sub

        If DebugRender = True Then
            Dim xx, yy As Long
            If MsgBoxWidth = 0 Then
                MsgBoxWidth = TextSurface.StringDisplayWidth(ObjectName) + 4
                MsgBoxHeight = TextSurface.StringDisplayHeight(ObjectName) + 4
            End If
            xx = MapX - GameMapObject.ViewX1 + GameMapObject.ViewXShift - HalfWidth + SpriteXShift - MsgBoxWidth \ 2
            yy = MapY - GameMapObject.ViewY1 + GameMapObject.ViewYShift - CreatureHeight + SpriteYShift - 32 - MsgBoxHeight
            AgateLib.DisplayLib.Display.DrawRect(xx, yy, MsgBoxWidth, MsgBoxHeight, AgateLib.Geometry.Color.White)
            AgateLib.DisplayLib.Display.FillRect(xx + 1, yy + 1, MsgBoxWidth - 1, MsgBoxHeight - 1, AgateLib.Geometry.Color.Black)
            TextSurface.Color = AgateLib.Geometry.Color.FromArgb(255, 255, 255, 255)
            TextSurface.DrawText(xx + 2, yy + 2, ObjectName)
        End If
        ' Frame 0 closed, 1 open.
        CreatureSprites.CurrentFrameIndex = RenderStage
        CreatureSprites.Draw(MapX - GameMapObject.ViewX1 + GameMapObject.ViewXShift - HalfWidth + SpriteXShift, MapY - GameMapObject.ViewY1 + GameMapObject.ViewYShift - CreatureHeight + SpriteYShift)
    End Sub

End Class
