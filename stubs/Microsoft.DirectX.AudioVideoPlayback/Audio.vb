' Stand-in for Managed DirectX's AudioVideoPlayback: it reads the music file and keeps the play
' position as if it played, but no device plays it.
Public Enum SeekPositionFlags
    AbsolutePositioning = 1
End Enum

Public Class Audio
    Private ReadOnly Music As Byte()
    Private ReadOnly Clock As New System.Diagnostics.Stopwatch
    Private StartPosition As Double

    ''' <summary>Attenuation in hundredths of a decibel; 0 is full volume.</summary>
    Public Property Volume As Integer

    Public Sub New(fileName As String)
        Music = System.IO.File.ReadAllBytes(fileName)
    End Sub

    Public Sub Play()
        Clock.Start()
    End Sub

    Public Sub [Stop]()
        Clock.Stop()
    End Sub

    Public ReadOnly Property Playing As Boolean
        Get
            Return Clock.IsRunning
        End Get
    End Property

    ''' <summary>Seconds played since Play or the last seek.</summary>
    Public ReadOnly Property CurrentPosition As Double
        Get
            Return StartPosition + Clock.Elapsed.TotalSeconds
        End Get
    End Property

    Public Sub SeekCurrentPosition(position As Double, flags As SeekPositionFlags)
        Dim Running As Boolean = Clock.IsRunning
        StartPosition = position
        Clock.Reset()
        If Running Then Clock.Start()
    End Sub
End Class
