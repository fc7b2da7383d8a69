' Stand-in for AgateLib's display: a Windows Forms window whose frames are drawn with
' System.Drawing into a back buffer and shown on EndFrame.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows.Forms

Namespace DisplayLib
    Public Enum FontStyle
        Bold = 1
    End Enum

    Public Structure ScreenMode
        Public Width As Integer
        Public Height As Integer
    End Structure

    Public Class Display
        Friend Shared Window As DisplayWindow
        Friend Shared Canvas As Graphics

        Public Shared Sub BeginFrame()
            Canvas = Graphics.FromImage(Window.BackBuffer)
        End Sub

        Public Shared Sub EndFrame()
            Canvas.Dispose()
            Canvas = Nothing
            Window.Present()
        End Sub

        Public Shared Sub Clear(a As Integer, r As Integer, g As Integer, b As Integer)
            Canvas.Clear(System.Drawing.Color.FromArgb(a, r, g, b))
        End Sub

        Public Shared Sub DrawRect(x As Integer, y As Integer, width As Integer, height As Integer, color As Geometry.Color)
            Using Outline As New Pen(color.ToDrawing())
                Canvas.DrawRectangle(Outline, x, y, width, height)
            End Using
        End Sub

        Public Shared Sub FillRect(x As Integer, y As Integer, width As Integer, height As Integer, color As Geometry.Color)
            Using Fill As New SolidBrush(color.ToDrawing())
                Canvas.FillRectangle(Fill, x, y, width, height)
            End Using
        End Sub

        ''' <summary>Each row blends from its left colour to its right one, both taken down the sides.</summary>
        Public Shared Sub FillRect(x As Integer, y As Integer, width As Integer, height As Integer, colors As Geometry.Gradient)
            For Row As Integer = 0 To height - 1
                Dim Down As Double = If(height > 1, Row / (height - 1), 0)
                Using Fill As New Drawing2D.LinearGradientBrush(New Drawing.Rectangle(x - 1, y + Row, width + 2, 1), Blend(colors.TopLeft, colors.BottomLeft, Down), Blend(colors.TopRight, colors.BottomRight, Down), Drawing2D.LinearGradientMode.Horizontal)
                    Canvas.FillRectangle(Fill, x, y + Row, width, 1)
                End Using
            Next
        End Sub

        Private Shared Function Blend(first As Geometry.Color, second As Geometry.Color, part As Double) As System.Drawing.Color
            Return System.Drawing.Color.FromArgb(CInt(first.A + (CInt(second.A) - first.A) * part), CInt(first.R + (CInt(second.R) - first.R) * part), CInt(first.G + (CInt(second.G) - first.G) * part), CInt(first.B + (CInt(second.B) - first.B) * part))
        End Function

        Public Shared Sub DrawLine(fromPoint As Geometry.Point, toPoint As Geometry.Point, color As Geometry.Color)
            Using Line As New Pen(color.ToDrawing())
                Canvas.DrawLine(Line, fromPoint.X, fromPoint.Y, toPoint.X, toPoint.Y)
            End Using
        End Sub

        ''' <summary>The screen's own size first, then the usual smaller modes that fit in it.</summary>
        Public Shared Function EnumScreenModes() As ScreenMode()
            ' AgateLib asks the display driver for the modes it supports, but this stub builds the
            ' list itself: the primary screen's own size first, then each of six fixed common
            ' sizes that fits inside that screen.
            Dim ScreenSize As Drawing.Rectangle = Screen.PrimaryScreen.Bounds
            Dim Modes As New List(Of ScreenMode) From {New ScreenMode With {.Width = ScreenSize.Width, .Height = ScreenSize.Height}}
            For Each Usual As Drawing.Size In {New Drawing.Size(1920, 1080), New Drawing.Size(1280, 1024), New Drawing.Size(1280, 720), New Drawing.Size(1024, 768), New Drawing.Size(800, 600), New Drawing.Size(640, 480)}
                If Usual.Width <= ScreenSize.Width AndAlso Usual.Height <= ScreenSize.Height Then
                    Modes.Add(New ScreenMode With {.Width = Usual.Width, .Height = Usual.Height})
                End If
            Next
            Return Modes.ToArray()
        End Function
    End Class

    Public Class DisplayWindow
        Private WithEvents Form As GameForm
        Friend ReadOnly BackBuffer As Bitmap
        Private Closed As Boolean
        Private ReadOnly Refresh As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()

        ''' <summary>A window whose drawing area is width by height.</summary>
        Public Shared Function CreateWindowed(title As String, width As Integer, height As Integer) As DisplayWindow
            Return New DisplayWindow(title, width, height, False)
        End Function

        ''' <summary>A borderless window over the whole screen; the frame is stretched to fill it.</summary>
        Public Shared Function CreateFullScreen(title As String, width As Integer, height As Integer) As DisplayWindow
            Return New DisplayWindow(title, width, height, True)
        End Function

        Private Sub New(title As String, width As Integer, height As Integer, fullScreen As Boolean)
            BackBuffer = New Bitmap(width, height, PixelFormat.Format32bppRgb)
            Form = New GameForm With {.Text = title, .KeyPreview = True, .StartPosition = FormStartPosition.Manual}
            If fullScreen Then
                Form.FormBorderStyle = FormBorderStyle.None
                Form.Bounds = Screen.PrimaryScreen.Bounds
            Else
                Form.FormBorderStyle = FormBorderStyle.FixedSingle
                Form.MaximizeBox = False
                Form.ClientSize = New Drawing.Size(width, height)
            End If
            Form.Show()
            Form.Activate()
            Display.Window = Me
        End Sub

        ''' <summary>Turns True when the player closes the window.</summary>
        Public ReadOnly Property IsClosed As Boolean
            Get
                Return Closed
            End Get
        End Property

        Friend Sub Close()
            Form.Close()
        End Sub

        ''' <summary>Waits for the next 60 Hz refresh, as a display with vertical sync does.</summary>
        Friend Sub Present()
            Dim Wait As Long = 1000 \ 60 - Refresh.ElapsedMilliseconds
            If Wait > 0 Then Threading.Thread.Sleep(CInt(Wait))
            Refresh.Restart()
            If Closed Then Return
            Using Screen As Graphics = Form.CreateGraphics()
                Screen.DrawImage(BackBuffer, Form.ClientRectangle)
            End Using
        End Sub

        Private Sub Form_Paint(sender As Object, e As PaintEventArgs) Handles Form.Paint
            e.Graphics.DrawImage(BackBuffer, Form.ClientRectangle)
        End Sub

        Private Sub Form_KeyDown(sender As Object, e As KeyEventArgs) Handles Form.KeyDown
            InputLib.Keyboard.Keys(CType(e.KeyCode, InputLib.KeyCode)) = True
        End Sub

        Private Sub Form_KeyUp(sender As Object, e As KeyEventArgs) Handles Form.KeyUp
            InputLib.Keyboard.Keys(CType(e.KeyCode, InputLib.KeyCode)) = False
        End Sub

        ''' <summary>Keys let go while another window has the focus never reach this one.</summary>
        Private Sub Form_Deactivate(sender As Object, e As EventArgs) Handles Form.Deactivate
            InputLib.Keyboard.ReleaseAll()
        End Sub

        Private Sub Form_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Form.FormClosed
            Closed = True
        End Sub

        ''' <summary>Arrow keys and Tab reach the game instead of moving the focus.</summary>
        Private Class GameForm
            Inherits Form

            Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
                Return False
            End Function
        End Class
    End Class

    ''' <summary>An image to draw; DisplaySize scales it, and the source rectangle is in that scale.</summary>
    Public Class Surface
        Private ReadOnly Image As Bitmap
        Private Scaled As Bitmap

        Public Property Alpha As Double = 1
        Public Property RotationAngle As Double

        Public Sub New(fileName As String)
            Me.New(Painter.ReadFile(fileName))
        End Sub

        Public Sub New(stream As IO.Stream)
            Image = Painter.ReadImage(stream)
            Scaled = Image
        End Sub

        Public ReadOnly Property SurfaceWidth As Integer
            Get
                Return Image.Width
            End Get
        End Property

        Public ReadOnly Property SurfaceHeight As Integer
            Get
                Return Image.Height
            End Get
        End Property

        Public ReadOnly Property DisplayWidth As Integer
            Get
                Return Scaled.Width
            End Get
        End Property

        Public ReadOnly Property DisplayHeight As Integer
            Get
                Return Scaled.Height
            End Get
        End Property

        Public WriteOnly Property DisplaySize As Geometry.Size
            Set(value As Geometry.Size)
                Scaled = New Bitmap(Image, value.Width, value.Height)
            End Set
        End Property

        Public Sub Draw(x As Integer, y As Integer)
            Painter.Draw(Scaled, New Drawing.Rectangle(0, 0, Scaled.Width, Scaled.Height), x, y, Alpha, RotationAngle, Scaled.Width / 2, Scaled.Height / 2)
        End Sub

        Public Sub Draw(x As Integer, y As Integer, source As Geometry.Rectangle, rotationCenterX As Integer, rotationCenterY As Integer)
            Painter.Draw(Scaled, New Drawing.Rectangle(source.X, source.Y, source.Width, source.Height), x, y, Alpha, RotationAngle, rotationCenterX, rotationCenterY)
        End Sub
    End Class

    ''' <summary>Draws text in its Color, line breaks included, and measures it as drawn.</summary>
    Public Class FontSurface
        Private Shared ReadOnly Measurer As Graphics = Graphics.FromImage(New Bitmap(1, 1))
        Private ReadOnly TextFont As Font

        Public Property Color As Geometry.Color = Geometry.Color.White

        Public Sub New(family As String, size As Single, style As FontStyle)
            TextFont = New Font(family, size, If(style = FontStyle.Bold, Drawing.FontStyle.Bold, Drawing.FontStyle.Regular))
        End Sub

        Public Sub DrawText(x As Integer, y As Integer, text As String)
            Using Ink As New SolidBrush(Color.ToDrawing())
                Display.Canvas.DrawString(text, TextFont, Ink, x, y)
            End Using
        End Sub

        Public Function StringDisplayWidth(text As String) As Integer
            Return CInt(Math.Ceiling(Measurer.MeasureString(text, TextFont).Width))
        End Function

        Public Function StringDisplayHeight(text As String) As Integer
            Return CInt(Math.Ceiling(Measurer.MeasureString(text, TextFont).Height))
        End Function
    End Class

    Friend Module Painter
        ''' <summary>Reads through File, so paths that MONO_IOMAP maps are found too.</summary>
        Friend Function ReadFile(fileName As String) As IO.Stream
            Return New IO.MemoryStream(IO.File.ReadAllBytes(fileName))
        End Function

        Friend Function ReadImage(stream As IO.Stream) As Bitmap
            Using Loaded As Image = Image.FromStream(stream)
                Return New Bitmap(Loaded)
            End Using
        End Function

        ''' <summary>Draws part of an image at x, y with an opacity and a turn in radians about a centre.</summary>
        Friend Sub Draw(image As Bitmap, source As Drawing.Rectangle, x As Single, y As Single, alpha As Double, angle As Double, centerX As Single, centerY As Single)
            If alpha <= 0 Then Return
            Dim Canvas As Graphics = Display.Canvas
            Dim State As Drawing2D.GraphicsState = Canvas.Save()
            If angle <> 0 Then
                Canvas.TranslateTransform(x + centerX, y + centerY)
                Canvas.RotateTransform(CSng(angle * 180 / Math.PI))
                Canvas.TranslateTransform(-x - centerX, -y - centerY)
            End If
            Dim Target As New RectangleF(x, y, source.Width, source.Height)
            If alpha >= 1 Then
                Canvas.DrawImage(image, Target, source, GraphicsUnit.Pixel)
            Else
                Using Fade As New ImageAttributes
                    Fade.SetColorMatrix(New ColorMatrix With {.Matrix33 = CSng(alpha)})
                    Canvas.DrawImage(image, Drawing.Rectangle.Round(Target), source.X, source.Y, source.Width, source.Height, GraphicsUnit.Pixel, Fade)
                End Using
            End If
            Canvas.Restore(State)
        End Sub
    End Module
End Namespace
