' Holds the program's settings in shared fields and persists them as an appSettings XML file named
' after the assembly and placed beside it. LoadConfig runs first: it records the main form,
' classifies the screen from its client size, and creates AppSettings. It then fills both the
' collection and the typed properties from the file, writing a default file first if none exists.
' The image getters pick a VGA or QVGA path by that screen class, while SetItemText and GetValue
' keep control texts and other strings in AppSettings. Save writes the typed properties plus every
' dotted key back out, and ResetConfig deletes the file and restores the defaults.
Imports System.IO
Imports System.Reflection
Imports System.Collections.Specialized

Public Class ConfigurationSettings
    ''' <summary>
    ''' Raw key/value pairs read from the file, plus control texts; Nothing until LoadConfig creates
    ''' it, so Save, ResetConfig, GetValue and SetItemText expect a load to have happened.
    ''' NameValueCollection matches keys without regard to case.
    ''' </summary>
    Public Shared AppSettings As NameValueCollection

    ''' <summary>
    ''' Screen class, either "VGA", "QVGA" or Nothing; set only by LoadConfig and read only by the
    ''' image getters.
    ''' </summary>
    Private Shared Resolution As String
    ''' <summary>
    ''' Form given to the last LoadConfig call, reused by the parameterless overload.
    ''' </summary>
    Private Shared mMainForm As Windows.Forms.Form

    Public Enum Modes
        Clipper = 0
        Shaver = 1
    End Enum

    Public Enum Vibrates
        Disabled = 0
        Follow = 1
        Inverse = 2
    End Enum


    Private Shared mMode As Integer = Modes.Clipper
    Public Shared Property Mode() As Integer
        Get
            Return mMode
        End Get
        Set(ByVal value As Integer)
            ' Any number outside the enum, such as 3 or -1, is stored as Clipper.
            If value < Modes.Clipper Or value > Modes.Shaver Then
                value = Modes.Clipper
            End If
            mMode = value
        End Set
    End Property

    ''' <summary>
    ''' The sound paths are stored exactly as given; nothing here checks that the files exist.
    ''' </summary>
    Private Shared mSoundCut As String = "audio\cutloop.wav"
    Public Shared Property SoundCut() As String
        Get
            Return mSoundCut
        End Get
        Set(ByVal value As String)
            mSoundCut = value
        End Set
    End Property

    Private Shared mSoundNoCut As String = "audio\nocutloop.wav"
    Public Shared Property SoundNoCut() As String
        Get
            Return mSoundNoCut
        End Get
        Set(ByVal value As String)
            mSoundNoCut = value
        End Set
    End Property

    Private Shared mSoundSwitch As String = "audio\Switch.wav"
    Public Shared Property SoundSwitch() As String
        Get
            Return mSoundSwitch
        End Get
        Set(ByVal value As String)
            mSoundSwitch = value
        End Set
    End Property

    ''' <summary>
    ''' No range is enforced on the thresholds; LoadConfig converts the file text to Single and
    ''' skips entries that fail to convert.
    ''' </summary>
    Private Shared mTiltThresholdX As Single = 1
    Public Shared Property TiltThresholdX() As Single
        Get
            Return mTiltThresholdX
        End Get
        Set(ByVal value As Single)
            mTiltThresholdX = value
        End Set
    End Property

    Private Shared mTiltThresholdY As Single = 1
    Public Shared Property TiltThresholdY() As Single
        Get
            Return mTiltThresholdY
        End Get
        Set(ByVal value As Single)
            mTiltThresholdY = value
        End Set
    End Property

    Private Shared mTiltThresholdZ As Single = 1
    Public Shared Property TiltThresholdZ() As Single
        Get
            Return mTiltThresholdZ
        End Get
        Set(ByVal value As Single)
            mTiltThresholdZ = value
        End Set
    End Property
    ''' <summary>
    ''' Each image has three paths: the m field written by the property setter, and the VGA and QVGA
    ''' variants chosen by the getter.
    ''' </summary>
    Public Shared mShaverImage1 As String = "images\razorqvga.jpg"
    Public Shared ShaverImage1VGA As String = "images\razorvga.jpg"
    Public Shared ShaverImage1QVGA As String = "images\razorqvga.jpg"

    Public Shared Property ShaverImage1() As String
        Get

            ' The setter writes only mShaverImage1, and the getter returns it only while
            ' Resolution is neither "VGA" nor "QVGA". So after a load on a 240-wide form, a value
            ' set here is not seen until ShaverImage1QVGA changes.
            If Resolution = "VGA" Then

                Return ShaverImage1VGA
            End If

            If Resolution = "QVGA" Then

                Return ShaverImage1QVGA
            End If
            Return mShaverImage1

        End Get
        Set(ByVal value As String)
            mShaverImage1 = value
        End Set
    End Property

    Public Shared mClipperImage1 As String = "images\clipmainqvga.jpg"
    Public Shared ClipperImage1VGA As String = "images\clipmainvga.jpg"
    Public Shared ClipperImage1QVGA As String = "images\clipmainqvga.jpg"

    Public Shared Property ClipperImage1() As String
        Get

            ' Same selection as ShaverImage1: the VGA field, then the QVGA field, then the value
            ' written by the setter.
            If Resolution = "VGA" Then

                Return ClipperImage1VGA
            End If

            If Resolution = "QVGA" Then

                Return ClipperImage1QVGA
            End If
            Return mClipperImage1

        End Get
        Set(ByVal value As String)
            mClipperImage1 = value
        End Set
    End Property

    Private Shared mClipperImage2 As String = "images\clipmoveqvga.jpg"
    Public Shared ClipperImage2VGA As String = "images\clipmovevga.jpg"
    Public Shared ClipperImage2QVGA As String = "images\clipmoveqvga.jpg"

    Public Shared Property ClipperImage2() As String
        Get

            If Resolution = "VGA" Then

                Return ClipperImage2VGA
            End If

            If Resolution = "QVGA" Then

                Return ClipperImage2QVGA
            End If
            Return mClipperImage2

        End Get
        Set(ByVal value As String)
            mClipperImage2 = value
        End Set
    End Property

    ''' <summary>
    ''' No range check; any integer, including the one read with Integer.Parse in LoadConfig, is
    ''' kept.
    ''' </summary>
    Private Shared mVibratePin As Integer = 1
    Public Shared Property VibratePin() As Integer
        Get
            Return mVibratePin
        End Get
        Set(ByVal value As Integer)
            mVibratePin = value
        End Set
    End Property

    Private Shared mVibrate As Integer = Vibrates.Follow
    Public Shared Property Vibrate() As Integer
        Get
            Return mVibrate
        End Get
        Set(ByVal value As Integer)
            ' Values outside 0..2 fall back to Follow.
            If value < Vibrates.Disabled Or value > Vibrates.Inverse Then
                value = Vibrates.Follow
            End If
            mVibrate = value
        End Set
    End Property

    Private Shared mVersion As String = "1.2"
    Public Shared Property Version() As String
        Get
            Return mVersion
        End Get
        Set(ByVal value As String)
            mVersion = value
        End Set
    End Property

    ''' <summary>
    ''' Writes to the path from GetConfigFile, the same file LoadConfig reads.
    ''' </summary>
    Public Shared Sub Save()
        Save(GetConfigFile)
    End Sub

    ''' <summary>
    ''' Replaces the whole file. Errors are shown in a message box and not rethrown, so the caller
    ''' gets no sign that the write failed.
    ''' </summary>
    Public Shared Sub Save(ByVal ConfigFile As String)
        Dim configxml As String

        Try
            Dim sw As StreamWriter = File.CreateText(ConfigFile)
            ' ClipperImage1, ClipperImage2 and ShaverImage1 are written through their getters, so
            ' the plain keys hold the resolution-specific path. Values are escaped for XML. Key case
            ' does not matter on reload because LoadConfig compares Key.ToLower.
            configxml = "<?xml version=""1.0"" encoding=""utf-8"" ?>" & _
                "<configuration>" & _
                "   <appSettings>" & _
                "       <add key=""Version"" value=""" & Security.SecurityElement.Escape(Version) & """ />" & _
                "       <add key=""VibratePin"" value=""" & VibratePin & """ />" & _
                "       <add key=""Vibrate"" value=""" & Vibrate & """ />" & _
                "       <add key=""Mode"" value=""" & Mode & """ />" & _
                "       <add key=""SoundCut"" value=""" & Security.SecurityElement.Escape(SoundCut) & """ />" & _
                "       <add key=""SoundNoCut"" value=""" & Security.SecurityElement.Escape(SoundNoCut) & """ />" & _
                "       <add key=""soundSwitch"" value=""" & Security.SecurityElement.Escape(SoundSwitch) & """ />" & _
                "       <add key=""TiltThresholdX"" value=""" & TiltThresholdX & """ />" & _
                "       <add key=""TiltThresholdY"" value=""" & TiltThresholdY & """ />" & _
                "       <add key=""TiltThresholdZ"" value=""" & TiltThresholdZ & """ />" & _
                "       <add key=""ClipperImage1"" value=""" & Security.SecurityElement.Escape(ClipperImage1) & """ />" & _
                "       <add key=""ClipperImage2"" value=""" & Security.SecurityElement.Escape(ClipperImage2) & """ />" & _
                "       <add key=""ClipperImage1qvga"" value=""" & Security.SecurityElement.Escape(ClipperImage1QVGA) & """ />" & _
                "       <add key=""ClipperImage2qvga"" value=""" & Security.SecurityElement.Escape(ClipperImage2QVGA) & """ />" & _
                "       <add key=""ClipperImage1vga"" value=""" & Security.SecurityElement.Escape(ClipperImage1VGA) & """ />" & _
                "       <add key=""ClipperImage2vga"" value=""" & Security.SecurityElement.Escape(ClipperImage2VGA) & """ />" & _
                "       <add key=""ShaverImage1"" value=""" & Security.SecurityElement.Escape(ShaverImage1) & """ />" & _
                "       <add key=""ShaverImage1qvga"" value=""" & Security.SecurityElement.Escape(ShaverImage1QVGA) & """ />" & _
                "       <add key=""ShaverImage1vga"" value=""" & Security.SecurityElement.Escape(ShaverImage1VGA) & """ />"
            ' Stored control texts, under their FormName.ItemName keys, are written as well.
            For Each Key As String In AppSettings.AllKeys
                ' Only dotted keys are copied, so the fixed keys loaded into AppSettings are not
                ' written twice. Undotted keys added through GetValue are not saved.
                If Key.Contains(".") Then configxml &= "       <add key=""" & Security.SecurityElement.Escape(Key) & """ value=""" & Security.SecurityElement.Escape(AppSettings(Key)) & """ />"
            Next
            configxml &= "   </appSettings>" & _
                "</configuration>"

            sw.Write(configxml)
            sw.Close()
        Catch ex As Exception
            MsgBox("Error saving config file: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The assembly name plus ".config" in the assembly's own folder; for an assembly App in
    ''' \Programs\App this gives \Programs\App\App.config.
    ''' </summary>
    Private Shared Function GetConfigFile() As String
        Dim ExecutableName As String = Assembly.GetExecutingAssembly.GetName.Name
        Dim ExecutableDir As String = Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location)
        Dim ConfigFile As String = Path.Combine(ExecutableDir, ExecutableName & ".config")
        Return ConfigFile
    End Function

    ''' <summary>
    ''' Version and Resolution are left unchanged, and no new file is written here; the next
    ''' LoadConfig finds no file and writes one from these defaults.
    ''' </summary>
    Public Shared Sub ResetConfig()

        Try

            ' A file that cannot be deleted does not stop the resets that follow.
            Try
                If (File.Exists(GetConfigFile)) Then
                    File.Delete(GetConfigFile)
                End If
            Catch
            End Try
            ' Clearing also drops stored control texts, so the next SetItemText call records each
            ' control's current text again.
            AppSettings.Clear()
            mShaverImage1 = "images\razorqvga.jpg"
            ShaverImage1VGA = "images\razorvga.jpg"
            ShaverImage1QVGA = "images\razorqvga.jpg"
            mClipperImage1 = "images\clipmainqvga.jpg"
            ClipperImage1VGA = "images\clipmainvga.jpg"
            ClipperImage1QVGA = "images\clipmainqvga.jpg"
            mClipperImage2 = "images\clipmoveqvga.jpg"
            ClipperImage2VGA = "images\clipmovevga.jpg"
            ClipperImage2QVGA = "images\clipmoveqvga.jpg"

            mSoundSwitch = "audio\Switch.wav"
            mSoundNoCut = "audio\nocutloop.wav"
            mSoundCut = "audio\cutloop.wav"

            mMode = Modes.Clipper

            mVibrate = Vibrates.Follow
            mVibratePin = 1

            mTiltThresholdX = 1
            mTiltThresholdY = 1
            mTiltThresholdZ = 1
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Reloads against the form from the previous load, and throws if no load has happened yet.
    ''' </summary>
    Private Shared Sub LoadConfig()

        If mMainForm Is Nothing Then
            Throw New InvalidOperationException
        End If
        LoadConfig(mMainForm)

    End Sub

    ''' <summary>
    ''' Loading also sets Resolution and replaces AppSettings, so it must run before the image
    ''' getters or the text helpers are relied on.
    ''' </summary>
    Public Shared Sub LoadConfig(ByVal MainForm As Windows.Forms.Form)
        Dim ConfigFile As String = GetConfigFile()
        Dim ConfigChanged As Boolean

        Dim NodeList As System.Xml.XmlNodeList
        Dim Doc As System.Xml.XmlDocument
        Dim NodeIndex As System.Xml.XmlNode
        Dim NodeChildIndex As System.Xml.XmlNode


        Dim Key As String, Value As String
        Try
            mMainForm = MainForm

            ' Screen class comes from the client size, since a desktop window's frame adds to the
            ' form size. 240 wide gives QVGA and 480x640 gives VGA.
            ' Landscape 320x240 matches neither test, so Resolution keeps its previous value, or
            ' Nothing, and the image getters fall back to the m fields.
            If (MainForm.ClientSize.Width = 240 Or MainForm.ClientSize.Height = 320) Then
                Resolution = "QVGA"
            End If

            If (MainForm.ClientSize.Width > 240 And MainForm.ClientSize.Height > 320) Then
                Resolution = "VGA"
            End If

            ' Each load starts a fresh collection, even when the file cannot be read. Entries added
            ' by GetValue or SetItemText since the last load are dropped.
            AppSettings = New NameValueCollection

            ' A missing file is first written with the current values, including
            ' resolution-specific image paths, then read back like any other file.
            If (Not File.Exists(ConfigFile)) Then
                Save(ConfigFile)
            End If

            Doc = New System.Xml.XmlDocument()
            ' With no resolver, external references in the document, such as a DTD, are not
            ' fetched during Load.
            Doc.XmlResolver = Nothing
            Doc.Load(ConfigFile)
            ' Every appSettings element is read in document order, so a later entry for the same
            ' key sets the typed property last.
            NodeList = Doc.GetElementsByTagName("appSettings")

            ConfigChanged = True

            For Each NodeIndex In NodeList
                For Each NodeChildIndex In NodeIndex.ChildNodes

                    ' Comments are skipped. Every element child of appSettings must have both key
                    ' and value attributes. Otherwise the failure reaches the outer Catch, which
                    ' writes the file again from the values in memory.
                    If NodeChildIndex.NodeType <> System.Xml.XmlNodeType.Element Then Continue For
                    Key = NodeChildIndex.Attributes("key").Value
                    Value = NodeChildIndex.Attributes("value").Value
                    ' Adding a key that is already present appends to it, and the collection then
                    ' returns both values joined by a comma.
                    AppSettings.Add(Key, Value)

                    ' A value that fails to convert, such as "abc" for TiltThresholdX, leaves that
                    ' property unchanged while its raw text stays in AppSettings. Keys not listed
                    ' below, such as Main.mnuExit, go only into the collection.
                    Try
                        Select Case Key.ToLower
                            Case "soundcut"
                                SoundCut = Value
                            Case "soundnocut"
                                SoundNoCut = Value
                            Case "soundswitch"
                                SoundSwitch = Value
                            Case "tiltthresholdx"
                                TiltThresholdX = Value
                            Case "tiltthresholdy"
                                TiltThresholdY = Value
                            Case "tiltthresholdz"
                                TiltThresholdZ = Value
                            Case "clipperimage1"
                                ' The plain clipper keys set the m fields directly; shaverimage1
                                ' goes through its setter, which writes the same kind of field.
                                mClipperImage1 = Value

                            Case "clipperimage2"
                                mClipperImage2 = Value

                            Case "clipperimage1qvga"
                                ClipperImage1QVGA = Value

                            Case "clipperimage2qvga"
                                ClipperImage2QVGA = Value

                            Case "clipperimage1vga"
                                ClipperImage1VGA = Value

                            Case "clipperimage2vga"
                                ClipperImage2VGA = Value

                            Case "shaverimage1"
                                ShaverImage1 = Value
                            Case "shaverimage1vga"
                                ShaverImage1VGA = Value
                            Case "shaverimage1qvga"
                                ShaverImage1QVGA = Value
                            Case "vibratepin"
                                ' Parsed strictly, so "2.5" throws and is skipped. The other
                                ' numeric keys rely on implicit conversion.
                                VibratePin = Integer.Parse(Value)
                            Case "vibrate"
                                ' Converted, then range-checked by the setter; "5" becomes Follow.
                                Vibrate = Value
                            Case "mode"
                                ' Converted, then range-checked by the setter; "7" becomes
                                ' Clipper.
                                Mode = Value
                            Case "version"
                                If Version = Value Then
                                    ConfigChanged = False
                                End If
                                Version = Value

                        End Select
                    Catch
                    End Try

                Next
            Next
        Catch ex As Exception
            ' The file is deleted and written again from the values in memory. Settings applied
            ' before the failure stay in effect.
            Try
                If (File.Exists(ConfigFile)) Then
                    File.Delete(ConfigFile)
                End If
            Catch
            End Try
            ' Save has its own Catch, so a failure at this point shows a message box instead of
            ' leaving LoadConfig.
            Save(ConfigFile)

        End Try

    End Sub

    ''' <summary>
    ''' The default is stored in memory only. Save writes it only under a FormName.ItemName key.
    ''' </summary>
    Public Shared Function GetValue(ByVal Key As String, ByVal [Default] As String) As String
        ' The indexer returns Nothing for an absent key, so GetValue("Title", "Clip") stores and
        ' returns "Clip" once. Later calls return the stored text, even if they pass another
        ' default.
        If AppSettings(Key) Is Nothing Then
            AppSettings(Key) = [Default]
        End If
        Return AppSettings(Key)

    End Function

    ''' <summary>
    ''' Keyed as FormName.MenuItemName, which puts the entry among the dotted keys that Save writes.
    ''' </summary>
    Public Shared Sub SetItemText(ByVal OwnerForm As Windows.Forms.Form, ByRef Item As Windows.Forms.MenuItem, ByVal MenuItemName As String, Optional ByVal AltText As Boolean = False)

        Dim KeyName As String = OwnerForm.Name & "." & MenuItemName
        ' For form Main and item mnuExit this gives "Main.mnuExitAlt", kept apart from the
        ' "Main.mnuExit" text.
        If AltText Then KeyName = KeyName & "Alt"
        ' With no stored entry the control's current text is recorded; otherwise the stored text,
        ' usually loaded from the file, replaces the control's text.
        If AppSettings(KeyName) Is Nothing Then
            AppSettings(KeyName) = Item.Text
        Else
            Item.Text = AppSettings(KeyName)
        End If

    End Sub

    ''' <summary>
    ''' Same scheme, but keyed by the label's own Name, so two labels with one Name on one form
    ''' share an entry.
    ''' </summary>
    Public Shared Sub SetItemText(ByVal OwnerForm As Windows.Forms.Form, ByRef Item As Windows.Forms.Label)

        Dim KeyName As String = OwnerForm.Name & "." & Item.Name
        If AppSettings(KeyName) Is Nothing Then
            AppSettings(KeyName) = Item.Text
        Else
            Item.Text = AppSettings(KeyName)
        End If

    End Sub

    ''' <summary>
    ''' Same scheme for a text box: its current text is saved on first use, and replaced by the
    ''' stored text after that.
    ''' </summary>
    Public Shared Sub SetItemText(ByVal OwnerForm As Windows.Forms.Form, ByRef Item As Windows.Forms.TextBox)

        Dim KeyName As String = OwnerForm.Name & "." & Item.Name
        If AppSettings(KeyName) Is Nothing Then
            AppSettings(KeyName) = Item.Text
        Else
            Item.Text = AppSettings(KeyName)
        End If

    End Sub

End Class
