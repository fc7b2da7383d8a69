' Info is a message marker: a pulsing icon with a boxed text that types itself out above it.
' Letters appear one every 25 ms, counted from when the object is constructed. The box size is
' measured once, on the first draw. The marker has no gravity and no solid blocks, and drawing is
' skipped while it is outside the view rectangle.
Imports AgateLib.DisplayLib

Public Class Info
    Inherits BaseCreature

    ''' <summary>
    ''' Message is the text shown, MsgTimer is the moment typing starts, and RenderMsg turns the box
    ''' on or off.
    ''' </summary>
    Public Message As String = "..."
    Public MsgTimer As Long = 0
    Public RenderMsg As Boolean = True

    Private TextSurface As FontSurface
    ''' <summary>
    ''' A width of 0 means the box has not been measured yet. Because it is measured only once,
    ''' changing Message after the first draw does not resize the box.
    ''' </summary>
    Private MsgBoxWidth As Integer = 0
    Private MsgBoxHeight As Integer = 0

    Public Sub New()
        Me.IsAffactedByArrow = False
        Me.IsAffactedByExplosion = False
        Me.MsgTimer = Environment.TickCount

        ' TextSurface is an instance field with no initializer, so this test is always true and
        ' each Info builds its own font surface.
        If TextSurface Is Nothing Then
            TextSurface = _
    New FontSurface("Times", 10, AgateLib.DisplayLib.FontStyle.Bold)
        End If
        Me.CreatureType = CretureTypeEnum.CreatureType_Info
        Me.HPEffect = 0
        Me.IsRendered = True
        Me.AccX = 0
        Me.AccY = 0
        Me.RenderStage = 0
        Me.CreatureWidth = 16
        Me.CreatureHeight = 16
        Me.HalfWidth = Me.CreatureWidth \ 2
        Me.HalfHeight = Me.CreatureHeight \ 2
        Me.IsAffectedByGravity = False
        Me.CanBounce = False
        Me.Gravity = 0
        Me.MaxGravity = 0
        Me.SolidBlocks = New List(Of MapBlockType)
        Me.StandOnBlocks = New List(Of MapBlockType)
        Me.CreatureSprites = GeneralOperations.GameSpritesObject.InfoSprite
        Me.CreatureSprites.CurrentFrameIndex = 0
    End Sub

    ''' <summary>
    ''' This function will render the object
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub RenderCreature()
        ' The alpha is a triangle wave with a 2 second period. With f = (ms Mod 1000) / 1000, the
        ' alpha is 1 - f, flipped to f on even seconds. Example: TickCount 2250 gives 0.75, and
        ' second 2 is even, so 0.25. Masking with Integer.MaxValue keeps the value non-negative
        ' after TickCount wraps.
        Dim TempAlpha As Double = 1.0 - ((Environment.TickCount And Integer.MaxValue) Mod 1000) / 1000.0
        If ((Environment.TickCount And Integer.MaxValue) \ 1000 Mod 2) = 0 Then TempAlpha = 1.0 - TempAlpha
        ' Nothing is drawn when the marker is not rendered or when its map point lies outside the
        ' view rectangle.
        If Not Me.IsRendered Then
        ElseIf Me.MapX < GeneralOperations.GameMapObject.ViewX1 Or Me.MapX > GeneralOperations.GameMapObject.ViewX2 Or _
        Me.MapY < GeneralOperations.GameMapObject.ViewY1 Or Me.MapY > GeneralOperations.GameMapObject.ViewY2 Then
        Else
            Me.CreatureSprites.CurrentFrameIndex = Me.RenderStage
            Me.CreatureSprites.Alpha = TempAlpha
            If Me.RenderMsg Then
                If Me.MsgBoxWidth = 0 Then
                    Me.MsgBoxWidth = TextSurface.StringDisplayWidth(Me.Message) + 4
                    Me.MsgBoxHeight = TextSurface.StringDisplayHeight(Me.Message) + 4
                End If
                ' The box is centred over the sprite and placed so its bottom edge sits 32 px
                ' above the sprite's top.
                Dim X As Long = Me.MapX - GeneralOperations.GameMapObject.ViewX1 + GeneralOperations.GameMapObject.ViewXShift - Me.HalfWidth + Me.SpriteXShift - Me.MsgBoxWidth \ 2
                Dim Y As Long = Me.MapY - GeneralOperations.GameMapObject.ViewY1 + GeneralOperations.GameMapObject.ViewYShift - Me.CreatureHeight + Me.SpriteYShift - 32 - Me.MsgBoxHeight
                Display.DrawRect(X, Y, Me.MsgBoxWidth, Me.MsgBoxHeight, AgateLib.Geometry.Color.White)
                Display.FillRect(X + 1, Y + 1, Me.MsgBoxWidth - 1, Me.MsgBoxHeight - 1, AgateLib.Geometry.Color.Black)
                ' MsgLen is the number of characters revealed, one per 25 ms. Example: a
                ' 10-character message after 100 ms shows 4 characters at alpha (4 / 10) * 255 =
                ' 102. Once every character is out, the text is fully opaque.
                Dim MsgLen As Long = (Environment.TickCount - Me.MsgTimer) \ 25
                If MsgLen < Me.Message.Length Then
                    TextSurface.Color = AgateLib.Geometry.Color.FromArgb((MsgLen / Me.Message.Length) * 255, 255, 255, 255)
                    TextSurface.DrawText(X + 2, Y + 2, Me.Message.Substring(0, MsgLen))
                Else
                    TextSurface.Color = AgateLib.Geometry.Color.FromArgb(255, 255, 255, 255)
                    TextSurface.DrawText(X + 2, Y + 2, Me.Message)
                End If
                ' The icon is drawn at half its pulsing alpha while the message box is shown.
                Me.CreatureSprites.Alpha /= 2
            End If

            Me.CreatureSprites.Draw(Me.MapX - GeneralOperations.GameMapObject.ViewX1 + GeneralOperations.GameMapObject.ViewXShift - Me.HalfWidth + Me.SpriteXShift, Me.MapY - GeneralOperations.GameMapObject.ViewY1 + GeneralOperations.GameMapObject.ViewYShift - Me.CreatureHeight + Me.SpriteYShift)
        End If
    End Sub
End Class
