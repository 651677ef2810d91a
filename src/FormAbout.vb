''' <summary>
''' Shows the program name and the version from ConfigurationSettings when the form loads; the close
''' menu item closes the form.
''' </summary>
Public Class FormAbout
    Private Sub FormAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AboutText.Text = "GClippers" & vbCrLf & "Version " & ConfigurationSettings.Version
    End Sub

    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClose.Click
        Me.Close()
    End Sub
End Class
