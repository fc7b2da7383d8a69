' OnOffButton is a switch object that holds OnState, a text label ObjectToAffact and a list of
' Gate objects. Nothing in this class changes OnState or the gate list. UpdateLocation only clears
' the debug flag and chooses sprite frame 1 when on and frame 0 when off. RenderCreature draws the
' label box only while DebugRender is still set, which lasts until the first UpdateLocation.
Imports AgateLib.DisplayLib

Public Class OnOffButton
    Inherits BaseCreature

    ''' <summary>
    ''' ObjectToAffact is drawn as text in the debug label box.
    ''' </summary>
    Public ObjectToAffact As String = ""
    Public DebugRender As Boolean = True
    Private TextSurface As FontSurface
    Private MsgBoxWidth As Integer = 0
    Private MsgBoxHeight As Integer = 0
    Public OnState As Boolean = False
    ''' <summary>
    ''' LastTimeCollide is only stored here and is never read in this class.
    ''' </summary>
    Public LastTimeCollide As Boolean = False
    Public GatesToAffact As List(Of Gate)

    Public Sub New()
        Me.IsAffactedByArrow = False
        Me.IsAffactedByExplosion = False
        ' The private field starts as Nothing, so the font is always taken from the shared sprites
        ' object.
        If TextSurface Is Nothing Then
            TextSurface = _
    GeneralOperations.GameSpritesObject.FontTimesNewRomanSize10
        End If
        Me.CreatureType = CretureTypeEnum.CreatureType_OnOffButton
        Me.HPEffect = 0
        Me.IsRendered = True
        Me.AccX = 0
        Me.AccY = 0
        Me.RenderStage = 0
        Me.CreatureWidth = 27
        Me.CreatureHeight = 15
        Me.HalfWidth = Me.CreatureWidth \ 2
        Me.HalfHeight = Me.CreatureHeight \ 2
        Me.IsAffectedByGravity = False
        Me.CanBounce = False
        Me.Gravity = 0
        Me.MaxGravity = 0
        Me.SolidBlocks = New List(Of MapBlockType)
        Me.StandOnBlocks = New List(Of MapBlockType)
        Me.CreatureSprites = GeneralOperations.GameSpritesObject.OnOffButtonSprite
        Me.CreatureSprites.CurrentFrameIndex = 0
        Me.GatesToAffact = New List(Of Gate)
    End Sub

    ''' <summary>
    ''' This function will update the object location
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub UpdateLocation(ByVal Info As Object, ByVal UserInput As GameInputClass)
        ' Debug rendering is cleared on every update, so the label is visible only for draws that
        ' happen before the first update.
        Me.DebugRender = False

        'render state
        If Me.OnState Then
            Me.RenderStage = 1
        Else
            Me.RenderStage = 0
        End If
    End Sub

    ''' <summary>
    ''' This function will render the object
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub RenderCreature()
        If Not Me.IsRendered Then
        ElseIf Me.MapX < GeneralOperations.GameMapObject.ViewX1 Or Me.MapX > GeneralOperations.GameMapObject.ViewX2 Or _
        Me.MapY < GeneralOperations.GameMapObject.ViewY1 Or Me.MapY > GeneralOperations.GameMapObject.ViewY2 Then
        Else
            If Me.DebugRender Then
                ' The label is measured once, with 4 px of padding. Changing ObjectToAffact
                ' afterwards keeps the old size.
                If Me.MsgBoxWidth = 0 Then
                    Me.MsgBoxWidth = TextSurface.StringDisplayWidth(Me.ObjectToAffact) + 4
                    Me.MsgBoxHeight = TextSurface.StringDisplayHeight(Me.ObjectToAffact) + 4
                End If
                ' The label box is centred over the sprite, and its bottom edge sits 32 px above
                ' the sprite's top.
                Dim X As Long = Me.MapX - GeneralOperations.GameMapObject.ViewX1 + GeneralOperations.GameMapObject.ViewXShift - Me.HalfWidth + Me.SpriteXShift - Me.MsgBoxWidth \ 2
                Dim Y As Long = Me.MapY - GeneralOperations.GameMapObject.ViewY1 + GeneralOperations.GameMapObject.ViewYShift - Me.CreatureHeight + Me.SpriteYShift - 32 - Me.MsgBoxHeight
                Display.DrawRect(X, Y, Me.MsgBoxWidth, Me.MsgBoxHeight, AgateLib.Geometry.Color.White)
                Display.FillRect(X + 1, Y + 1, Me.MsgBoxWidth - 1, Me.MsgBoxHeight - 1, AgateLib.Geometry.Color.Black)
                TextSurface.Color = AgateLib.Geometry.Color.FromArgb(255, 255, 255, 255)
                TextSurface.DrawText(X + 2, Y + 2, Me.ObjectToAffact)
            End If
            ' RenderStage, set in UpdateLocation, selects the frame: 1 for on and 0 for off.
            Me.CreatureSprites.CurrentFrameIndex = Me.RenderStage
            Me.CreatureSprites.Draw(Me.MapX - GeneralOperations.GameMapObject.ViewX1 + GeneralOperations.GameMapObject.ViewXShift - Me.HalfWidth + Me.SpriteXShift, Me.MapY - GeneralOperations.GameMapObject.ViewY1 + GeneralOperations.GameMapObject.ViewYShift - Me.CreatureHeight + Me.SpriteYShift)
        End If
    End Sub
End Class
