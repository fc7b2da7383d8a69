''' <summary>
''' Converts the milliseconds between UpdateGameTime calls into a frame step in 20 ms units, capped
''' at 1.
''' </summary>
Public Class GameTimeClass
    Public GameTime1 As Long
    Public GameTime2 As Long
    Public GameTimeDiff As Single

    Public Sub UpdateGameTime()
        GameTime1 = GameTime2
        GameTime2 = Environment.TickCount
        GameTimeDiff = (GameTime2 - GameTime1) / 20
        If GameTimeDiff > 1 Then GameTimeDiff = 1
    End Sub
End Class
