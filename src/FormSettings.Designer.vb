<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Private mainMenu1 As System.Windows.Forms.MainMenu

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSettings))
        Me.mainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuClose = New System.Windows.Forms.MenuItem
        Me.mnuAbout = New System.Windows.Forms.MenuItem
        Me.SettingTextVibrationOff = New System.Windows.Forms.Label
        Me.ImageList1 = New System.Windows.Forms.ImageList
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.VibrateOffPicButton = New System.Windows.Forms.PictureBox
        Me.SettingTextVibrationOnAction = New System.Windows.Forms.Label
        Me.SettingTextVibrationOn = New System.Windows.Forms.Label
        Me.VibrateOnTiltPicButton = New System.Windows.Forms.PictureBox
        Me.VibrateAlwaysPicButton = New System.Windows.Forms.PictureBox
        Me.SettingTextVibrationTitle = New System.Windows.Forms.Label
        Me.SettingTextModeTitle = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.ModeClippersButton = New System.Windows.Forms.PictureBox
        Me.SettingTextModeRazor = New System.Windows.Forms.Label
        Me.SettingTextModeClippers = New System.Windows.Forms.Label
        Me.ModeShaverButton = New System.Windows.Forms.PictureBox
        Me.LoadDefaultsButton = New System.Windows.Forms.LinkLabel
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'mainMenu1
        '
        Me.mainMenu1.MenuItems.Add(Me.mnuClose)
        Me.mainMenu1.MenuItems.Add(Me.mnuAbout)
        '
        'mnuClose
        '
        Me.mnuClose.Text = "Close"
        '
        'mnuAbout
        '
        Me.mnuAbout.Text = "About"
        '
        'SettingTextVibrationOff
        '
        Me.SettingTextVibrationOff.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular)
        Me.SettingTextVibrationOff.Location = New System.Drawing.Point(3, 7)
        Me.SettingTextVibrationOff.Name = "SettingTextVibrationOff"
        Me.SettingTextVibrationOff.Size = New System.Drawing.Size(89, 20)
        Me.SettingTextVibrationOff.Text = "Always Off"
        '
        'ImageList1
        '
        Me.ImageList1.Images.Clear()
        Me.ImageList1.Images.Add(CType(resources.GetObject("resource"), System.Drawing.Image))
        Me.ImageList1.Images.Add(CType(resources.GetObject("resource1"), System.Drawing.Image))
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.VibrateOffPicButton)
        Me.Panel1.Controls.Add(Me.SettingTextVibrationOnAction)
        Me.Panel1.Controls.Add(Me.SettingTextVibrationOn)
        Me.Panel1.Controls.Add(Me.SettingTextVibrationOff)
        Me.Panel1.Controls.Add(Me.VibrateOnTiltPicButton)
        Me.Panel1.Controls.Add(Me.VibrateAlwaysPicButton)
        Me.Panel1.Location = New System.Drawing.Point(12, 29)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(216, 103)
        '
        'VibrateOffPicButton
        '
        Me.VibrateOffPicButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.VibrateOffPicButton.Location = New System.Drawing.Point(179, 3)
        Me.VibrateOffPicButton.Name = "VibrateOffPicButton"
        Me.VibrateOffPicButton.Size = New System.Drawing.Size(28, 28)
        Me.VibrateOffPicButton.Tag = "0"
        '
        'SettingTextVibrationOnAction
        '
        Me.SettingTextVibrationOnAction.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular)
        Me.SettingTextVibrationOnAction.Location = New System.Drawing.Point(3, 41)
        Me.SettingTextVibrationOnAction.Name = "SettingTextVibrationOnAction"
        Me.SettingTextVibrationOnAction.Size = New System.Drawing.Size(89, 20)
        Me.SettingTextVibrationOnAction.Text = "On Tilt"
        '
        'SettingTextVibrationOn
        '
        Me.SettingTextVibrationOn.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular)
        Me.SettingTextVibrationOn.Location = New System.Drawing.Point(3, 75)
        Me.SettingTextVibrationOn.Name = "SettingTextVibrationOn"
        Me.SettingTextVibrationOn.Size = New System.Drawing.Size(89, 20)
        Me.SettingTextVibrationOn.Text = "Always On"
        '
        'VibrateOnTiltPicButton
        '
        Me.VibrateOnTiltPicButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.VibrateOnTiltPicButton.Location = New System.Drawing.Point(179, 37)
        Me.VibrateOnTiltPicButton.Name = "VibrateOnTiltPicButton"
        Me.VibrateOnTiltPicButton.Size = New System.Drawing.Size(28, 28)
        Me.VibrateOnTiltPicButton.Tag = "2"
        '
        'VibrateAlwaysPicButton
        '
        Me.VibrateAlwaysPicButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.VibrateAlwaysPicButton.Location = New System.Drawing.Point(179, 71)
        Me.VibrateAlwaysPicButton.Name = "VibrateAlwaysPicButton"
        Me.VibrateAlwaysPicButton.Size = New System.Drawing.Size(28, 28)
        Me.VibrateAlwaysPicButton.Tag = "1"
        '
        'SettingTextVibrationTitle
        '
        Me.SettingTextVibrationTitle.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Underline)
        Me.SettingTextVibrationTitle.Location = New System.Drawing.Point(3, 6)
        Me.SettingTextVibrationTitle.Name = "SettingTextVibrationTitle"
        Me.SettingTextVibrationTitle.Size = New System.Drawing.Size(188, 20)
        Me.SettingTextVibrationTitle.Text = "Vibration"
        '
        'SettingTextModeTitle
        '
        Me.SettingTextModeTitle.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Underline)
        Me.SettingTextModeTitle.Location = New System.Drawing.Point(3, 135)
        Me.SettingTextModeTitle.Name = "SettingTextModeTitle"
        Me.SettingTextModeTitle.Size = New System.Drawing.Size(188, 20)
        Me.SettingTextModeTitle.Text = "Mode"
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.Controls.Add(Me.ModeClippersButton)
        Me.Panel2.Controls.Add(Me.SettingTextModeRazor)
        Me.Panel2.Controls.Add(Me.SettingTextModeClippers)
        Me.Panel2.Controls.Add(Me.ModeShaverButton)
        Me.Panel2.Location = New System.Drawing.Point(12, 158)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(216, 69)
        '
        'ModeClippersButton
        '
        Me.ModeClippersButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ModeClippersButton.Location = New System.Drawing.Point(179, 3)
        Me.ModeClippersButton.Name = "ModeClippersButton"
        Me.ModeClippersButton.Size = New System.Drawing.Size(28, 28)
        Me.ModeClippersButton.Tag = "0"
        '
        'SettingTextModeRazor
        '
        Me.SettingTextModeRazor.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular)
        Me.SettingTextModeRazor.Location = New System.Drawing.Point(3, 41)
        Me.SettingTextModeRazor.Name = "SettingTextModeRazor"
        Me.SettingTextModeRazor.Size = New System.Drawing.Size(103, 20)
        Me.SettingTextModeRazor.Text = "Electric Razor"
        '
        'SettingTextModeClippers
        '
        Me.SettingTextModeClippers.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular)
        Me.SettingTextModeClippers.Location = New System.Drawing.Point(3, 7)
        Me.SettingTextModeClippers.Name = "SettingTextModeClippers"
        Me.SettingTextModeClippers.Size = New System.Drawing.Size(103, 20)
        Me.SettingTextModeClippers.Text = "Clippers"
        '
        'ModeShaverButton
        '
        Me.ModeShaverButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ModeShaverButton.Location = New System.Drawing.Point(179, 37)
        Me.ModeShaverButton.Name = "ModeShaverButton"
        Me.ModeShaverButton.Size = New System.Drawing.Size(28, 28)
        Me.ModeShaverButton.Tag = "1"
        '
        'LoadDefaultsButton
        '
        Me.LoadDefaultsButton.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Underline)
        Me.LoadDefaultsButton.Location = New System.Drawing.Point(3, 232)
        Me.LoadDefaultsButton.Name = "LoadDefaultsButton"
        Me.LoadDefaultsButton.Size = New System.Drawing.Size(188, 20)
        Me.LoadDefaultsButton.TabIndex = 4
        Me.LoadDefaultsButton.Text = "Load Default Settings"
        '
        'FormSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.Controls.Add(Me.LoadDefaultsButton)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.SettingTextModeTitle)
        Me.Controls.Add(Me.SettingTextVibrationTitle)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.mainMenu1
        Me.Name = "FormSettings"
        Me.Text = "GClippers Settings"
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents mnuClose As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAbout As System.Windows.Forms.MenuItem
    Friend WithEvents SettingTextVibrationOff As System.Windows.Forms.Label
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents VibrateOffPicButton As System.Windows.Forms.PictureBox
    Friend WithEvents SettingTextVibrationOnAction As System.Windows.Forms.Label
    Friend WithEvents SettingTextVibrationOn As System.Windows.Forms.Label
    Friend WithEvents VibrateOnTiltPicButton As System.Windows.Forms.PictureBox
    Friend WithEvents VibrateAlwaysPicButton As System.Windows.Forms.PictureBox
    Friend WithEvents SettingTextVibrationTitle As System.Windows.Forms.Label
    Friend WithEvents SettingTextModeTitle As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents ModeClippersButton As System.Windows.Forms.PictureBox
    Friend WithEvents SettingTextModeRazor As System.Windows.Forms.Label
    Friend WithEvents SettingTextModeClippers As System.Windows.Forms.Label
    Friend WithEvents ModeShaverButton As System.Windows.Forms.PictureBox
    Friend WithEvents LoadDefaultsButton As System.Windows.Forms.LinkLabel
End Class
