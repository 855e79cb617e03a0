' Wraps one ringlight at a logical address, exposing the native library's commands as methods and
' write-only properties. Open stores a form, opens the device, starts a background thread and asks
' the device for a notification. The thread blocks on reads and hands each notification to the
' form's thread with BeginInvoke, where ReceivedNotification is raised. Every native result goes
' through ErrorDetect, which raises DeviceError for negative codes instead of throwing. Close
' calls Shutdown, which ends the pending read, so the thread can be joined before the device is
' closed.
Option Strict On
Imports System.Runtime.InteropServices
Imports System.Threading

Class QD02Device
#Region ".DLL definitions"
    Private Declare Function QD02_Open Lib "OrledQD02" (ByVal logaddr As Int32, ByRef HwRev As UInt16) As Int32
    Private Declare Function QD02_Close Lib "OrledQD02" (ByVal logaddr As Int32) As Int32
    Private Declare Function QD02_Shutdown Lib "OrledQD02" (ByVal logaddr As Int32) As Int32

    Private Declare Function QD02_ConfigStrobe Lib "OrledQD02" (ByVal logaddr As Int32, ByVal delay As UInt16, ByVal duration As UInt16) As Int32
    Private Declare Function QD02_ConfigMode Lib "OrledQD02" (ByVal logaddr As Int32, ByVal mode As Byte) As Int32
    Private Declare Function QD02_ConfigMaxIntensity Lib "OrledQD02" (ByVal logaddr As Int32, ByVal intensity As Byte) As Int32
    Private Declare Function QD02_ConfigCrosshair Lib "OrledQD02" (ByVal logaddr As Int32, ByVal ontime As UInt16) As Int32

    Private Declare Function QD02_ConfigSave Lib "OrledQD02" (ByVal logaddr As Int32) As Int32
    Private Declare Function QD02_ConfigRestore Lib "OrledQD02" (ByVal logaddr As Int32) As Int32

    Private Declare Function QD02_ControlPower Lib "OrledQD02" (ByVal logaddr As Int32, ByVal enable As Byte) As Int32
    Private Declare Function QD02_ControlQuadrants Lib "OrledQD02" (ByVal logaddr As Int32, ByVal enables As Byte) As Int32
    Private Declare Function QD02_ControlIntensity Lib "OrledQD02" (ByVal logaddr As Int32, ByVal level As Byte) As Int32
    Private Declare Function QD02_ControlCrosshair Lib "OrledQD02" (ByVal logaddr As Int32, ByVal enable As Byte) As Int32

    Private Declare Function QD02_MonitorTemp Lib "OrledQD02" (ByVal logaddr As Int32, ByVal enable As Byte) As Int32

    Private Declare Function QD02_TriggerStrobe Lib "OrledQD02" (ByVal logaddr As Int32) As Int32
    Private Declare Function QD02_TriggerNotification Lib "OrledQD02" (ByVal logaddr As Int32) As Int32

    Private Declare Function QD02_ReadNotification Lib "OrledQD02" (ByVal logaddr As Int32, ByRef notification As NOTIFICATION, ByVal milliseconds As UInt32) As Int32
    Private Declare Function QD02_ReadFirmwareInfo Lib "OrledQD02" (ByVal logaddr As Int32, ByRef systemstate As FIRMWAREINFO) As Int32
#End Region

#Region "Structure for notifications from device"
    ''' <summary>
    ''' Bits combine, so one notification can report several events at once, such as TEMP Or POWER
    ''' giving &amp;H11.
    ''' </summary>
    <Flags()> _
    Enum EVENT_FLAGS As Byte
        TEMP = &H1
        FAULT = &H2
        CONSOLE = &H4
        CONFIG = &H8
        POWER = &H10
        STROBE = &H20
        SOFT = &H80
    End Enum

    <Flags()> _
    Enum STATUS As Byte
        POWER = &H80
        LASERHEAD = &H40
        OVERTEMP = &H10
        CABLEFAULT = &H2
        KEYPADFAULT = &H1
    End Enum

    Enum ILLUMINATION_MODE As Byte
        DIGITAL = 0
        ANALOG = 1
        STROBE = 2
    End Enum

    ''' <summary>
    ''' Filled in place by QD02_ReadNotification, so field order and sizes must stay as they are;
    ''' Temperature is marshalled as exactly four inline bytes.
    ''' </summary>
    Structure NOTIFICATION
        Dim EventFlags As EVENT_FLAGS
        Dim NotificationID As UInt16
        Dim Timestamp As UInt16
        Dim QuadrantEnables As Byte
        Dim Brightness As Byte
        Dim CrosshairEnable As Byte
        Dim StatusFlags As STATUS

        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=4)> Public Temperature() As Byte

        Dim IlluminationMode As ILLUMINATION_MODE
        Dim CrosshairOntime As UInt16

        Dim StrobeDelay As UInt16
        Dim StrobeDuration As UInt16

        Dim MaxIntensity As Byte

        Dim DroppedNotifications As UInt32
    End Structure

    ''' <summary>
    ''' Filled by QD02_ReadFirmwareInfo; FwVersion packs major, minor and letter the same way as the
    ''' API version word.
    ''' </summary>
    Private Structure FIRMWAREINFO
        Dim RunningBootloader As Byte
        Dim FwVersion As UInt32
    End Structure
#End Region

#Region "Sending Errors and/or notifications"
    Public Event DeviceError(ByVal ErrCode As Int32, ByVal ErrMsg As String)
    Public Event ReceivedNotification(ByVal n As NOTIFICATION)

    ''' <summary>
    ''' The form whose thread runs ReceivedNotification handlers; set by Open and read by the
    ''' monitor thread.
    ''' </summary>
    Private MyGuiContext As Form

    Private MyLogAddr As Int32  'Logical address for this class instance to access
    Private MyHwRev As UInt16   'Device's hardware revision

    'Monitors device notifications
    Private MonitorThread As New Thread(AddressOf MonitorThreadFunction)

    ''' <summary>
    ''' Matches RaiseNotification so BeginInvoke can pass one NOTIFICATION argument.
    ''' </summary>
    Private Delegate Sub GUIInvoker(ByVal n As NOTIFICATION)
#End Region

    Public Sub New(ByVal device_logaddr As Int32)
        'Assign a logical address to me.
        'I will access this device with subsequent API calls.
        MyLogAddr = device_logaddr
    End Sub

    ''' <summary>
    ''' Zero and positive codes are ignored; a negative one is mapped through ErrString, e.g. -4
    ''' raises DeviceError(-4, "Device read failed"), and an unlisted negative code gives "Unknown
    ''' error".
    ''' </summary>
    Private Sub ErrorDetect(ByVal errcode As Int32)
        'Checks for error status and raises event if error
        If (errcode < 0) Then
            RaiseEvent DeviceError(errcode, QD02Api.ErrString(CType(errcode, QD02Api.QD02_ERR)))
        End If
    End Sub

    Public Sub Open(ByVal NotificationContext As Form)
        Dim ret As Int32

        MyGuiContext = NotificationContext

        'Open device and start watching for notifications
        ret = QD02_Open(MyLogAddr, MyHwRev)
        ' ErrorDetect only raises an event, so the monitor thread is started whatever QD02_Open
        ' returned.
        ErrorDetect(ret)
        ' MonitorThread is created with the instance, and a thread can be started only once, so a
        ' second Open on the same instance throws.
        MonitorThread.Start()

        ' Sent after the thread is running, so the reply is read and delivered like any other
        ' notification.
        ErrorDetect(QD02_TriggerNotification(MyLogAddr))
    End Sub

    Public Sub Close()
        ' Shutdown comes first so the blocked read returns and the join can finish; closing before
        ' the join would leave the thread reading a closed device.
        QD02_Shutdown(MyLogAddr)
        MonitorThread.Join()

        QD02_Close(MyLogAddr)
    End Sub

    'Watches for unsolicited notifications from device in this thread
    Private Sub MonitorThreadFunction()
        Dim notif As New NOTIFICATION()

        ' UInt32.MaxValue is passed as the wait time; the loop continues only on a zero result,
        ' and any other code ends the thread without raising DeviceError.
        While (QD02_ReadNotification(MyLogAddr, notif, UInt32.MaxValue) = 0)
            ' BeginInvoke queues the call on the form's thread and returns at once, so reading
            ' resumes without waiting for handlers; the structure is boxed into the argument
            ' array.
            MyGuiContext.BeginInvoke(New GUIInvoker(AddressOf RaiseNotification), New Object() {notif})
        End While
    End Sub

    'Reflects notifications raised on this thread to subscribers' thread.
    Private Sub RaiseNotification(ByVal n As NOTIFICATION)
        RaiseEvent ReceivedNotification(n)
    End Sub

#Region "Configuration commands"
    Public Sub ConfigSave()
        ErrorDetect(QD02_ConfigSave(MyLogAddr))
    End Sub

    Public Sub ConfigRestore()
        ErrorDetect(QD02_ConfigRestore(MyLogAddr))
    End Sub

    Public WriteOnly Property Power() As Boolean
        Set(ByVal value As Boolean)
            ' VB converts True to 255 and False to 0, so the device receives 255 or 0 here.
            ErrorDetect(QD02_ControlPower(MyLogAddr, CType(value, Byte)))
        End Set
    End Property

    Public WriteOnly Property Intensity() As Byte
        Set(ByVal value As Byte)
            ErrorDetect(QD02_ControlIntensity(MyLogAddr, value))
        End Set
    End Property

    Public WriteOnly Property Quadrants() As Byte
        Set(ByVal value As Byte)
            ErrorDetect(QD02_ControlQuadrants(MyLogAddr, value))
        End Set
    End Property

    Public WriteOnly Property IlluminationMode() As ILLUMINATION_MODE
        Set(ByVal value As ILLUMINATION_MODE)
            ErrorDetect(QD02_ConfigMode(MyLogAddr, value))
        End Set
    End Property

    Public WriteOnly Property Crosshair() As Boolean
        Set(ByVal value As Boolean)
            ErrorDetect(QD02_ControlCrosshair(MyLogAddr, CType(value, Byte)))
        End Set
    End Property

    Public WriteOnly Property CrosshairOntime() As UInt16
        Set(ByVal value As UInt16)
            ErrorDetect(QD02_ConfigCrosshair(MyLogAddr, value))
        End Set
    End Property

    Public Sub ConfigStrobe(ByVal delay As UInt16, ByVal duration As UInt16)
        ErrorDetect(QD02_ConfigStrobe(MyLogAddr, delay, duration))
    End Sub

    Public WriteOnly Property MaxIntensity() As Byte
        Set(ByVal value As Byte)
            ErrorDetect(QD02_ConfigMaxIntensity(MyLogAddr, value))
        End Set
    End Property

    Public Sub TriggerStrobe()
        ErrorDetect(QD02_TriggerStrobe(MyLogAddr))
    End Sub

    Public Sub MonitorTemp(ByVal enable As Byte)
        ErrorDetect(QD02_MonitorTemp(MyLogAddr, enable))
    End Sub
#End Region

#Region "Get data about the device"
    Public ReadOnly Property FirmwareVersion() As String
        Get
            Dim info As FIRMWAREINFO
            ErrorDetect(QD02_ReadFirmwareInfo(MyLogAddr, info))
            ' The top byte is major, the next is minor, and the low byte is letter; bits 8 to 15
            ' are dropped, so &H01020304 gives "1.2.4".
            Dim major As UInteger = info.FwVersion >> 24
            Dim minor As Long = (info.FwVersion >> 16) And &HFF
            Dim letter As Long = info.FwVersion And &HFF

            Return major.ToString() + "." + minor.ToString() + "." + letter.ToString()
        End Get
    End Property

    Public ReadOnly Property HardwareRev() As String
        Get
            ' Seventeen characters: index 0 is "0", then one letter for each revision from 1 to
            ' 16.
            Const Letters As String = "0ABCDEFGHJKLMNPRT"
            ' Mid is 1-based, hence the +1: revision 1 gives "A", revision 9 gives "J", and 17 or
            ' more gives "?". Before Open sets MyHwRev it is 0, giving "0".
            If (MyHwRev < Len(Letters)) Then
                Return(Mid(Letters, MyHwRev + 1, 1))
            Else
                Return("?")
            End If
        End Get
    End Property
#End Region

End Class
