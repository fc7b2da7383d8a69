' Stand-in for AgateLib's sound buffers: it reads the WAV file and keeps time as if it played, but
' no device plays it.
Namespace AudioLib
    Public Class SoundBuffer
        Private ReadOnly Seconds As Double
        Private ReadOnly Clock As New System.Diagnostics.Stopwatch

        Public Property Volume As Double = 1

        ''' <summary>The length is the data chunk's size over the format chunk's bytes per second.</summary>
        Public Sub New(fileName As String)
            Dim Wave As Byte() = System.IO.File.ReadAllBytes(fileName)
            Dim BytesPerSecond As Integer = 0
            Dim Position As Integer = 12
            While Position + 8 <= Wave.Length
                Dim ChunkSize As Integer = BitConverter.ToInt32(Wave, Position + 4)
                Select Case System.Text.Encoding.ASCII.GetString(Wave, Position, 4)
                    Case "fmt "
                        BytesPerSecond = BitConverter.ToInt32(Wave, Position + 16)
                    Case "data"
                        If BytesPerSecond > 0 Then Seconds = ChunkSize / BytesPerSecond
                End Select
                Position += 8 + ChunkSize + (ChunkSize And 1)
            End While
        End Sub

        Public Sub Play()
            Clock.Restart()
        End Sub

        Public Sub [Stop]()
            Clock.Reset()
        End Sub

        ''' <summary>True for the sound's length after Play, until Stop.</summary>
        Public ReadOnly Property IsPlaying As Boolean
            Get
                Return Clock.IsRunning AndAlso Clock.Elapsed.TotalSeconds < Seconds
            End Get
        End Property
    End Class
End Namespace
