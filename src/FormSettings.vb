''' <summary>
''' Settings screen that shows the current mode and vibration choice as on/off images and lets the
''' user change them. Each option control holds its value in Tag. A press copies that Tag into
''' ConfigurationSettings.Vibrate or Mode, gives sound and vibration feedback, then calls
''' DoButtonImages, which redraws every image by comparing each Tag with the stored value. Closing
''' through the menu saves the settings before the form closes.
''' </summary>
Public Class FormSettings
    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClose.Click
        SimulateButtonHaptics()
		' Saving before Close keeps the changes made by the option handlers, since none of them
		' save.
		ConfigurationSettings.Save()
        Me.Close()
    End Sub

    Private Sub FormSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ConfigurationSettings.SetItemText(Me, SettingTextModeTitle)
        ConfigurationSettings.SetItemText(Me, SettingTextModeClippers)
        ConfigurationSettings.SetItemText(Me, SettingTextModeRazor)

        ConfigurationSettings.SetItemText(Me, SettingTextVibrationTitle)
        ConfigurationSettings.SetItemText(Me, SettingTextVibrationOn)
        ConfigurationSettings.SetItemText(Me, SettingTextVibrationOnAction)
        ConfigurationSettings.SetItemText(Me, SettingTextVibrationOff)

        ConfigurationSettings.SetItemText(Me, mnuClose, "mnuClose", False)
        ConfigurationSettings.SetItemText(Me, mnuAbout, "mnuAbout", False)

        ConfigurationSettings.SetItemText(Me, LoadDefaultsButton)

        ' This runs after the texts are set because it overwrites
        ' SettingTextVibrationOnAction.Text, replacing the text assigned above with "On Press" or
        ' "On Tilt".
        DoButtonImages()

    End Sub

    ''' <summary>
    ''' Every press in this form calls this for a switch sound plus a brief vibration.
    ''' </summary>
    Private Shared Sub SimulateButtonHaptics()
        Sounds.PlaySwitch()
		Device.Vibrate(1, 15, 1)
    End Sub

    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        SimulateButtonHaptics()
        My.Forms.FormAbout.ShowDialog()
    End Sub

    ''' <summary>
    ''' Each control shows img_on only when its Tag equals the stored value, so at most one per
    ''' group is lit. If no Tag matches, the whole group shows img_off.
    ''' </summary>
    Public Sub DoButtonImages()
        If VibrateOffPicButton.Tag = ConfigurationSettings.Vibrate Then
            VibrateOffPicButton.Image = My.Resources.img_on
        Else
            VibrateOffPicButton.Image = My.Resources.img_off
        End If

        If VibrateOnTiltPicButton.Tag = ConfigurationSettings.Vibrate Then
            VibrateOnTiltPicButton.Image = My.Resources.img_on
        Else
            VibrateOnTiltPicButton.Image = My.Resources.img_off
        End If

        If VibrateAlwaysPicButton.Tag = ConfigurationSettings.Vibrate Then
            VibrateAlwaysPicButton.Image = My.Resources.img_on
        Else
            VibrateAlwaysPicButton.Image = My.Resources.img_off
        End If

        If ModeClippersButton.Tag = ConfigurationSettings.Mode Then
            ModeClippersButton.Image = My.Resources.img_on
        Else
            ModeClippersButton.Image = My.Resources.img_off

        End If

        ' Shaver mode also relabels the action-based vibration option. It shows "On Press" in
        ' shaver mode and "On Tilt" in any other mode.
        If ModeShaverButton.Tag = ConfigurationSettings.Mode Then
            ModeShaverButton.Image = My.Resources.img_on
            SettingTextVibrationOnAction.Text = "On Press"
        Else
            ModeShaverButton.Image = My.Resources.img_off
            SettingTextVibrationOnAction.Text = "On Tilt"
        End If
    End Sub

    ''' <summary>
    ''' The vibration options respond on MouseDown, while the mode options wait for Click.
    ''' </summary>
    Private Sub VibrateOffPicButton_MouseDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles VibrateOffPicButton.MouseDown
        ConfigurationSettings.Vibrate = VibrateOffPicButton.Tag
        SimulateButtonHaptics()
        DoButtonImages()
    End Sub

    Private Sub VibrateAlwaysPicButton_MouseDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles VibrateAlwaysPicButton.MouseDown
        ConfigurationSettings.Vibrate = VibrateAlwaysPicButton.Tag
        SimulateButtonHaptics()
        DoButtonImages()
    End Sub

    Private Sub VibrateOnTiltPicButton_MouseDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles VibrateOnTiltPicButton.MouseDown
        ConfigurationSettings.Vibrate = VibrateOnTiltPicButton.Tag
        SimulateButtonHaptics()
        DoButtonImages()
    End Sub

    Private Sub ModeClippersButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ModeClippersButton.Click
        ConfigurationSettings.Mode = ModeClippersButton.Tag
        SimulateButtonHaptics()
        DoButtonImages()
    End Sub

    Private Sub ModeShaverButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ModeShaverButton.Click
        ConfigurationSettings.Mode = ModeShaverButton.Tag
        SimulateButtonHaptics()
        DoButtonImages()
    End Sub

    Private Sub LoadDefaultsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadDefaultsButton.Click
        SimulateButtonHaptics()
        ' Redrawing after the reset shows the default choices. The defaults are written only when
        ' the form is closed through the menu.
        ConfigurationSettings.ResetConfig()
        DoButtonImages()
    End Sub
End Class
