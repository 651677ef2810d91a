Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Shared set-up for the tests: a clean GClippers.config and settings, a G-sensor reading file,
''' the coredll stand-in's stderr (its LED lines) caught in a file, and the program's forms
''' started, driven and closed as the program itself does it.
''' </summary>
Public MustInherit Class Harness
    Protected Shared ReadOnly ProgramDir As String = Path.GetDirectoryName(GetType(FormMain).Assembly.Location)
    Protected Shared ReadOnly ConfigFile As String = Path.Combine(ProgramDir, "GClippers.config")
    Private Shared ReadOnly SensorFile As String = Path.Combine(ProgramDir, "gsensor.txt")
    Private Shared ReadOnly StderrFile As String = Path.Combine(ProgramDir, "stderr.txt")
    Private Shared StderrCaught As Boolean
    Protected Main As FormMain

    <DllImport("libc")> Private Shared Function open(ByVal path As String, ByVal flags As Integer, ByVal mode As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function dup2(ByVal oldfd As Integer, ByVal newfd As Integer) As Integer
    End Function

    <SetUp> Public Sub CleanStart()
        If Not StderrCaught Then
            Application.SetUnhandledExceptionMode(UnhandledExceptionMode.ThrowException)
            dup2(open(StderrFile, &H241, &H1A4), 2) ' O_WRONLY|O_CREAT|O_TRUNC, 0644
            StderrCaught = True
        End If
        ConfigurationSettings.AppSettings = New Specialized.NameValueCollection
        ConfigurationSettings.ResetConfig()
        Environment.SetEnvironmentVariable("GSENSOR_FILE", SensorFile)
        Tilt(-9.8)
    End Sub

    <TearDown> Public Sub CloseForms()
        If Main IsNot Nothing AndAlso Not Main.IsDisposed Then Main.Close()
        Global.GClippers.My.MyProject.Forms.FormMain = Nothing
        Global.GClippers.My.MyProject.Forms.FormSettings = Nothing
        Global.GClippers.My.MyProject.Forms.FormAbout = Nothing
    End Sub

    ''' <summary>Creates and shows the main form as Main does, through its default instance.</summary>
    Protected Sub StartMain()
        Main = Global.GClippers.My.MyProject.Forms.FormMain
        Main.Show()
        Pump(100)
    End Sub

    ''' <summary>Writes GClippers.config by hand, from key and value pairs.</summary>
    Protected Shared Sub WriteConfig(ParamArray ByVal KeysAndValues() As String)
        Dim Adds As New Text.StringBuilder
        For i As Integer = 0 To KeysAndValues.Length - 1 Step 2
            Adds.AppendFormat("<add key=""{0}"" value=""{1}"" />", KeysAndValues(i), KeysAndValues(i + 1))
        Next
        File.WriteAllText(ConfigFile, "<configuration><appSettings>" & Adds.ToString() & "</appSettings></configuration>")
    End Sub

    Protected Shared Sub Tilt(ByVal Z As Double)
        File.WriteAllText(SensorFile, "0 0 " & Z.ToString(Globalization.CultureInfo.InvariantCulture))
    End Sub

    Protected Shared Sub Pump(ByVal Milliseconds As Integer)
        WaitFor(Function() False, Milliseconds)
    End Sub

    ''' <summary>Runs the message loop until the condition holds or the time is up.</summary>
    Protected Shared Function WaitFor(ByVal Condition As Func(Of Boolean), Optional ByVal Milliseconds As Integer = 3000) As Boolean
        Dim Watch As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        Do
            Application.DoEvents()
            If Condition() Then Return True
            Threading.Thread.Sleep(10)
        Loop While Watch.ElapsedMilliseconds < Milliseconds
        Return False
    End Function

    ''' <summary>The LED lines that the coredll stand-in has printed.</summary>
    Protected Shared Function LedLog() As String
        Return String.Join(" ", File.ReadAllLines(StderrFile).Where(Function(l) l.StartsWith("LED ")))
    End Function

    Protected Shared Function Vibrating() As Boolean
        Return LedLog().EndsWith("LED 1 on")
    End Function

    ''' <summary>"cut", "nocut" or "" after the loop that Sounds has started.</summary>
    Protected Shared Function SoundLoop() As String
        If CBool(GetField(GetType(Sounds), "PlayCutLoopNow")) Then Return "cut"
        If CBool(GetField(GetType(Sounds), "PlayNoCutLoopNow")) Then Return "nocut"
        Return ""
    End Function

    Protected Shared Function GetField(ByVal Target As Object, ByVal Name As String) As Object
        Dim Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static
        If TypeOf Target Is Type Then Return CType(Target, Type).GetField(Name, Flags).GetValue(Nothing)
        Return Target.GetType().GetField(Name, Flags).GetValue(Target)
    End Function

    ' Each action is followed by a tenth of a second of the message loop, as a person's pace:
    ' Mono's SoundPlayer frees twice when one sound is started again while it is starting.

    ''' <summary>Raises a control's event the way Windows Forms does, through its On… method.</summary>
    Protected Shared Sub Raise(ByVal Target As Control, ByVal Method As String, ByVal Args As EventArgs)
        GetType(Control).GetMethod(Method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Target, New Object() {Args})
        Pump(100)
    End Sub

    Protected Shared Sub Press(ByVal Target As Control, ByVal Down As Boolean)
        Raise(Target, If(Down, "OnMouseDown", "OnMouseUp"), New MouseEventArgs(MouseButtons.Left, 1, 100, 100, 0))
    End Sub

    Protected Shared Sub Click(ByVal Item As MenuItem)
        Item.PerformClick()
        Pump(100)
    End Sub

    Protected Shared Sub Key(ByVal Target As Control, ByVal Code As Keys)
        Raise(Target, "OnKeyDown", New KeyEventArgs(Code))
    End Sub

    ''' <summary>Runs Action on the form of type T once a modal ShowDialog has shown it.</summary>
    Protected Shared Sub WhenShown(Of T As Form)(ByVal Action As Action(Of T))
        Dim Timer As New Timer With {.Interval = 50}
        AddHandler Timer.Tick, Sub()
                                   Dim Shown As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
                                   If Shown Is Nothing Then Return
                                   Timer.Dispose()
                                   Action(Shown)
                               End Sub
        Timer.Start()
    End Sub

    ''' <summary>The colour at the centre of what the main form last painted.</summary>
    Protected Function Painted() As Color
        Dim Rect As Rectangle = CType(GetField(Main, "Img1Rect"), Rectangle)
        Return CType(GetField(Main, "m_bmpOffscreen"), Bitmap).GetPixel(Rect.X + Rect.Width \ 2, Rect.Y + Rect.Height \ 2)
    End Function

    Protected Shared Function PictureColour(ByVal Name As String) As Color
        Using Picture As New Bitmap(Path.Combine(ProgramDir, "images", Name))
            Return Picture.GetPixel(Picture.Width \ 2, Picture.Height \ 2)
        End Using
    End Function
End Class
