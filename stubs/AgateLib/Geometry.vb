' Stand-in for AgateLib's geometry types: plain values that the display stand-in turns into
' System.Drawing ones.
Namespace Geometry
    Public Structure Color
        ''' <summary>
        ''' The channels are Friend fields here, so code outside this assembly can't read them,
        ''' unlike AgateLib, whose Color gives A, R, G and B publicly; Point, Size and Rectangle
        ''' below differ the same way.
        ''' </summary>
        Friend A As Byte
        Friend R As Byte
        Friend G As Byte
        Friend B As Byte

        Public Shared Function FromArgb(a As Integer, r As Integer, g As Integer, b As Integer) As Color
            Return New Color With {.A = CByte(a), .R = CByte(r), .G = CByte(g), .B = CByte(b)}
        End Function

        Public Shared Function FromArgb(r As Integer, g As Integer, b As Integer) As Color
            Return FromArgb(255, r, g, b)
        End Function

        Public Shared ReadOnly Property White As Color = FromArgb(255, 255, 255)
        Public Shared ReadOnly Property Black As Color = FromArgb(0, 0, 0)
        Public Shared ReadOnly Property Red As Color = FromArgb(255, 0, 0)
        Public Shared ReadOnly Property Maroon As Color = FromArgb(128, 0, 0)
        Public Shared ReadOnly Property Orange As Color = FromArgb(255, 165, 0)
        Public Shared ReadOnly Property Yellow As Color = FromArgb(255, 255, 0)

        Friend Function ToDrawing() As System.Drawing.Color
            Return System.Drawing.Color.FromArgb(A, R, G, B)
        End Function
    End Structure

    Public Structure Point
        Friend X As Integer
        Friend Y As Integer

        Public Sub New(x As Integer, y As Integer)
            Me.X = x
            Me.Y = y
        End Sub
    End Structure

    Public Structure Size
        Friend Width As Integer
        Friend Height As Integer

        Public Sub New(width As Integer, height As Integer)
            Me.Width = width
            Me.Height = height
        End Sub
    End Structure

    Public Structure Rectangle
        Friend X As Integer
        Friend Y As Integer
        Friend Width As Integer
        Friend Height As Integer

        Public Sub New(x As Integer, y As Integer, width As Integer, height As Integer)
            Me.X = x
            Me.Y = y
            Me.Width = width
            Me.Height = height
        End Sub
    End Structure

    ''' <summary>Four corner colours, blended across a filled rectangle.</summary>
    Public Class Gradient
        Friend TopLeft, TopRight, BottomLeft, BottomRight As Color

        Public Sub New(topLeft As Color, topRight As Color, bottomLeft As Color, bottomRight As Color)
            Me.TopLeft = topLeft
            Me.TopRight = topRight
            Me.BottomLeft = bottomLeft
            Me.BottomRight = bottomRight
        End Sub
    End Class
End Namespace
