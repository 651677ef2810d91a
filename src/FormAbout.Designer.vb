<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormAbout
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuClose = New System.Windows.Forms.MenuItem
        Me.AboutText = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'mainMenu1
        '
        Me.mainMenu1.MenuItems.Add(Me.mnuClose)
        '
        'mnuClose
        '
        Me.mnuClose.Text = "Close"
        '
        'AboutText
        '
        Me.AboutText.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular)
        Me.AboutText.Location = New System.Drawing.Point(12, 29)
        Me.AboutText.Name = "AboutText"
        Me.AboutText.Size = New System.Drawing.Size(216, 60)
        '
        'FormAbout
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.Controls.Add(Me.AboutText)
        Me.Menu = Me.mainMenu1
        Me.Name = "FormAbout"
        Me.Text = "About GClippers"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents mnuClose As System.Windows.Forms.MenuItem
    Friend WithEvents AboutText As System.Windows.Forms.Label
End Class
