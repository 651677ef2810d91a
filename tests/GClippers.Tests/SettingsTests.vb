Imports System.IO

Public Class SettingsTests
    Inherits Harness

    ''' <summary>Which of Always Off, On Tilt, Always On, Clippers and Electric Razor show img_on.</summary>
    Private Shared Function Chosen(ByVal Settings As FormSettings) As String
        ' Compares each picture button's pixel at (1, 1) with img_on's and gives five digits in
        ' the order listed; for example, 00110 means Always On and Clippers are chosen.
        Dim OnColour As Color = Global.GClippers.My.Resources.img_on.GetPixel(1, 1)
        Return String.Concat(New PictureBox() {Settings.VibrateOffPicButton, Settings.VibrateOnTiltPicButton, Settings.VibrateAlwaysPicButton, Settings.ModeClippersButton, Settings.ModeShaverButton}.Select(Function(p) If(CType(p.Image, Bitmap).GetPixel(1, 1) = OnColour, "1", "0")))
    End Function

    Private Shared Function Count(ByVal Text As String, ByVal Part As String) As Integer
        ' Counts non-overlapping occurrences by the length removed: two pulses joined by a space,
        ' 37 characters, shrink to one space, so (37 - 1) \ 18 = 2.
        Return (Text.Length - Text.Replace(Part, "").Length) \ Part.Length
    End Function

    <Test> Public Sub SettingsAreChosenSavedAndKeptAfterARestart()
        StartMain()
        Click(Main.mnuStartStop)
        Dim Seen As New List(Of String)
        ' The handler runs once the modal settings form shows, so the menu click that opens it
        ' returns only after this handler has closed it.
        WhenShown(Of FormSettings)(Sub(Settings)
                                       ' The first entry expects Start with no loop: opening the
                                       ' settings stops the running clipper, and the defaults show
                                       ' Always On and Clippers.
                                       Seen.Add(Main.mnuStartStop.Text & " " & SoundLoop() & " " & Chosen(Settings))
                                       ' Pulses already in the log are counted first, so that only
                                       ' the pulse from tapping Always Off is measured.
                                       Dim Pulses As Integer = Count(LedLog(), "LED 1 on LED 1 off")
                                       Press(Settings.VibrateOffPicButton, True)
                                       WaitFor(Function() Count(LedLog(), "LED 1 on LED 1 off") > Pulses)
                                       Seen.Add(Count(LedLog(), "LED 1 on LED 1 off") - Pulses & " " & Chosen(Settings))
                                       ' Choosing Shaver is expected to switch the vibration text
                                       ' to On Press.
                                       Raise(Settings.ModeShaverButton, "OnClick", EventArgs.Empty)
                                       Seen.Add(Chosen(Settings) & " " & Settings.SettingTextVibrationOnAction.Text)
                                       Click(Settings.mnuClose)
                                   End Sub)
        Click(Main.mnuSettings)

        Assert.That(Seen, [Is].EqualTo({"Start  00110", "1 10010", "10001 On Press"}))
        Assert.That(Painted(), [Is].EqualTo(PictureColour("razorqvga.jpg")))

        ' Once the form is closed, Mode and Vibrate in memory are set to other values, so the
        ' razor picture after the restart must come from the saved file.
        Main.Close()
        ConfigurationSettings.Mode = ConfigurationSettings.Modes.Clipper
        ConfigurationSettings.Vibrate = ConfigurationSettings.Vibrates.Follow
        StartMain()
        Assert.That(ConfigurationSettings.Mode & " " & ConfigurationSettings.Vibrate, [Is].EqualTo("1 0"))
        Assert.That(Painted(), [Is].EqualTo(PictureColour("razorqvga.jpg")))
    End Sub

    <Test> Public Sub LoadDefaultSettingsDeletesTheFileAndRedraws()
        ConfigurationSettings.Mode = ConfigurationSettings.Modes.Shaver
        ConfigurationSettings.Vibrate = ConfigurationSettings.Vibrates.Disabled
        ' Values that differ from the defaults, so that the defaults button visibly changes all
        ' three.
        ConfigurationSettings.TiltThresholdZ = 3
        StartMain()
        Dim Seen As String = ""
        WhenShown(Of FormSettings)(Sub(Settings)
                                       Seen = Chosen(Settings)
                                       Raise(Settings.LoadDefaultsButton, "OnClick", EventArgs.Empty)
                                       ' Expects the file to be deleted, the default choice 00110
                                       ' and the On Tilt text right after the click, before the
                                       ' form closes.
                                       Seen &= " " & File.Exists(ConfigFile) & " " & Chosen(Settings) & " " & Settings.SettingTextVibrationOnAction.Text
                                       Click(Settings.mnuClose)
                                   End Sub)
        Click(Main.mnuSettings)

        Assert.That(Seen, [Is].EqualTo("10001 False 00110 On Tilt"))
        ' TiltThresholdZ back at 1 shows that the defaults reached memory too, not only the
        ' buttons.
        Assert.That(ConfigurationSettings.TiltThresholdZ, [Is].EqualTo(1))
    End Sub

    <Test> Public Sub AboutOpensFromSettingsAndClosesBackToIt()
        StartMain()
        Dim Seen As New List(Of String)
        WhenShown(Of FormSettings)(Sub(Settings)
                                       ' This handler is queued before the About item is clicked,
                                       ' because that click blocks in the About form's modal loop
                                       ' until the About form closes.
                                       WhenShown(Of FormAbout)(Sub(About)
                                                                   Seen.Add(About.AboutText.Text.Replace(vbCrLf, " "))
                                                                   Click(About.mnuClose)
                                                               End Sub)
                                       Click(Settings.mnuAbout)
                                       ' Runs after About has closed: the settings form must still
                                       ' be visible and no About form visible.
                                       Seen.Add(Settings.Visible & " " & Application.OpenForms.OfType(Of FormAbout).Any(Function(f) f.Visible))
                                       Click(Settings.mnuClose)
                                   End Sub)
        Click(Main.mnuSettings)

        ' vbCrLf was replaced by a space, so the two lines of the about text read as one.
        Assert.That(Seen, [Is].EqualTo({"GClippers Version 1.2", "True False"}))
    End Sub

    <Test> Public Sub HandEditedValuesAreUsedAtTheNextStartAndKeptBySettings()
        WriteConfig("Mode", "1", "TiltThresholdZ", "3", "VibratePin", "2", "FormMain.mnuSettings", "Setup", "ShaverImage1qvga", "images\clipmoveqvga.jpg")
        StartMain()

        Assert.That(Painted(), [Is].EqualTo(PictureColour("clipmoveqvga.jpg")))
        Assert.That(ConfigurationSettings.TiltThresholdZ, [Is].EqualTo(3))
        Assert.That(Main.mnuSettings.Text, [Is].EqualTo("Setup"))

        WhenShown(Of FormSettings)(Sub(Settings) Click(Settings.mnuClose))
        Click(Main.mnuSettings)
        ' With VibratePin 2 from the file, the log is expected to end in a pulse on LED 2.
        Assert.That(WaitFor(Function() LedLog().EndsWith("LED 2 on LED 2 off")), "the tap pulses the vibrate pin")
        Dim Written As New Xml.XmlDocument
        Written.Load(ConfigFile)
        ' After the settings form has closed, the file must still hold the hand-edited picture
        ' path and menu label.
        Assert.That(Written.SelectSingleNode("//add[@key='ShaverImage1qvga']/@value").Value & " " & Written.SelectSingleNode("//add[@key='FormMain.mnuSettings']/@value").Value, [Is].EqualTo("images\clipmoveqvga.jpg Setup"))
    End Sub

    <Test> Public Sub ARelabelledStartItemStillStartsAndStops()
        WriteConfig("FormMain.mnuStartStop", "Go")
        StartMain()
        Assert.That(Main.mnuStartStop.Text, [Is].EqualTo("Go"))

        Click(Main.mnuStartStop)
        Assert.That(Main.mnuStartStop.Text & " " & SoundLoop(), [Is].EqualTo("Stop nocut"))
        Click(Main.mnuStartStop)
        ' Stopping restores the label from the file, not Start, and the empty loop name leaves a
        ' trailing space.
        Assert.That(Main.mnuStartStop.Text & " " & SoundLoop(), [Is].EqualTo("Go "))
    End Sub

    <Test> Public Sub AFileThatIsNotXmlIsWrittenAgainFromTheDefaults()
        ' Text that is not XML; the test expects the defaults to be used and written back as XML,
        ' with Mode 0.
        File.WriteAllText(ConfigFile, "not a settings file")
        StartMain()

        Assert.That(Painted(), [Is].EqualTo(PictureColour("clipmainqvga.jpg")))
        Assert.That(Main.mnuSettings.Text, [Is].EqualTo("Settings"))
        Dim Written As New Xml.XmlDocument
        Written.Load(ConfigFile)
        Assert.That(Written.SelectSingleNode("//add[@key='Mode']/@value").Value, [Is].EqualTo("0"))
    End Sub

    ''' <summary>Out-of-range Mode and Vibrate fall back; a value that does not parse keeps the one in memory.</summary>
    <Test> Public Sub EachKeyIsAppliedOnItsOwn()
        ConfigurationSettings.Mode = 1
        ConfigurationSettings.Vibrate = 2
        ConfigurationSettings.TiltThresholdZ = 3
        ConfigurationSettings.VibratePin = 2
        ' Traced: Mode 5 is out of range and falls back to 0, Vibrate 9 falls back to 1, "abc" and
        ' "1.5" do not parse so 3 and 2 stay, and TiltThresholdX takes 2.
        WriteConfig("Mode", "5", "Vibrate", "9", "TiltThresholdZ", "abc", "VibratePin", "1.5", "TiltThresholdX", "2")

        ConfigurationSettings.LoadConfig(New Form With {.ClientSize = New Size(240, 294)})

        Assert.That({ConfigurationSettings.Mode, ConfigurationSettings.Vibrate, ConfigurationSettings.TiltThresholdZ, ConfigurationSettings.VibratePin, ConfigurationSettings.TiltThresholdX}, [Is].EqualTo({0, 1, 3, 2, 2}))
    End Sub

    ''' <summary>A 240-wide client area takes the QVGA pictures, one larger both ways VGA; any other keeps the last.</summary>
    <TestCase(240, 294, "images\clipmainqvga.jpg")>
    <TestCase(480, 536, "images\clipmainvga.jpg")>
    <TestCase(320, 200, "images\clipmainvga.jpg")>
    Public Sub ThePictureFollowsTheClientSize(ByVal Width As Integer, ByVal Height As Integer, ByVal Picture As String)
        ' The first load sets the VGA names, so the 320 by 200 case, which matches neither size,
        ' shows that the last value is kept rather than a default.
        ConfigurationSettings.LoadConfig(New Form With {.ClientSize = New Size(480, 536)})
        ConfigurationSettings.LoadConfig(New Form With {.ClientSize = New Size(Width, Height)})

        Assert.That(ConfigurationSettings.ClipperImage1, [Is].EqualTo(Picture))
    End Sub

    <Test> Public Sub GetValueKeepsTheLoadedValueOrTheFirstDefault()
        WriteConfig("Greeting", "Hello")
        ConfigurationSettings.LoadConfig(New Form)

        ' The second call's default is ignored: the first call for a missing key stores its
        ' default, so "a" stays.
        Assert.That(ConfigurationSettings.GetValue("Greeting", "Hi"), [Is].EqualTo("Hello"))
        Assert.That(ConfigurationSettings.GetValue("Other", "a"), [Is].EqualTo("a"))
        Assert.That(ConfigurationSettings.GetValue("Other", "b"), [Is].EqualTo("a"))
    End Sub

    <Test> Public Sub SetItemTextPutsALoadedTextOverTheControlsOwn()
        WriteConfig("Owner.Loaded", "From file")
        Dim Owner As New Form With {.Name = "Owner"}
        ConfigurationSettings.LoadConfig(Owner)
        Dim Loaded As New Label With {.Name = "Loaded", .Text = "Own"}
        Dim NotLoaded As New Label With {.Name = "NotLoaded", .Text = "Own"}

        ' The key is the owner's name and the control's name joined by a dot; a key missing from
        ' the file is added with the control's own text.
        ConfigurationSettings.SetItemText(Owner, Loaded)
        ConfigurationSettings.SetItemText(Owner, NotLoaded)

        Assert.That(Loaded.Text & "|" & NotLoaded.Text & "|" & ConfigurationSettings.AppSettings("Owner.NotLoaded"), [Is].EqualTo("From file|Own|Own"))
    End Sub
End Class
