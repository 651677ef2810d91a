' Plays sound files through System.Media.SoundPlayer: one of two looping sounds named in
' ConfigurationSettings at a time, plus a one-shot switch click that stops both loops first.
' LoadSounds must run before PlayCutLoop, PlayNoCutLoop or PlaySwitch, and Dispose leaves the
' players Nothing.
Imports System.IO

Public Class Sounds
    Private Shared MyClickSound As Media.SoundPlayer
    Private Shared SoundPlayerNoCut As Media.SoundPlayer
    Private Shared SoundPlayerCut As Media.SoundPlayer

    Public Shared Sub LoadSounds()

        ' File names are resolved against the folder holding the executing assembly.
        Dim MyDir As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
        Dim SoundFileCut As String = System.IO.Path.Combine(MyDir, ConfigurationSettings.SoundCut)
        Dim SoundFileNoCut As String = System.IO.Path.Combine(MyDir, ConfigurationSettings.SoundNoCut)
        Dim SoundFileSwitch As String = System.IO.Path.Combine(MyDir, ConfigurationSettings.SoundSwitch)

        SoundPlayerCut = New Media.SoundPlayer(SoundFileCut)
        SoundPlayerNoCut = New Media.SoundPlayer(SoundFileNoCut)
        MyClickSound = New Media.SoundPlayer(SoundFileSwitch)

        ' Clears both loop flags so the first loop request actually starts playback.
        PlayStop()
    End Sub

    Public Shared Sub Dispose()
        SoundPlayerCut.Dispose()
        SoundPlayerNoCut.Dispose()
        MyClickSound.Dispose()

        SoundPlayerCut = Nothing
        SoundPlayerNoCut = Nothing
        MyClickSound = Nothing
    End Sub
    Private Shared PlayCutLoopNow As Boolean
    Private Shared PlayNoCutLoopNow As Boolean


    Public Shared Sub PlayStop()
        On Error Resume Next
        SoundPlayerCut.Stop()
        PlayCutLoopNow = False
        SoundPlayerNoCut.Stop()
        PlayNoCutLoopNow = False
    End Sub

    Public Shared Sub PlayNoCutLoop()
        ' Repeat calls return at once, so the running loop is not restarted from its beginning;
        ' starting it stops the other loop.
        If PlayNoCutLoopNow Then Exit Sub
        SoundPlayerNoCut.PlayLooping()
        PlayNoCutLoopNow = True
        SoundPlayerCut.Stop()
        PlayCutLoopNow = False
    End Sub

    Public Shared Sub PlayCutLoop()
        If PlayCutLoopNow Then Exit Sub
        SoundPlayerCut.PlayLooping()
        PlayCutLoopNow = True
        SoundPlayerNoCut.Stop()
        PlayNoCutLoopNow = False
    End Sub

    Public Shared Sub PlaySwitch()

        ' Also clears the loop flags, so the loop playing before the click is not resumed and must
        ' be requested again.
        PlayStop()
        MyClickSound.Play()
        Call System.Threading.Thread.Sleep(10)

    End Sub

End Class
