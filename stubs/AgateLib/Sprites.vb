' Stand-in for AgateLib's sprites: an image cut into equal frames, left to right and top to
' bottom, of which the current one is drawn.
Imports System.Drawing

Namespace Sprites
    ''' <summary>
    ''' Frames never advance on their own here, unlike AgateLib, whose sprites animate through
    ''' Update; only CurrentFrameIndex picks the frame.
    ''' </summary>
    Public Class Sprite
        Private ReadOnly Sheet As Bitmap
        Private ReadOnly Frames As New List(Of Rectangle)

        Public Property CurrentFrameIndex As Integer
        Public Property Alpha As Double = 1
        Public Property RotationAngle As Double

        Public Sub New(fileName As String, frameWidth As Integer, frameHeight As Integer)
            Me.New(DisplayLib.Painter.ReadFile(fileName), frameWidth, frameHeight)
        End Sub

        Public Sub New(stream As IO.Stream, frameWidth As Integer, frameHeight As Integer)
            Sheet = DisplayLib.Painter.ReadImage(stream)
            For Top As Integer = 0 To Sheet.Height - frameHeight Step frameHeight
                For Left As Integer = 0 To Sheet.Width - frameWidth Step frameWidth
                    Frames.Add(New Rectangle(Left, Top, frameWidth, frameHeight))
                Next
            Next
        End Sub

        Public Sub Draw(x As Single, y As Single)
            Dim Frame As Rectangle = Frames(CurrentFrameIndex)
            DisplayLib.Painter.Draw(Sheet, Frame, x, y, Alpha, RotationAngle, Frame.Width / 2, Frame.Height / 2)
        End Sub
    End Class
End Namespace
