Imports System.Runtime.InteropServices
Imports System.Threading

''' <summary>
''' RaiseEvent is called on the worker thread, so handlers do not run on the UI thread.
''' </summary>
Public Class PowerStuff


#Region "Interop stuff"

    Private Declare Function SetDevicePower Lib "coredll" (ByVal pvDevice As String, ByVal dwDeviceFlags As Integer, ByVal DeviceState As PowerState) As Integer
    Public Declare Function SetSystemPowerState Lib "coredll.dll" (ByVal psState As String, ByVal StateFlags As Integer, ByVal Options As Integer) As Integer
    'to create the message queue that will carry incoming messages
    Public Declare Function CreateMsgQueue Lib "coredll.dll" (ByVal Name As String, ByRef Options As MSGQUEUEOPTIONS) As Integer
    'wait for a message to arrive into the queue (or timeout)
    Public Declare Function ReadMsgQueue Lib "coredll.dll" (ByVal hMsgQ As Integer, ByVal lpBuffer() As Byte, ByVal cbBufferSize As Integer, ByRef lpNumberOfBytesRead As Integer, ByVal dwTimeout As Integer, ByRef pdwFlags As Integer) As Boolean
    'to create the man-made event used to shut down our thread
    Public Declare Function CreateEvent Lib "coredll.dll" (ByVal dwReserved1 As Integer, ByVal bManualReset As Boolean, ByVal bInitialState As Boolean, ByVal Name As String) As Integer

    Public Declare Function EventModify Lib "coredll.dll" (ByVal hEvent As Integer, ByVal [function] As Integer) As Integer
    ' You only need to notify it once and it points the power manager at the message queue
    Public Declare Unicode Function PowerPolicyNotify Lib "coredll.dll" (ByVal dwMessage As Integer, ByVal dwData As Integer) As Boolean
    Public Declare Function RequestPowerNotifications Lib "coredll.dll" (ByVal hMsgQ As Integer, ByVal Flags As PowerEventType) As Integer
    'threading functions needed to wait for the thread to die
    Public Declare Function WaitForSingleObject Lib "coredll.dll" (ByVal hHandle As Integer, ByVal dwMilliseconds As Integer) As Integer

    Private Const PPN_UNATTENDEDMODE As Integer = &H3
    Private Const WAIT_OBJECT_0 As Integer = 0

    <Flags()> _
    Public Enum PowerState As Integer
        POWER_STATE_ON = &H10000
        POWER_STATE_OFF = &H20000
        POWER_STATE_CRITICAL = &H40000
        POWER_STATE_BOOT = &H80000
        POWER_STATE_IDLE = &H100000
        POWER_STATE_SUSPEND = &H200000
        POWER_STATE_RESET = &H800000
    End Enum

   
    <Flags()> _
    Public Enum PowerEventType As Integer
        PBT_TRANSITION = &H1
        PBT_RESUME = &H2
        PBT_POWERSTATUSCHANGE = &H4
        PBT_POWERINFOCHANGE = &H8
    End Enum
    <Flags()> _
    Public Enum PowerRequirement As Integer
        POWER_NAME = &H1
        POWER_FORCE = &H1000
        POWER_DUMPDW = &H2000
    End Enum

    Public Enum EventFlags As Integer
        EVENT_PULSE = 1
        EVENT_RESET = 2
        EVENT_SET = 3
    End Enum


    'structure containing message queue creation options
    Public Structure MSGQUEUEOPTIONS
        Public dwSize As Integer
        Public dwFlags As Integer
        Public dwMaxMessages As Integer
        Public cbMaxMessage As Integer
        Public bReadAccess As Integer


        ''' <summary>
        ''' dwSize must match the 20-byte structure (five Integers). The queue holds 20 messages of
        ''' at most 100 bytes each.
        ''' </summary>
        Public Sub Initialize()
            dwSize = Marshal.SizeOf(Me)
            dwFlags = 0
            dwMaxMessages = 20
            cbMaxMessage = 100
            bReadAccess = 0
        End Sub

    End Structure

    'our class, used to decode the incoming data from the win32 call into something 
    'usable. This needs to be more OO then it is
    Public Class POWER_BROADCAST
        Private m_data() As Byte


        Public Sub New(ByVal size As Integer)

            ' VB array bounds are inclusive, so a size of 1024 gives 1025 bytes.
            ReDim m_data(size)
        End Sub

        Public ReadOnly Property Data() As Byte()
            Get
                Return m_data
            End Get
        End Property


        ''' <summary>
        ''' Layout: message at offset 0, flags at 4, length at 8, and the state name from 12 on.
        ''' </summary>
        Public ReadOnly Property Message() As PowerEventType
            Get
                Return BitConverter.ToInt32(m_data, 0)
            End Get
        End Property

        Public ReadOnly Property Flags() As PowerState
            Get
                Return BitConverter.ToInt32(m_data, 4)
            End Get
        End Property

        Public ReadOnly Property Length() As Integer
            Get
                Return BitConverter.ToInt32(m_data, 8)
            End Get
        End Property
        Public ReadOnly Property SystemPowerState() As Byte()
            Get
                Dim tmp() As Byte
                ' Gives Length+1 bytes. Only Length bytes are copied, so the last byte stays zero.
                ReDim tmp(Me.Length)
                System.Buffer.BlockCopy(m_data, 12, tmp, 0, Me.Length)
                Return tmp
            End Get
        End Property
    End Class
#End Region

    Private m_evtQuit As Integer
    Private m_th As Thread
    Private m_hQueue As Integer


    Public Event Suspended()
    Public Event PowerOn()
    Public Event PowerTransition(ByVal ps As PowerState)

    'The class initialisation. It sets up the event and creates the thread.
    Public Sub Initialise()


        ' There is an unmanaged API which advises the power manager to use
        ' a message queue to inform us of power events.
        PowerPolicyNotify(PPN_UNATTENDEDMODE, -1)

        'used to interupt the thread which is waiting for a power transition message
        m_evtQuit = CreateEvent(0, True, False, String.Empty)

        m_th = New Thread(AddressOf WaitThreadProc)

        Dim qops As New MSGQUEUEOPTIONS

        qops.Initialize()
        ' This write-side handle is the one registered with the power manager. WaitThreadProc
        ' opens the same name for reading, so the two names must match.
        m_hQueue = CreateMsgQueue("PowerEventWaitQueue", qops)
        RequestPowerNotifications(m_hQueue, PowerEventType.PBT_TRANSITION)
        'start the thread
        m_th.Start()

    End Sub

    'Dispose of our thread safely when the class is destroyed.
    Public Sub Dispose()
        'Take the thread down nicely. If we don't then the thread
        'remains running. It has to be signalled to quit with this procedure.
        On Error Resume Next

        ' Manual-reset event, so it stays set until the loop sees it.
        EventModify(m_evtQuit, EventFlags.EVENT_SET)

        ' Undoes the -1 request made in Initialise.
        PowerPolicyNotify(PPN_UNATTENDEDMODE, 0)


    End Sub

    Public Shared Function WakeUp() As Integer
        Return SetSystemPowerState(Nothing, PowerState.POWER_STATE_ON, PowerRequirement.POWER_FORCE)
    End Function

    'The work thread. Waits for a message to arrive, and if none do (timeout) then
    'try again until the message to quit arrives.
    Private Sub WaitThreadProc()
        Dim flags, num, lRes As Integer

        'create the message queue options object
        Dim qops As New MSGQUEUEOPTIONS()
        'read only thread
        qops.Initialize()
        ' Read access is set so this handle can pull the messages the power manager writes.
        qops.bReadAccess = 1

        'create the message queue
        Dim hQueue As Integer = CreateMsgQueue("PowerEventWaitQueue", qops)


        ' The quit event is polled and the queue wait is 100 ms, so Dispose takes effect within
        ' about 100 ms.
        While WaitForSingleObject(m_evtQuit, 0) <> WAIT_OBJECT_0

            'wait for an item to arrive for 100 milliseconds
            lRes = WaitForSingleObject(hQueue, 100)
            If lRes = WAIT_OBJECT_0 Then
                'get the broadcast
                Dim p As New POWER_BROADCAST(1024)

                'pull it off the queue.
                ReadMsgQueue(hQueue, p.Data, p.Data.Length, num, 0, flags)
                'interpret it and raise the appropriate events
                If p.Message = PowerEventType.PBT_TRANSITION Then
                    ' Its a Power transition
                    Select Case p.Flags
                        Case PowerState.POWER_STATE_SUSPEND
                            'here we are - the system is suspended
                            RaiseEvent Suspended()
                        ' These extra flag values are also treated as suspend.
                        Case CType(4194304, PowerState)
                            'here we are - the system is suspended
                            RaiseEvent Suspended()
                        Case CType(268500992, PowerState)
                            'here we are - the system is suspended
                            RaiseEvent Suspended()
                        Case PowerState.POWER_STATE_ON
                            'here we are - the system is about to be turned on
                            RaiseEvent PowerOn()
                    End Select

                    ' Raised for every transition, after any specific event above.
                    RaiseEvent PowerTransition(p.Flags)
                End If
            End If
        End While

    End Sub

End Class
