''' <summary>
''' Shows a clipper or shaver picture and, while running, plays sounds, drives vibration and, in
''' clipper mode only, reacts to tilt read from a G-sensor. Load must run first: it reads the
''' configuration and images, creates the sensor, power helper, sounds and a stopped timer, and sets
''' objDelegate. StartClippers arms the timer at 50 ms, and OnTimedEvent then runs on a pool thread,
''' reads the sensor, tracks face-up and face-down state, and requests repaints through
''' PictureInvalidate, which marshals them to the UI thread. Paint double-buffers and, while
''' Running, swaps between img1 and img2 on every repaint, which animates the picture. Running,
''' StopFlag, MyTimerRunning, FaceUpMem and FaceDownMem are shared between the UI and timer threads
''' without locks.
''' </summary>
Public Class FormMain

    Public Sub New()
        MyBase.New()
        '
        'This call is required by the Win Form Designer.
        InitializeComponent()
        '
        'Add any initialization after the InitializeComponent() call.
        '


    End Sub

    'The main entry point for the application.
    Shared Sub Main()
        ' Passes the form's default instance to the message loop.
        Application.Run(FormMain)
    End Sub

    ''' <summary>
    ''' Set in Load and cleared in Closing; OnTimedEvent does nothing while it is Nothing, so ticks
    ''' after closing are harmless.
    ''' </summary>
    Private WithEvents MyGSensor As Sensors.IGSensor
    Private WithEvents MyPowerStuff As PowerStuff
    ''' <summary>
    ''' Created stopped in Load; StartClippers arms it, and each tick disarms it on entry and
    ''' re-arms it in Finally.
    ''' </summary>
    Dim MyTimer As System.Threading.Timer = Nothing
    Private img1 As Image
    Private img2 As Image
    ''' <summary>
    ''' Image file names from the configuration are resolved against the folder of the running
    ''' assembly.
    ''' </summary>
    Private appPath As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
    ''' <summary>
    ''' True while stopped; OnTimedEvent's Finally reads it to decide whether to re-arm the timer.
    ''' </summary>
    Dim StopFlag As Boolean = True
    Public Delegate Sub InvalidateDelegate(ByVal rc As System.Drawing.Rectangle)
    ''' <summary>
    ''' Assigned in Load; PictureInvalidate hands it to Invoke, so it must be set before any call
    ''' from the timer thread.
    ''' </summary>
    Dim objDelegate As InvalidateDelegate
    ''' <summary>
    ''' True while a tick is in progress or the timer is re-armed; StopClippers polls it to wait for
    ''' the timer to wind down.
    ''' </summary>
    Private MyTimerRunning As Boolean = False
    Private Img1Rect As System.Drawing.Rectangle
    Private Img2Rect As System.Drawing.Rectangle
    Private m_bmpOffscreen As Drawing.Bitmap ' For double-buffering.
    Private mGVector As Sensors.GVector
    Private penTemp As System.Drawing.Pen = New System.Drawing.Pen(System.Drawing.Color.Red, 2)
    Private BrushDebugTextForeground As System.Drawing.SolidBrush = New System.Drawing.SolidBrush(System.Drawing.Color.Red)
    Private BrushDebugTextBackground As System.Drawing.SolidBrush = New System.Drawing.SolidBrush(System.Drawing.Color.White)
    ''' <summary>
    ''' False draws img1 on the next paint, True draws img2.
    ''' </summary>
    Private AltImgToggle As Boolean = False

    Public Sub PictureInvalidate(ByVal rc As System.Drawing.Rectangle)
        ' From the timer thread, Invoke blocks until the UI thread runs this same method, which
        ' then takes the Else branch.
        If Me.InvokeRequired Then
            Me.Invoke(objDelegate, New Object() {rc})
        Else
            Me.Invalidate(rc)
        End If
    End Sub

    Private Sub FormMain_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        PictureInvalidate(Me.ClientRectangle)
    End Sub

    ''' <summary>
    ''' In shaver mode only img1 is reloaded and img2 keeps any earlier picture. A missing file
    ''' makes the Bitmap constructor throw, which Load and Resize handle differently.
    ''' </summary>
    Private Sub LoadImages(Optional ByVal FullRedraw As Boolean = True)
        Dim FilePath As String
        If ConfigurationSettings.Mode = ConfigurationSettings.Modes.Clipper Then
            FilePath = System.IO.Path.Combine(appPath, ConfigurationSettings.ClipperImage1)
            Dim FilePath2 As String = System.IO.Path.Combine(appPath, ConfigurationSettings.ClipperImage2)
            img1 = New Bitmap(FilePath.Replace("\"c, System.IO.Path.DirectorySeparatorChar))
            img2 = New Bitmap(FilePath2.Replace("\"c, System.IO.Path.DirectorySeparatorChar))
        Else
            FilePath = System.IO.Path.Combine(appPath, ConfigurationSettings.ShaverImage1)
            img1 = New Bitmap(FilePath.Replace("\"c, System.IO.Path.DirectorySeparatorChar))
        End If
        ' Must follow the loading, because the rectangles are computed from the new images' sizes.
        CalcImageRects()
        If (FullRedraw) Then
            PictureInvalidate(Me.ClientRectangle)
        End If

    End Sub

    ''' <summary>
    ''' Centres each picture in the client area. img2 stays Nothing in shaver mode until a clipper
    ''' picture has been loaded, and then shares img1's place.
    ''' </summary>
    Private Sub CalcImageRects()
        ' Example: a 240×320 client area and a 200×100 image give (20, 110, 200, 100). Integer
        ' division truncates, and an image larger than the client area gets a negative offset.
        Img1Rect = New Rectangle((Me.ClientSize.Width - img1.Width) \ 2, (Me.ClientSize.Height - img1.Height) \ 2, img1.Width, img1.Height)
        Img2Rect = Img1Rect
        If img2 IsNot Nothing Then
            Img2Rect = New Rectangle((Me.ClientSize.Width - img2.Width) \ 2, (Me.ClientSize.Height - img2.Height) \ 2, img2.Width, img2.Height)
        End If
    End Sub

    Private Sub FormMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            ' If loading the configuration or images throws, the configuration is reset and loaded
            ' once more; a second failure propagates out of Load.
            ConfigurationSettings.LoadConfig(Me)
            LoadImages(False)

        Catch ex As Exception
            ' File may be corrupt
            ConfigurationSettings.ResetConfig()
            ConfigurationSettings.LoadConfig(Me)
            LoadImages(False)
        End Try


        Device.VibratePin = ConfigurationSettings.VibratePin



        ConfigurationSettings.SetItemText(Me, mnuSettings, "mnuSettings", False)
        ConfigurationSettings.SetItemText(Me, mnuExit, "mnuExit", False)
        ConfigurationSettings.SetItemText(Me, mnuMenu, "mnuMenu", False)
        ConfigurationSettings.SetItemText(Me, mnuStartStop, "mnuStartStop", False)


        MyGSensor = Sensors.GSensorFactory.CreateGSensor()
        MyPowerStuff = New PowerStuff
        MyPowerStuff.Initialise()

        Sounds.LoadSounds()

        Dim TimerCB As System.Threading.TimerCallback = New System.Threading.TimerCallback(AddressOf OnTimedEvent)

        ' Infinite due time and period mean no tick fires until StartClippers calls Change.
        MyTimer = New System.Threading.Timer(TimerCB, Nothing, System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite)
        objDelegate = New InvalidateDelegate(AddressOf PictureInvalidate)
        ' Runs on the UI thread, so it invalidates directly and gives the first full repaint.
        objDelegate.Invoke(Me.ClientRectangle)


    End Sub

    Private Sub FormMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Resume Next lets every later cleanup step run even if an earlier one throws.
        On Error Resume Next
        Application.DoEvents()

        MyTimer.Change(System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite)
        ' Pumping messages and sleeping lets a tick that is blocked in Invoke, waiting for the UI
        ' thread, finish before the objects it uses are released.
        Application.DoEvents()
        System.Threading.Thread.Sleep(50)
        Application.DoEvents()
        MyTimerRunning = False
        Vibrate = False
        Sounds.PlayStop()


        Running = False
        System.Threading.Thread.Sleep(50)
        Application.DoEvents()
        MyPowerStuff.Dispose()
        MyPowerStuff = Nothing

        MyGSensor = Nothing
        Sounds.Dispose()
        MyTimer.Dispose()

    End Sub

    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ToggleClippers()
    End Sub

    Private Sub mnuSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSettings.Click
        ' Stops first so no tick runs while the dialog may change the mode or images, which are
        ' then reloaded.
        StopClippers()
        FormSettings.ShowDialog()
        LoadImages(True)
        Me.Invalidate()

    End Sub
    Private Sub StopClippers()
        On Error Resume Next

        AltImgToggle = False

        ' Set before the wait below, so the running tick's Finally leaves the timer disarmed.
        StopFlag = True
        Dim Counter As Integer = 0

        Vibrate = False
        Sounds.PlaySwitch()

        ' Waits up to 50 × 50 ms = 2.5 s, pumping messages so a tick blocked in Invoke can
        ' complete.
        While (MyTimerRunning = True And Counter < 50)
            System.Threading.Thread.Sleep(50)
            Application.DoEvents()
            Counter += 1
        End While

        Running = False
        Sounds.PlayStop()

        ' mnuStartStop_Click compares the caption with this same key and default to decide whether
        ' to start or stop, so both must stay the same.
        mnuStartStop.Text = ConfigurationSettings.GetValue("FormMain.mnuStartStop", "Start")


        AltImgToggle = False
        PictureInvalidate(Me.ClientRectangle)


    End Sub

    Private Sub StartClippers()
        On Error Resume Next
        mnuStartStop.Text = ConfigurationSettings.GetValue("mnuStartStopAlt", "Stop")

        StopFlag = False
        Running = True

        Sounds.PlaySwitch()
        Sounds.PlayNoCutLoop()
        ' A face-down reading is ignored until a face-up one has set FaceUpMem, so cutting cannot
        ' start while the device is already face-down.
        FaceUpMem = False
        FaceDownMem = False

        ' First tick after 50 ms. The period is overridden anyway, because each tick disarms and
        ' re-arms the timer.
        MyTimer.Change(50, 50)
        System.Threading.Thread.Sleep(20)


        PictureInvalidate(Me.ClientRectangle)
        ' With Follow this turns vibration on at once; with Inverse in clipper mode it stays off,
        ' because FaceDownMem was just cleared.
        Vibrate = True

    End Sub

    Private Sub ToggleClippers()

        If Running Then
            StopClippers()
        Else
            StartClippers()
        End If

    End Sub

    Private Running As Boolean
    Private FaceDownMem As Boolean = False
    Private ScreenPressed As Boolean = False
    ''' <summary>
    ''' Setting True turns vibration on only if it is enabled and either Follow applies or Inverse
    ''' applies with FaceDownMem (clipper) or ScreenPressed (shaver); otherwise True changes
    ''' nothing. Setting False, or any value while disabled, calls VibrateOff.
    ''' </summary>
    Public WriteOnly Property Vibrate() As Boolean
        Set(ByVal value As Boolean)

            If (value And ConfigurationSettings.Vibrate > ConfigurationSettings.Vibrates.Disabled) Then
                If (ConfigurationSettings.Vibrate = ConfigurationSettings.Vibrates.Follow _
                    Or (ConfigurationSettings.Mode = ConfigurationSettings.Modes.Clipper _
                        And ConfigurationSettings.Vibrate = ConfigurationSettings.Vibrates.Inverse And FaceDownMem) _
                        Or (ConfigurationSettings.Mode = ConfigurationSettings.Modes.Shaver _
                        And ConfigurationSettings.Vibrate = ConfigurationSettings.Vibrates.Inverse And ScreenPressed)) Then
                    Device.VibrateOn()
                End If
            Else
                Device.VibrateOff()
            End If
        End Set

    End Property

    ''' <summary>
    ''' Runs on a thread-pool thread every 50 ms while running. The timer is stopped on entry and
    ''' re-armed in Finally, so ticks never overlap. Every Exit Sub inside Try still passes through
    ''' Finally.
    ''' </summary>
    Friend Sub OnTimedEvent(ByVal state As Object)
        ' Static, so the flag persists across ticks and is shared by all threads that run this
        ' method.
        Static CallBackProcessing As Boolean = False
        If (MyGSensor Is Nothing) Then Exit Sub
        ' Checked before Try, so a tick that arrives early leaves the guard and the timer to the
        ' tick still running.
        If (CallBackProcessing) Then Exit Sub
        Try


            CallBackProcessing = True
            ' Set on every tick so StopClippers keeps waiting until Finally clears it.
            MyTimerRunning = True
            If MyTimer Is Nothing Then Exit Sub
            MyTimer.Change(System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite)

            ' Shaver ticks exit here but are still re-armed by Finally while Running, so the timer
            ' keeps ticking idle.
            If (Running = True And ConfigurationSettings.Mode = ConfigurationSettings.Modes.Clipper) Then
                ' Calls PictureInvalidate on this thread; each resulting paint flips AltImgToggle,
                ' giving up to about 20 frame swaps per second.
                objDelegate.Invoke(Me.Img2Rect)
            Else
                Exit Sub
            End If

            ' A failed sensor read skips only this tick; Finally still re-arms the timer.
            If (Not GetGVector(mGVector)) Then Exit Sub

            If (mGVector.Z > ConfigurationSettings.TiltThresholdZ) Then
                ' Fires once per face-up to face-down cycle: a face-up reading is needed first,
                ' and repeated face-down readings are ignored.
                If (FaceDownMem = True Or FaceUpMem = False) Then Exit Sub
                FaceDownMem = True
                FaceUpMem = False
                If (ConfigurationSettings.Mode = ConfigurationSettings.Modes.Clipper) Then
                    Sounds.PlayCutLoop()
                    System.Threading.Thread.Sleep(10)
                    If (ConfigurationSettings.Vibrate > ConfigurationSettings.Vibrates.Disabled) Then
                        Vibrate = True
                    End If
                End If
                Exit Sub
            End If

            ' Hysteresis: face-up needs Z below a threshold 4 lower than the face-down one,
            ' clamped to no lower than -5. Example: 3 gives -1, and -2 gives -6, which is clamped
            ' to -5. Readings in between change nothing.
            Dim IdleThreshold As Single = ConfigurationSettings.TiltThresholdZ - 4
            If (IdleThreshold <= -5) Then IdleThreshold = -5
            If (mGVector.Z < IdleThreshold) Then
                FaceDownMem = False
                If (FaceUpMem = False) Then
                    FaceUpMem = True
                    If (ConfigurationSettings.Mode = ConfigurationSettings.Modes.Clipper) Then
                        Sounds.PlayNoCutLoop()
                        ' Follow keeps vibrating when the device turns face-up; only Inverse stops
                        ' vibration.
                        If ConfigurationSettings.Vibrate = ConfigurationSettings.Vibrates.Inverse Then
                            Vibrate = False
                        End If

                    End If
                End If
            End If

        Finally
            CallBackProcessing = False
            ' A stop request, a missing timer or a cleared Running ends the cycle; otherwise the
            ' timer is re-armed for the next tick.
            If (StopFlag) Or MyTimer Is Nothing Or Not Running Then
                MyTimerRunning = False
            End If
            If MyTimerRunning Then
                MyTimer.Change(50, 50)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Raises the "ECS1:" device to D1 unless it is already at D0 or D1, then reads the sensor. Any
    ''' exception returns False and leaves vector as it was.
    ''' </summary>
    Private Function GetGVector(ByRef vector As Sensors.GVector) As Boolean

        'turn portrait sensor on
        Dim PowerState As Device.DevicePowerState
        Try
            Device.GetDevicePower("ECS1:", PowerStuff.PowerRequirement.POWER_NAME, PowerState)

            If (Not (PowerState = Device.DevicePowerState.D1) _
                And Not (PowerState = Device.DevicePowerState.D0)) Then
                Device.SetDevicePower("ECS1:", PowerStuff.PowerRequirement.POWER_NAME, Device.DevicePowerState.D1)
            End If

            vector = MyGSensor.GetGVector()

            GetGVector = True
        Catch
            GetGVector = False
        End Try

    End Function

    ''' <summary>
    ''' True once a face-up reading has been seen since the last face-down one.
    ''' </summary>
    Private FaceUpMem As Boolean = False

    Private Sub FormMain_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        ' Shaver mode always draws img1.
        If (ConfigurationSettings.Mode = ConfigurationSettings.Modes.Shaver) Then
            AltImgToggle = False
        End If


        Dim gr As System.Drawing.Graphics
        Dim rc As System.Drawing.Rectangle

        ' The offscreen bitmap is created on the first paint, and again when the client area
        ' changes size, and its first paint copies the whole image rectangle.
        If m_bmpOffscreen Is Nothing OrElse m_bmpOffscreen.Size <> Me.ClientSize Then
            If m_bmpOffscreen IsNot Nothing Then m_bmpOffscreen.Dispose()
            m_bmpOffscreen = New Bitmap(Me.ClientRectangle.Width, Me.ClientRectangle.Height, Drawing.Imaging.PixelFormat.Format24bppRgb)
            gr = Graphics.FromImage(m_bmpOffscreen)
            gr.Clear(Me.BackColor)

            ' A fresh buffer holds nothing yet, so the whole image rectangle is copied to the
            ' screen.
            rc = Img1Rect

            e.Graphics.Clear(Me.BackColor)
        Else
            gr = Graphics.FromImage(m_bmpOffscreen)
            ' Otherwise only the invalidated part of the image rectangle is copied.
            rc = Rectangle.Intersect(Img1Rect, e.ClipRectangle)
        End If

        ' if we are drawing everything
        If e.ClipRectangle = Me.ClientRectangle Then
            gr.Clear(Me.BackColor)
            rc = e.ClipRectangle
        End If


        If (AltImgToggle = False) Then
            gr.DrawImage(img1, Img1Rect.X, Img1Rect.Y)
        Else
            gr.DrawImage(img2, Img2Rect.X, Img2Rect.Y)
        End If

        ' Copies rc from the buffer to the same position on screen, so only that area is redrawn.
        e.Graphics.DrawImage(m_bmpOffscreen, rc.X, rc.Y, rc, GraphicsUnit.Pixel)
        gr.Dispose()
        If Running Then
            ' Each paint while Running alternates the picture; when stopped, the next paint shows
            ' img1.
            AltImgToggle = Not AltImgToggle
        Else
            AltImgToggle = False
        End If

    End Sub

    ''' <summary>
    ''' Skipping the background erase avoids flicker; Paint clears the area itself when needed.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' do nothing
    End Sub

    ''' <summary>
    ''' Only Enter has an effect: it starts or stops.
    ''' </summary>
    Private Sub FormMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        If (e.KeyCode = Windows.Forms.Keys.Up) Then
        End If
        If (e.KeyCode = Windows.Forms.Keys.Down) Then

        End If
        If (e.KeyCode = Windows.Forms.Keys.Left) Then

        End If
        If (e.KeyCode = Windows.Forms.Keys.Right) Then

        End If
        If (e.KeyCode = Windows.Forms.Keys.Enter) Then

            ToggleClippers()

        End If

    End Sub

    Private Sub FormMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Reloads and recentres the images for the new size; errors are swallowed, so a failed
        ' reload keeps the previous images and rectangles.
        Try
            LoadImages()
            Me.Invalidate(Me.ClientRectangle)
        Catch
        End Try
    End Sub

    Private Sub FormMain_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ' Set before Vibrate, which reads it for Inverse in shaver mode.
        ScreenPressed = True
        If (ConfigurationSettings.Mode = ConfigurationSettings.Modes.Shaver And Running = True) Then
            Sounds.PlayCutLoop()
            Vibrate = True
        End If
    End Sub

    Private Sub FormMain_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        ScreenPressed = False
        If (ConfigurationSettings.Mode = ConfigurationSettings.Modes.Shaver And Running = True) Then
            Sounds.PlayNoCutLoop()
            ' Follow keeps vibrating after release while running; Inverse and the other modes
            ' stop.
            If ConfigurationSettings.Vibrate <> ConfigurationSettings.Vibrates.Follow Then
                Vibrate = False
            End If

        End If
    End Sub

    Private Sub mnuStartStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStartStop.Click
        If (mnuStartStop.Text = ConfigurationSettings.GetValue("FormMain.mnuStartStop", "Start")) Then
            StartClippers()
        Else
            StopClippers()
        End If

    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        ' Stops first so the timer winds down and stops re-arming before the form closes.
        StopClippers()
        Me.Close()
    End Sub

End Class
