' Stand-in for the Compact Framework's Microsoft.WindowsCE.Forms.HardwareButton, which ties one
' of the phone's hardware buttons to a control. There are no such buttons here.
Namespace Global.Microsoft.WindowsCE.Forms

    Public Class HardwareButton
        Inherits System.ComponentModel.Component

        Public Property AssociatedControl As Control
    End Class

End Namespace
