Imports System.Runtime.InteropServices

''' <summary>
''' Switches the phone's notification LEDs through the NLED driver. The vibrator is one of them,
''' at Device.VibratePin.
''' </summary>
Public Class LED

    Public Enum LEDStatus
        OFF = 0
        [ON] = 1
    End Enum

    ' NLedSetDevice's device id for an NLED_SETTINGS_INFO.
    Private Const NLED_SETTINGS_INFO_ID As Integer = 2

    Private Structure NLED_SETTINGS_INFO
        Public LedNum As Integer
        Public OffOnBlink As Integer
        Public TotalCycleTime As Integer
        Public OnTime As Integer
        Public OffTime As Integer
        Public MetaCycleOn As Integer
        Public MetaCycleOff As Integer
    End Structure

    <DllImport("coredll")> Private Shared Function _
        NLedSetDevice(ByVal nDeviceId As Integer, ByRef pInput As NLED_SETTINGS_INFO) As Boolean
    End Function

    Public Sub SetLedStatus(ByVal LedNum As Integer, ByVal Status As LEDStatus)
        Dim Info As New NLED_SETTINGS_INFO
        Info.LedNum = LedNum
        Info.OffOnBlink = Status
        NLedSetDevice(NLED_SETTINGS_INFO_ID, Info)
    End Sub

End Class
