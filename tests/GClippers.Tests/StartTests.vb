Imports System.IO

Public Class StartTests
    Inherits Harness

    <Test> Public Sub MainShowsTheClipperPictureInsideTheWindow()
        StartMain()

        ' A first start is expected to write the config file from the defaults and to fit the
        ' picture rectangle inside the client area.
        Assert.That(File.Exists(ConfigFile), "the config file is written from the defaults")
        Dim Rect As Rectangle = CType(GetField(Main, "Img1Rect"), Rectangle)
        Assert.That(Main.ClientRectangle.Contains(Rect), Rect.ToString())
        Assert.That(CType(GetField(Main, "img1"), Image).Width, [Is].EqualTo(240))
        Assert.That(Painted(), [Is].EqualTo(PictureColour("clipmainqvga.jpg")))
        Assert.That(Main.mnuSettings.Text & "|" & Main.mnuMenu.Text, [Is].EqualTo("Settings|Menu"))
        ' Enlarging the window afterwards must keep the 240-wide picture and paint it whole.
        Main.ClientSize = New Size(480, 536)
        Pump(200)
        Assert.That(Painted(), [Is].EqualTo(PictureColour("clipmainqvga.jpg")), "painted whole in a larger window")
        ' Each sound player must load its file without throwing.
        For Each Player As String In {"SoundPlayerCut", "SoundPlayerNoCut", "MyClickSound"}
            Assert.DoesNotThrow(AddressOf CType(GetField(GetType(Sounds), Player), Media.SoundPlayer).Load, Player)
        Next
    End Sub
End Class
