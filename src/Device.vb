' Drives vibration and backlight on a Windows CE device through coredll and aygshell calls.
' Vibration switches the output numbered VibratePin through LED.SetLedStatus, after raising
' "LED1:" to at least D1. Timed vibration is a one-shot System.Threading.Timer that OnTimedEvent
' re-arms itself, with the count, phase and durations kept in shared fields, so only one sequence
' runs at a time. Setting either backlight property to True releases both handles before
' requesting its own state, so at most one requirement is held.
Imports System.Runtime.InteropServices
Imports System.Threading

Public Class Device


    ''' <summary>
    ''' Turns vibration on with no timer, so it stays on until VibrateOff is called.
    ''' </summary>
    Friend Shared Sub VibrateOn()
        Dim ledStat As DevicePowerState
        GetDevicePower("LED1:", POWER_NAME, ledStat)
        ' DevicePowerState values grow as power drops (D0 full, D4 lowest), so a reading of D2 or
        ' above is raised to D1, while Unspecified (-1) is left alone.
        If ledStat > DevicePowerState.D1 Then
            SetDevicePower("LED1:", POWER_NAME, DevicePowerState.D1)
        End If
        Dim myLED As New LED
        myLED.SetLedStatus(VibratePin, LED.LEDStatus.ON)


    End Sub
    Friend Shared Sub VibrateOff()
        Dim myLED As New LED
        myLED.SetLedStatus(VibratePin, LED.LEDStatus.OFF)
    End Sub
    ''' <summary>
    ''' Handles returned by SetPowerRequirement, where IntPtr.Zero means no requirement is held; the
    ''' getters report True exactly when their handle is nonzero.
    ''' </summary>
    Private Shared handleBacklightFull As IntPtr = IntPtr.Zero
    Private Shared handleBacklightLow As IntPtr = IntPtr.Zero

    Public Shared Property BacklightFullPower() As Boolean
        Get
            Return Not IntPtr.Zero.Equals(handleBacklightFull)
        End Get
        Set(ByVal Value As Boolean)
            ' Both handles are released first, so an earlier full or low request never stays
            ' active beside the new one.
            If Value = True Then
                If (handleBacklightFull <> IntPtr.Zero) Then
                    ReleasePowerRequirement(handleBacklightFull)
                    handleBacklightFull = IntPtr.Zero
                End If
                If (handleBacklightLow <> IntPtr.Zero) Then
                    ReleasePowerRequirement(handleBacklightLow)
                    handleBacklightLow = IntPtr.Zero
                End If

                If (handleBacklightFull = IntPtr.Zero) Then
                    ' D0 asks the power manager to keep "BKL1:" at full power until this handle is
                    ' released.
                    handleBacklightFull = SetPowerRequirement("BKL1:", DevicePowerState.D0, POWER_NAME, IntPtr.Zero, 0)
                End If
            ElseIf (Value = False) And (handleBacklightFull <> IntPtr.Zero) Then
                Try
                    ' The handle is cleared only on a zero return; on any other result it stays
                    ' set and the getter still reports True.
                    If (ReleasePowerRequirement(handleBacklightFull) = ERROR_SUCCESS) Then
                        handleBacklightFull = IntPtr.Zero
                    End If
                Catch
                    ' object may be already released (or released by somebody else...)
                End Try
            End If
        End Set
    End Property
    Public Shared Property BacklightLowPower() As Boolean
        Get
            Return Not IntPtr.Zero.Equals(handleBacklightLow)
        End Get
        Set(ByVal Value As Boolean)
            If Value = True Then
                If (handleBacklightFull <> IntPtr.Zero) Then
                    ReleasePowerRequirement(handleBacklightFull)
                    handleBacklightFull = IntPtr.Zero
                End If
                If (handleBacklightLow <> IntPtr.Zero) Then
                    ReleasePowerRequirement(handleBacklightLow)
                    handleBacklightLow = IntPtr.Zero
                End If

                If (handleBacklightLow = IntPtr.Zero) Then
                    handleBacklightLow = SetPowerRequirement("BKL1:", DevicePowerState.D2, POWER_NAME, IntPtr.Zero, 0)
                End If
            ElseIf (Value = False) And (handleBacklightLow <> IntPtr.Zero) Then
                Try
                    If (ReleasePowerRequirement(handleBacklightLow) = ERROR_SUCCESS) Then
                        handleBacklightLow = IntPtr.Zero
                    End If
                Catch
                    ' object may be already released (or released by somebody else...)
                End Try
            End If
        End Set
    End Property

    ' wrapper functions around native calls
    <DllImport("coredll")> Public Shared Function _
        SetPowerRequirement(ByVal pvDevice As String, _
        ByVal DeviceState As DevicePowerState, _
        ByVal DeviceFlags As Integer, _
        ByVal pvSystemState As IntPtr, _
        ByVal StateFlags As Integer) As IntPtr
    End Function
    <DllImport("coredll")> Public Shared Function _
        ReleasePowerRequirement(ByVal hPowerReq As IntPtr) As Integer
    End Function
    Private Const ERROR_SUCCESS As Integer = 0

    Private Const ERROR_INVALID_HANDLE As Integer = 0
    ' Essentials
    <DllImport("coredll.dll")> Public Shared Function _
        SetDevicePower(ByVal pvDevice As String, _
        ByVal dwDeviceFlags As Integer, _
        ByVal DeviceState As Device.DevicePowerState) As Integer
    End Function
    <DllImport("coredll")> Public Shared Function _
        GetDevicePower(ByVal pvDevice As String, _
        ByVal dwDeviceFlags As Integer, _
        ByRef DeviceState As Device.DevicePowerState) As Integer
    End Function

    <DllImport("aygshell")> Public Shared Function _
        Vibrate( _
            ByVal cvn As Int32, _
            ByVal rgvn As IntPtr, _
            ByVal fRepeat As Boolean, _
            ByVal dwTimeout As UInt32) As Int32
    End Function

    <DllImport("aygshell")> Public Shared Function VibrateStop() As Int32
    End Function
    ''' <summary>
    ''' Ordered so that a larger value means less power, which the D1 comparisons in VibrateOn and
    ''' Vibrate rely on.
    ''' </summary>
    Public Enum DevicePowerState
        Unspecified = -1
        D0
        D1
        D2
        D3
        D4
        PwrDeviceMaximum
    End Enum

    ' this is the name of the power requirement
    ' used with SetPowerRequirement
    Private Const POWER_NAME As Integer = 1
    Private Const INFINITE As UInt32 = 4294967295

    Private Enum TimerState
        VibrateOff = 0
        VibrateOn = 1
    End Enum
    Public Shared Property VibratePin() As Integer
        Get
            Return mVibratePin
        End Get
        Set(ByVal Value As Integer)
            mVibratePin = Value
        End Set
    End Property
    Private Shared timer_Vibrate As System.Threading.Timer = Nothing
    Private Shared MyTimerState As TimerState
    Private Shared VibrateOnDurationMS As Integer = 50
    Private Shared VibrateOffDurationMS As Integer = 20
    Private Shared VibrateCount As Integer = 3
    Private Shared mVibratePin As Integer = 1
    Friend Shared Sub Vibrate()
        ' Default pattern of three 50 ms pulses separated by 20 ms gaps.
        Vibrate(3, 50, 20)
    End Sub
    Friend Shared Sub Vibrate(ByVal RepeatCount As Integer, ByVal OnDurationMS As Integer, ByVal OffDurationMS As Integer)
        Dim ledStat As DevicePowerState
        GetDevicePower("LED1:", POWER_NAME, ledStat)
        If ledStat > DevicePowerState.D1 Then
            SetDevicePower("LED1:", POWER_NAME, DevicePowerState.D1)
        End If
        ' A call while a sequence runs changes nothing and its count and durations are dropped;
        ' timer_Vibrate returns to Nothing only after the final tick.
        If (timer_Vibrate Is Nothing) Then

            ' Create the delegate.
            Dim timerDelegate As New TimerCallback(AddressOf OnTimedEvent)

            MyTimerState = TimerState.VibrateOff
            ' Created with an infinite due time so the fields below are set before the first tick
            ' can run.
            timer_Vibrate = New System.Threading.Timer(timerDelegate, MyTimerState, Timeout.Infinite, 60000)
            VibrateCount = RepeatCount
            VibrateOnDurationMS = OnDurationMS
            VibrateOffDurationMS = OffDurationMS

            ' Due time 0 with period 0 fires OnTimedEvent once, straight away; every later tick is
            ' armed singly inside the callback.
            timer_Vibrate.Change(0, 0)
        End If

    End Sub

    ''' <summary>
    ''' Each tick toggles the output and re-arms the timer for the new phase, counting down on each
    ''' switch-on. For Vibrate(3, 50, 20): on at 0 ms (count 2), off at 50, on at 70 (count 1), off
    ''' at 120, on at 140 (count 0), off at 190, and at 210 the count check switches off and
    ''' disposes the timer. The state argument is not read; the phase comes from MyTimerState.
    ''' </summary>
    Friend Shared Sub OnTimedEvent(ByVal state As Object)
        ' Stop timer until processing done.
        timer_Vibrate.Change(Timeout.Infinite, Timeout.Infinite)

        Dim myLED As New LED
        Dim LEDNo As Integer = VibratePin
        ' A zero or negative RepeatCount ends the sequence on the first tick with the output off.
        If VibrateCount <= 0 Then
            myLED.SetLedStatus(LEDNo, LED.LEDStatus.OFF)
            timer_Vibrate.Dispose()
            timer_Vibrate = Nothing
            Exit Sub
        End If
        If MyTimerState = TimerState.VibrateOff Then
            MyTimerState = TimerState.VibrateOn
            myLED.SetLedStatus(LEDNo, LED.LEDStatus.ON)
            VibrateCount -= 1
            ' Each phase is armed to fire exactly once, with no period.
            timer_Vibrate.Change(VibrateOnDurationMS, Timeout.Infinite)
        Else
            myLED.SetLedStatus(LEDNo, LED.LEDStatus.OFF)
            MyTimerState = TimerState.VibrateOff
            timer_Vibrate.Change(VibrateOffDurationMS, Timeout.Infinite)
        End If
        myLED = Nothing

    End Sub

    ''' <summary>
    ''' Registry value type codes passed to and returned from the RegQueryValueEx and RegSetValueEx
    ''' wrappers.
    ''' </summary>
    Public Enum RegValueType
        Unknown = 0
        [String] = 1
        ExpandString = 2
        Binary = 3
        DWORD = 4
        MultiString = 7
    End Enum

    ''' <summary>
    ''' iDataSize goes in as the size of bData and comes back as the byte count of the value;
    ''' SetLastError lets Marshal.GetLastWin32Error read a failure code.
    ''' </summary>
    <DllImport("coredll.dll", EntryPoint:="RegQueryValueEx", _
   SetLastError:=True)> Public Shared Function RegQueryValueEx( _
  ByVal Key As UInt32, ByVal ValueName As String, _
  ByVal Reserved As Int32, ByRef rvt As RegValueType, _
  ByVal bData As Byte(), ByRef iDataSize As Int32) As Int32
    End Function

    <DllImport("coredll.dll", EntryPoint:="RegSetValueExW", _
    SetLastError:=True)> Public Shared Function RegSetValueEx( _
    ByVal Key As UInt32, ByVal ValueName As String, _
   ByVal Reserved As Int32, ByVal rvt As RegValueType, _
   ByVal bData As Byte(), ByVal iDataSize As Int32) As Int32
    End Function

    <DllImport("coredll.dll", EntryPoint:="RegOpenKeyEx", _
    SetLastError:=True)> Public Shared Function RegOpenKeyEx( _
     ByVal Key As UInt32, _
     ByVal lpSubKey As String, _
     ByVal ulOptions As Int32, _
     ByVal samDesired As Int32, _
     ByRef phkResult As UInt32) As Int32
    End Function

End Class
