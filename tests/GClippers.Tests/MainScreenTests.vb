''' <summary>
''' Drives the main form through the harness and judges it from outside: the loop Sounds has
''' started, the last LED line for the vibrator, and the colour at the centre of the last painted
''' frame. Each test starts face up (Z of -9.8) with fresh settings, changes settings or the sensor
''' file, then starts running with the Start/Stop item. Checks wait with WaitFor or Pump, because
''' the form reacts on its timer and message loop rather than at once.
''' </summary>
Public Class MainScreenTests
    Inherits Harness

    <Test> Public Sub StartAndStopFromTheMenuAndTheEnterKey()
        StartMain()

        ' With the default settings, starting is expected to relabel the item Stop, start the
        ' no-cut loop and switch the vibrator on.
        Click(Main.mnuStartStop)
        Assert.That(Main.mnuStartStop.Text, [Is].EqualTo("Stop"))
        Assert.That(SoundLoop(), [Is].EqualTo("nocut"))
        Assert.That(Vibrating(), "Always On vibrates while running")
        Dim Main1 As Color = PictureColour("clipmainqvga.jpg"), Move1 As Color = PictureColour("clipmoveqvga.jpg")
        Dim Seen As New List(Of Color)
        ' Adds the painted colour on every pass until both pictures' centre colours have been seen
        ' within three seconds, which shows the frames alternate.
        Assert.That(WaitFor(Function()
                                Seen.Add(Painted())
                                Return Seen.Contains(Main1) And Seen.Contains(Move1)
                            End Function), "the picture alternates while running")

        ' Enter toggles just as the menu item does, so stopping must end the loop and the
        ' vibrator.
        Key(Main, Keys.Enter)
        Assert.That(Main.mnuStartStop.Text, [Is].EqualTo("Start"))
        Assert.That(SoundLoop(), [Is].EqualTo(""))
        Assert.That(Vibrating(), [Is].False)
        ' The pause lets a pending frame be painted, so the check sees the resting picture rather
        ' than one left over from the animation.
        Pump(150)
        Assert.That(Painted(), [Is].EqualTo(Main1))

        Key(Main, Keys.Enter)
        Assert.That(Main.mnuStartStop.Text, [Is].EqualTo("Stop"))
        Click(Main.mnuStartStop)
        Assert.That(Main.mnuStartStop.Text, [Is].EqualTo("Start"))
    End Sub

    <Test> Public Sub TiltingCutsAndRaisingStops()
        ' The device is put in D4 first, so reading D1 after the tilt shows that the tilt changed
        ' its power state.
        ConfigurationSettings.Vibrate = ConfigurationSettings.Vibrates.Inverse
        Device.SetDevicePower("ECS1:", 1, Device.DevicePowerState.D4)
        StartMain()
        Click(Main.mnuStartStop)
        Pump(200)
        Assert.That(Vibrating(), [Is].False, "On Tilt waits for the tilt")

        Tilt(9.8)
        Assert.That(WaitFor(Function() SoundLoop() = "cut" And Vibrating()), "tilted: cut loop and vibrator")
        Dim State As Device.DevicePowerState
        Device.GetDevicePower("ECS1:", 1, State)
        Assert.That(State, [Is].EqualTo(Device.DevicePowerState.D1))

        ' Turning face up again is expected to drop back to the no-cut loop and stop the vibrator.
        Tilt(-9.8)
        Assert.That(WaitFor(Function() SoundLoop() = "nocut" And Not Vibrating()), "face up: no-cut loop, vibrator off")
    End Sub

    <Test> Public Sub ATickThatComesWhileAnotherRunsLeavesItAlone()
        Tilt(0)
        StartMain()
        Click(Main.mnuStartStop)
        WaitFor(Function() CBool(GetField(Main, "MyTimerRunning")))
        Threading.Thread.Sleep(200) ' the next tick now waits for the screen to be redrawn
        Tilt(-9.8)

        ' Both ticks are raised by hand while the timer's own tick still runs; FaceUpMem staying
        ' False shows that neither of them took the face-up reading just written.
        Main.OnTimedEvent(Nothing)
        Main.OnTimedEvent(Nothing)
        Assert.That(GetField(Main, "FaceUpMem"), [Is].False, "the second early tick read the sensor")
        Pump(100) ' the waiting tick goes on, at a person's pace before the form closes
    End Sub

    ''' <summary>Cutting needs a face-up reading first: below TiltThresholdZ - 4, and below -5 at most.</summary>
    <TestCase(1.0F, 9.8, False, TestName:="Started tilted: no cut")>
    <TestCase(3.0F, -0.5, False, TestName:="Above threshold - 4 is not face up")>
    <TestCase(3.0F, -1.5, True, TestName:="Below threshold - 4 is face up")>
    <TestCase(-2.0F, -5.5, True, TestName:="The idle threshold is never below -5")>
    Public Sub CuttingNeedsAFaceUpReadingFirst(ByVal Threshold As Single, ByVal FirstZ As Double, ByVal Cuts As Boolean)
        ' With threshold 3 the face-up limit is 3 - 4 = -1, so -1.5 counts and -0.5 does not; with
        ' -2 the limit would be -6, but -5 caps it, so -5.5 counts.
        ConfigurationSettings.TiltThresholdZ = Threshold
        Tilt(FirstZ)
        StartMain()
        Click(Main.mnuStartStop)
        Pump(200)

        ' The tilt to 9.8 must start the cut loop within half a second only when the first reading
        ' counted as face up.
        Tilt(9.8)
        Assert.That(WaitFor(Function() SoundLoop() = "cut", 500), [Is].EqualTo(Cuts))
    End Sub

    <Test> Public Sub PressingShavesInRazorMode()
        ' Shaver with Inverse is expected to vibrate only while pressed, and the razor picture is
        ' painted before anything is started.
        ConfigurationSettings.Mode = ConfigurationSettings.Modes.Shaver
        ConfigurationSettings.Vibrate = ConfigurationSettings.Vibrates.Inverse
        StartMain()
        Dim Razor As Color = PictureColour("razorqvga.jpg")
        Assert.That(Painted(), [Is].EqualTo(Razor))
        Click(Main.mnuStartStop)
        Assert.That(Vibrating(), [Is].False)

        Press(Main, True)
        Assert.That(SoundLoop() & " " & Vibrating(), [Is].EqualTo("cut True"))
        ' WaitFor returning False means the centre colour stayed the razor's for the whole 300 ms.
        Assert.That(WaitFor(Function() Painted() <> Razor, 300), [Is].False, "the razor does not animate")

        Press(Main, False)
        Assert.That(SoundLoop() & " " & Vibrating(), [Is].EqualTo("nocut False"))
    End Sub

    <TestCase(ConfigurationSettings.Vibrates.Follow, True)>
    <TestCase(ConfigurationSettings.Vibrates.Disabled, False)>
    Public Sub ReleasingKeepsOnlyAlwaysOnVibrating(ByVal Setting As ConfigurationSettings.Vibrates, ByVal StillVibrating As Boolean)
        ' Follow is expected to keep the vibrator on after release, just as while pressed;
        ' Disabled never switches it on.
        ConfigurationSettings.Mode = ConfigurationSettings.Modes.Shaver
        ConfigurationSettings.Vibrate = Setting
        StartMain()
        Click(Main.mnuStartStop)
        Press(Main, True)
        Assert.That(Vibrating(), [Is].EqualTo(StillVibrating))

        Press(Main, False)
        Assert.That(Vibrating(), [Is].EqualTo(StillVibrating))
    End Sub

    ''' <summary>Vibrate = True switches the vibrator on only when the setting and mode call for it.</summary>
    <TestCase(ConfigurationSettings.Vibrates.Disabled, ConfigurationSettings.Modes.Clipper, False, False)>
    <TestCase(ConfigurationSettings.Vibrates.Follow, ConfigurationSettings.Modes.Clipper, False, True)>
    <TestCase(ConfigurationSettings.Vibrates.Inverse, ConfigurationSettings.Modes.Clipper, True, False)>
    <TestCase(ConfigurationSettings.Vibrates.Inverse, ConfigurationSettings.Modes.Shaver, False, False)>
    <TestCase(ConfigurationSettings.Vibrates.Inverse, ConfigurationSettings.Modes.Shaver, True, True)>
    Public Sub VibrateFollowsTheSettingAndMode(ByVal Setting As ConfigurationSettings.Vibrates, ByVal Mode As ConfigurationSettings.Modes, ByVal Pressed As Boolean, ByVal Vibrates As Boolean)
        ' The form is never started here, so only the setting, the mode and a press decide what
        ' setting Vibrate does.
        ConfigurationSettings.Mode = Mode
        ConfigurationSettings.Vibrate = Setting
        StartMain()
        If Pressed Then Press(Main, True)

        Main.Vibrate = True
        Assert.That(Vibrating(), [Is].EqualTo(Vibrates))
    End Sub

    <Test> Public Sub ExitStopsTheMotorAndEndsThePowerThread()
        StartMain()
        Click(Main.mnuStartStop)
        ' The power helper is read before exit, so its thread can still be joined once the form is
        ' disposed.
        Dim Power As PowerStuff = CType(GetField(Main, "_MyPowerStuff"), PowerStuff)

        Click(Main.mnuExit)
        Assert.That(Main.IsDisposed)
        ' An empty loop name and a stopped vibrator give " False"; the thread must then end within
        ' a second.
        Assert.That(SoundLoop() & " " & Vibrating(), [Is].EqualTo(" False"))
        Assert.That(CType(GetField(Power, "m_th"), Threading.Thread).Join(1000), "the power thread ends")
    End Sub
End Class
