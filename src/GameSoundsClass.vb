''' <summary>
''' Keeps each sound effect as a public SoundBuffer field and fills them from WAV files in the audio
''' folder under the application's startup path. The fields stay Nothing until LoadAllSoundsToMemory
''' runs, so it has to be called before any of them is used. Each field is loaded at most once; a
''' field that already holds a buffer is kept.
''' </summary>
Public Class GameSoundsClass
    Public HurtSound As AgateLib.AudioLib.SoundBuffer
    Public FoundShoeSound As AgateLib.AudioLib.SoundBuffer
    Public OpenBoxSound As AgateLib.AudioLib.SoundBuffer
    Public HealthSound As AgateLib.AudioLib.SoundBuffer
    Public DynamiteSound As AgateLib.AudioLib.SoundBuffer
    Public DynamiteExplodeSound As AgateLib.AudioLib.SoundBuffer
    Public BombsSound As AgateLib.AudioLib.SoundBuffer
    Public GloveSound As AgateLib.AudioLib.SoundBuffer
    Public OnOffSound As AgateLib.AudioLib.SoundBuffer
    Public GateSound As AgateLib.AudioLib.SoundBuffer
    Public RunningSound As AgateLib.AudioLib.SoundBuffer
    Public ArrowSound As AgateLib.AudioLib.SoundBuffer
    Public AxeSound As AgateLib.AudioLib.SoundBuffer
    Public RobotSound As AgateLib.AudioLib.SoundBuffer
    Public AlarmSound As AgateLib.AudioLib.SoundBuffer
    Public HovercraftSound As AgateLib.AudioLib.SoundBuffer

    ''' <summary>
    ''' Each line checks its own field with IsNothing before constructing, so calling this again
    ''' loads only the sounds still missing and never replaces an existing buffer. Every path
    ''' appends a fixed relative name to Application.StartupPath, so the WAV files must sit in an
    ''' audio subfolder beside the executable, and each file name affects only the line that names
    ''' it.
    ''' </summary>
    Public Function LoadAllSoundsToMemory() As Boolean
        If IsNothing(HurtSound) Then HurtSound = New AgateLib.AudioLib.SoundBuffer(Application.StartupPath & "\audio\hurt.wav")
        If IsNothing(FoundShoeSound) Then FoundShoeSound = New AgateLib.AudioLib.SoundBuffer(Application.StartupPath & "\audio\niceshoe.wav")
        If IsNothing(OpenBoxSound) Then OpenBoxSound = New AgateLib.AudioLib.SoundBuffer(Application.StartupPath & "\audio\openbox.wav")
        If IsNothing(HealthSound) Then HealthSound = New AgateLib.AudioLib.SoundBuffer(Application.StartupPath & "\audio\health.wav")
        If IsNothing(DynamiteSound) Then DynamiteSound = New AgateLib.AudioLib.SoundBuffer(Application.StartupPath & "\audio\dynamite.wav")
        If IsNothing(DynamiteExplodeSound) Then DynamiteExplodeSound = New AgateLib.AudioLib.SoundBuffer(Application.StartupPath & "\audio\dynamiteexplode.wav")
        If IsNothing(BombsSound) Then BombsSound = New AgateLib.AudioLib.SoundBuffer(Application.StartupPath & "\audio\bombs.wav")
        If IsNothing(GloveSound) Then GloveSound = New AgateLib.AudioLib.SoundBuffer(Application.StartupPath & "\audio\glove.wav")
        If IsNothing(OnOffSound) Then OnOffSound = New AgateLib.AudioLib.SoundBuffer(Application.StartupPath & "\audio\onoffbutton.wav")
        If IsNothing(GateSound) Then GateSound = New AgateLib.AudioLib.SoundBuffer(Application.StartupPath & "\audio\gateopenclose.wav")
        If IsNothing(RunningSound) Then RunningSound = New AgateLib.AudioLib.SoundBuffer(Application.StartupPath & "\audio\run.wav")
        If IsNothing(ArrowSound) Then ArrowSound = New AgateLib.AudioLib.SoundBuffer(Application.StartupPath & "\audio\arrow.wav")
        If IsNothing(AxeSound) Then AxeSound = New AgateLib.AudioLib.SoundBuffer(Application.StartupPath & "\audio\axe.wav")
        If IsNothing(RobotSound) Then RobotSound = New AgateLib.AudioLib.SoundBuffer(Application.StartupPath & "\audio\robot.wav")
        If IsNothing(AlarmSound) Then AlarmSound = New AgateLib.AudioLib.SoundBuffer(Application.StartupPath & "\audio\alarm.wav")
        If IsNothing(HovercraftSound) Then HovercraftSound = New AgateLib.AudioLib.SoundBuffer(Application.StartupPath & "\audio\hovercraft.wav")
        ' Getting here means every load above returned; the result does not say which files were
        ' loaded, so callers learn nothing more from it.
        Return True
    End Function

End Class
