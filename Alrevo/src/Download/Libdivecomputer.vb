' Drives dive-computer downloads through the native libdivecomputer library, declared here by
' P/Invoke, on a BackgroundWorker. A public Download method records its options in shared fields
' (Univ, TimestampDate, TimestampInt) and starts the worker with either a DeviceTypeEnum value or
' a descriptor. BWorker_DoWork uses Univ to route that argument to one of the DL functions. Each
' DL function builds a fresh LibdivecomputerContext, opens the device into m_Device and registers
' EventCallback, then either enumerates dives through a dive callback or dumps the whole memory
' into m_Data. Dive blocks reach callers through DataBlockReceived, progress through
' ReportProgress and StatusUpdate, and the final status through DownloadComplete; a saved Uwatec
' Smart file can be replayed by ReadBinary without a device.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports Alrevo.Download.LibdivecomputerDescriptor
Namespace Download
Public Class Libdivecomputer

#Region "Fields"

    ''' <summary>
    ''' Native device handle filled by the ByRef argument of dc_device_open; every later native
    ''' call, CloseDevice and SetFingerprint act on whichever device was opened last.
    ''' </summary>
    Friend m_Device As IntPtr
    ''' <summary>
    ''' Recreated by each DL function before opening, and its m_Context handle is passed to
    ''' dc_device_open; the log callback, when enabled, is attached to this context.
    ''' </summary>
    Friend m_Context As LibdivecomputerContext
    Private Const SensusUltraPacketSize As Integer = 512
    Private Const SensusUltraUserSize As Integer = 16 * 1024
    ''' <summary>
    ''' Equals SensusUltraMemorySize minus SensusUltraUserSize: 2097152 - 16384 = 2080768.
    ''' </summary>
    Private Const SensusUltraDataSize As Integer = 2080768
    Private Const SensusUltraMemorySize As Integer = 2 * 1024 * 1024
    Private Const SensusUltraHandshakeSize As Integer = 24
    Private Const SensusUltraSenseSize As Integer = 6
    Private Const SmartVersionSize As Integer = 9
    Private Const SmartDataSize As Integer = 2 * 1024 * 1024
    Private Const AladinDataSize As Integer = 2049
    Private Const MemomouseDataSize As Integer = 32767

#End Region


#Region "Dll Imports"

    ''' <summary>
    ''' Opens the device described by descriptor on port name and returns its handle through the
    ''' ByRef device argument; name is marshalled as an ANSI string, the DllImport default.
    ''' </summary>
    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function dc_device_open(ByRef device As IntPtr, _
        ByVal context As IntPtr, ByVal descriptor As IntPtr, ByVal name As String) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function dc_device_get_type(ByVal device As IntPtr) As DeviceTypeEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function dc_device_set_cancel(ByVal device As IntPtr, ByVal callback As device_cancel_callback, ByVal userdata As IntPtr) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function dc_device_set_fingerprint(ByVal device As IntPtr, ByVal data() As Byte, ByVal size As UInteger) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function device_version(ByVal device As IntPtr, ByVal data() As Byte, ByVal size As UInteger) As DeviceStatusEnum
    End Function

    ''' <summary>
    ''' The Out and In attributes make the marshaller carry the bytes written by the library back
    ''' into data.
    ''' </summary>
    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function dc_device_read(ByVal device As IntPtr, ByVal address As UInteger, <Out(), [In]()> ByVal data() As Byte, ByVal size As UInteger) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function dc_device_write(ByVal device As IntPtr, ByVal address As UInteger, ByVal data() As Byte, ByVal size As UInteger) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function dc_device_dump(ByVal device As IntPtr, ByVal buffer As IntPtr) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function dc_device_foreach(ByVal device As IntPtr, ByVal callback As dive_callback, ByVal userdata As IntPtr) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function dc_device_close(ByVal device As IntPtr) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function dc_device_set_events(ByVal device As IntPtr, ByVal events As UInteger, ByVal callback As device_event_callback, ByVal userdata As IntPtr) As DeviceStatusEnum
    End Function

    ''' <summary>
    ''' Returns a native buffer that must be released with dc_buffer_free; the DL functions create
    ''' it with zero capacity and let dc_device_dump fill it.
    ''' </summary>
    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function dc_buffer_new(ByVal capacity As UIntPtr) As IntPtr
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Sub dc_buffer_free(ByVal buffer As IntPtr)
    End Sub

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function dc_buffer_get_size(ByVal buffer As IntPtr) As UIntPtr
    End Function

    ''' <summary>
    ''' Pointer into the buffer's own storage, valid only until dc_buffer_free, so the bytes must be
    ''' copied out first.
    ''' </summary>
    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function dc_buffer_get_data(ByVal buffer As IntPtr) As IntPtr
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function reefnet_sensusultra_device_set_maxretries(ByVal device As IntPtr, ByVal maxretries As UInteger) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function reefnet_sensusultra_device_set_timestamp(ByVal device As IntPtr, ByVal timestamp As UInteger) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function reefnet_sensusultra_device_read_user(ByVal device As IntPtr, ByVal data() As Byte, ByVal size As UInteger) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function reefnet_sensusultra_device_sense(ByVal device As IntPtr, ByVal data() As Byte, ByVal size As UInteger) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function reefnet_sensusultra_device_write_parameter(ByVal device As IntPtr, ByVal parameter As reefnet_sensusultra_parameter_t, ByVal value As UInteger) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function reefnet_sensusultra_device_get_handshake(ByVal device As IntPtr, ByVal data() As Byte, ByVal size As UInteger) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function uwatec_smart_device_set_timestamp(ByVal device As IntPtr, ByVal timestamp As UInteger) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function uwatec_memomouse_device_set_timestamp(ByVal device As IntPtr, ByVal timestamp As UInteger) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function cressi_edy_device_open(ByRef device As IntPtr, ByVal name As String) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function hw_ostc_device_open(ByRef device As IntPtr, ByVal name As String) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function hw_frog_device_open(ByRef device As IntPtr, ByVal name As String) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function mares_iconhd_device_open(ByRef device As IntPtr, ByVal name As String) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function mares_nemo_device_open(ByRef device As IntPtr, ByVal name As String) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function mares_puck_device_open(ByRef device As IntPtr, ByVal name As String) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function mares_darwin_device_open(ByRef device As IntPtr, ByVal name As String) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function oceanic_atom2_device_open(ByRef device As IntPtr, ByVal name As String) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function oceanic_veo250_device_open(ByRef device As IntPtr, ByVal name As String) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function oceanic_vtpro_device_open(ByRef device As IntPtr, ByVal name As String) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function reefnet_sensus_device_open(ByRef device As IntPtr, ByVal name As String) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function reefnet_sensuspro_device_open(ByRef device As IntPtr, ByVal name As String) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function reefnet_sensusultra_device_open(ByRef device As IntPtr, ByVal name As String) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function suunto_d9_device_open(ByRef device As IntPtr, ByVal name As String) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function suunto_eon_device_open(ByRef device As IntPtr, ByVal name As String) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function suunto_solution_device_open(ByRef device As IntPtr, ByVal name As String) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function suunto_vyper_device_open(ByRef device As IntPtr, ByVal name As String) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function suunto_vyper2_device_open(ByRef device As IntPtr, ByVal name As String) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function uwatec_aladin_device_open(ByRef device As IntPtr, ByVal name As String) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function uwatec_memomouse_device_open(ByRef device As IntPtr, ByVal name As String) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function uwatec_smart_device_open(ByRef device As IntPtr) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function zeagle_n2ition3_device_open(ByRef device As IntPtr, ByVal name As String) As DeviceStatusEnum
    End Function

    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function atomics_cobalt_device_open(ByRef device As IntPtr) As DeviceStatusEnum
    End Function

#End Region

#Region "Structs & Enums"

    ''' <summary>
    ''' Family codes keep the vendor group in the upper bits and number its members upward from the
    ''' group's base, so DC_FAMILY_SUUNTO_EON is &amp;H10001 and DC_FAMILY_MARES_ICONHD is
    ''' &amp;H50003.
    ''' </summary>
    Public Enum eDeviceFamily
        DC_FAMILY_NULL = 0

        DC_FAMILY_SUUNTO_SOLUTION = &H10000
        DC_FAMILY_SUUNTO_EON
        DC_FAMILY_SUUNTO_VYPER
        DC_FAMILY_SUUNTO_VYPER2
        DC_FAMILY_SUUNTO_D9

        DC_FAMILY_REEFNET_SENSUS = &H20000
        DC_FAMILY_REEFNET_SENSUSPRO
        DC_FAMILY_REEFNET_SENSUSULTRA

        DC_FAMILY_UWATEC_ALADIN = &H30000
        DC_FAMILY_UWATEC_MEMOMOUSE
        DC_FAMILY_UWATEC_SMART

        DC_FAMILY_OCEANIC_VTPRO = &H40000
        DC_FAMILY_OCEANIC_VEO250
        DC_FAMILY_OCEANIC_ATOM2

        DC_FAMILY_MARES_NEMO = &H50000
        DC_FAMILY_MARES_PUCK
        DC_FAMILY_MARES_DARWIN
        DC_FAMILY_MARES_ICONHD

        DC_FAMILY_HW_OSTC = &H60000
        DC_FAMILY_HW_FROG

        DC_FAMILY_CRESSI_EDY = &H70000
        DC_FAMILY_CRESSI_LEONARDO

        DC_FAMILY_ZEAGLE_N2ITION3 = &H80000

        DC_FAMILY_ATOMICS_COBALT = &H90000

        DC_FAMILY_SHEARWATER_PREDATOR = &HA0000

    End Enum

    ''' <summary>
    ''' Bit flags: the DL functions OR all four into an event mask of 1 + 2 + 4 + 8 = 15 before
    ''' calling dc_device_set_events.
    ''' </summary>
    Public Enum DeviceEvent
        DEVICE_EVENT_WAITING = (1 << 0)
        DEVICE_EVENT_PROGRESS = (1 << 1)
        DEVICE_EVENT_DEVINFO = (1 << 2)
        DEVICE_EVENT_CLOCK = (1 << 3)
    End Enum

    ''' <summary>
    ''' Zero is success, 1 is DONE and every failure is negative; ConfirmSuccess treats anything
    ''' other than 0 as a failure.
    ''' </summary>
    Public Enum DeviceStatusEnum
        DC_STATUS_SUCCESS = 0
        DC_STATUS_DONE = 1
        DC_STATUS_UNSUPPORTED = -1
        DC_STATUS_INVALIDARGS = -2
        DC_STATUS_NOMEMORY = -3
        DC_STATUS_NODEVICE = -4
        DC_STATUS_NOACCESS = -5
        DC_STATUS_IO = -6
        DC_STATUS_TIMEOUT = -7
        DC_STATUS_PROTOCOL = -8
        DC_STATUS_DATAFORMAT = -9
        DC_STATUS_CANCELLED = -10
    End Enum

    ''' <summary>
    ''' Values returned by dc_device_get_type into m_DeviceType; the typed Download methods also
    ''' pass one of these as the BackgroundWorker argument, which BWorker_DoWork matches after CInt.
    ''' </summary>
    Public Enum DeviceTypeEnum
        DEVICE_TYPE_NULL = 0
        DEVICE_TYPE_SUUNTO_SOLUTION = 1
        DEVICE_TYPE_SUUNTO_EON = 2
        DEVICE_TYPE_SUUNTO_VYPER = 3
        DEVICE_TYPE_SUUNTO_VYPER2 = 4
        DEVICE_TYPE_SUUNTO_D9 = 5
        DEVICE_TYPE_REEFNET_SENSUS = 6
        DEVICE_TYPE_REEFNET_SENSUSPRO = 7
        DEVICE_TYPE_REEFNET_SENSUSULTRA = 8
        DEVICE_TYPE_UWATEC_ALADIN = 9
        DEVICE_TYPE_UWATEC_MEMOMOUSE = 10
        DEVICE_TYPE_UWATEC_SMART = 11
        DEVICE_TYPE_OCEANIC_ATOM2 = 12
        DEVICE_TYPE_OCEANIC_VEO250 = 13
        DEVICE_TYPE_OCEANIC_VTPRO = 14
        DEVICE_TYPE_MARES_NEMO = 15
        DEVICE_TYPE_MARES_PUCK = 16
        DEVICE_TYPE_MARES_DARWIN = 17
        DEVICE_TYPE_MARES_ICONHD = 18
        DEVICE_TYPE_HW_OSTC = 19
        DEVICE_TYPE_HW_FROG = 20
        DEVICE_TYPE_CRESSI_EDY = 21
        DEVICE_TYPE_ZEAGLE_N2ITION3 = 22
        DEVICE_TYPE_ATOMICS_COBALT = 23
    End Enum

    Private Enum reefnet_sensusultra_parameter_t
        REEFNET_SENSUSULTRA_PARAMETER_INTERVAL = 0
        REEFNET_SENSUSULTRA_PARAMETER_THRESHOLD = 1
        REEFNET_SENSUSULTRA_PARAMETER_ENDCOUNT = 2
        REEFNET_SENSUSULTRA_PARAMETER_AVERAGING = 3
    End Enum

    ''' <summary>
    ''' Read from the data pointer of a PROGRESS event, so its two UInteger fields must keep the
    ''' native order and size.
    ''' </summary>
    Private Structure DeviceProgress
        Public Current As UInteger
        Public Maximum As UInteger
    End Structure

    Public Structure DeviceDevinfo
        Public Model As UInteger
        Public Firmware As UInteger
        Public Serial As UInteger
    End Structure

    ''' <summary>
    ''' Read from the data pointer of a CLOCK event; under default sequential layout the 64-bit
    ''' SysTime lies at offset 8, after four bytes of padding following DevTime.
    ''' </summary>
    Public Structure DeviceClock
        Public DevTime As UInteger
        Public SysTime As Long
    End Structure

#End Region

#Region "Delegates"

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Private Delegate Function device_cancel_callback(ByVal userdata As IntPtr) As Integer

    ''' <summary>
    ''' Marshalled to a native function pointer by dc_device_set_events; the delegate instance must
    ''' stay reachable while the device can still raise events, which is why the DL functions call
    ''' GC.KeepAlive on it.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Private Delegate Sub device_event_callback(ByRef device As IntPtr, ByVal [event] As DeviceEvent, ByVal data As IntPtr, ByVal userdata As IntPtr)

    ''' <summary>
    ''' SizeParamIndex takes each array's length from size (argument 1) and fsize (argument 3), so
    ''' every call hands managed code arrays of exactly those lengths. A nonzero return lets
    ''' dc_device_foreach go on to the next dive; zero stops it.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Private Delegate Function dive_callback(<MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1), [In]()> ByVal data() As Byte, ByVal size As UInteger, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=3), [In]()> ByVal fingerprint() As Byte, ByVal fsize As UInteger, ByVal userdata As IntPtr) As Integer

    ''' <summary>
    ''' Passed as the UserState of ReportProgress and cast back in BWorker_ProgressChanged to say
    ''' which download step a StatusUpdate belongs to.
    ''' </summary>
    Public Enum StatusMessage
        Initialize = 0
        DeviceOpen = 1
        DeviceHandshake = 2
        DeviceVersion = 3
        DeviceSetTimestamp = 4
        DeviceForEach = 5
        DeviceDump = 6
        DeviceClose = 7
    End Enum

#End Region

#Region "Events"

    Public Event HandshakeReceived()
    ''' <summary>
    ''' Raised from the dive callbacks on the worker thread that runs dc_device_foreach, and from
    ''' ReadBinary on the caller's thread, so handlers that touch UI have to marshal their own
    ''' calls.
    ''' </summary>
    Public Event DataBlockReceived(ByVal BinData() As Byte, ByVal Fingerprint() As Byte)
    Public Event StatusUpdate(ByVal Progress As Integer, ByVal Message As StatusMessage)
    Public Event DownloadComplete(ByVal Status As Libdivecomputer.DeviceStatusEnum)
    ''' <summary>
    ''' DeviceClockEvent and DeviceInfoEvent are raised straight from EventCallback on the worker
    ''' thread, not through ReportProgress.
    ''' </summary>
    Public Event DeviceClockEvent(ByVal ClockInfo As DeviceClock)
    Public Event DeviceInfoEvent(ByVal DeviceInfo As DeviceDevinfo)

#End Region

#Region "Callbacks"

    ' This is needed to determine if we already have all data requested by the caller
    Private TimestampDate As DateTime
    ''' <summary>
    ''' Memomouse timestamp stored by DownloadUwatecMemomouse and handed to DLUwatecMemomouse
    ''' through CUInt, so a negative value throws OverflowException on the worker thread.
    ''' </summary>
    Private TimestampInt As Integer

    ''' <summary>
    ''' Last device clock from a CLOCK event; SensusUltraCallback dates each dive against it, and
    ''' SysTime holds the matching host time.
    ''' </summary>
    Private DevTime As UInteger
    Private SysTime As Long
    ''' <summary>
    ''' Set by each Download method: True makes BWorker_DoWork treat its argument as a descriptor,
    ''' False as a DeviceTypeEnum, so it must match what RunWorkerAsync receives.
    ''' </summary>
    Private Univ As Boolean

    ''' <summary>
    ''' Dive callback for the Sensus Ultra, called once per dive by dc_device_foreach. A return of 1
    ''' lets enumeration go on and 0 stops it, so a stop date ends the download at the first dive
    ''' older than that date. Only accepted blocks are added to m_DataList, one list item per dive.
    ''' </summary>
    Private Function SensusUltraCallback(ByVal data() As Byte, ByVal size As UInteger, ByVal fingerprint() As Byte, ByVal fsize As UInteger, ByVal userdata As IntPtr) As Integer

        Dim Result As Integer

        ' 1 January 2000 is the no-stop-date value set by the parameterless Download overloads;
        ' then every dive is raised through DataBlockReceived and kept.
        If TimestampDate = New DateTime(2000, 1, 1) Then

            RaiseEvent DataBlockReceived(data, fingerprint)
            Result = 1

        Else

            ' With a stop date, accepted dives are only added to m_DataList; DataBlockReceived is
            ' not raised for them.
            Dim Deviceint, Dataint As Integer
            Deviceint = CInt(DevTime)
            ' Bytes 4 to 7 of the dive block are read as a UInt32 in the machine's byte order and
            ' treated as seconds on the same clock as DevTime.
            Dataint = CInt(BitConverter.ToUInt32(data, 4))
            Dim StartDate As DateTime = Now
            ' Dates the dive relative to now using the device clock: with DevTime = 100000 and a
            ' dive stamp of 96400, Datadate = Now - 3600 s, one hour ago.
            Dim Datadate As DateTime = StartDate.AddSeconds(Dataint - Deviceint)

            ' A dive dated before the stop date returns 0 and ends the enumeration; a dive dated
            ' exactly at it gives zero ticks and is kept.
            If Datadate.Subtract(TimestampDate).Ticks < 0 Then
                Result = 0
            Else
                Result = 1
            End If

        End If

        If Result = 1 Then m_DataList.Add(data)

        Return Result

    End Function

    Private Function UwatecSmartCallback(ByVal data() As Byte, ByVal size As UInteger, ByVal fingerprint() As Byte, ByVal fsize As UInteger, ByVal userdata As IntPtr) As Integer

        RaiseEvent DataBlockReceived(data, fingerprint)
        ' Appends the raw block after the version bytes that DLUwatecSmart wrote first; no
        ' fingerprint or prefix is added, and ReadBinary later splits the file using the length
        ' stored at offset 4 of each block.
        If m_WriteToBinary Then WriteBinary(data, FileMode.Append)

        Return 1

    End Function

    Private Function UwatecMemomouseCallback(ByVal data() As Byte, ByVal size As UInteger, ByVal fingerprint() As Byte, ByVal fsize As UInteger, ByVal userdata As IntPtr) As Integer

        RaiseEvent DataBlockReceived(data, fingerprint)

        Return 1
    End Function

    Private Function UniversalCallback(ByVal data() As Byte, ByVal size As UInteger, ByVal fingerprint() As Byte, ByVal fsize As UInteger, ByVal userdata As IntPtr) As Integer

        RaiseEvent DataBlockReceived(data, fingerprint)
        Return 1

    End Function

#End Region

#Region "Privates"

    ''' <summary>
    ''' Any status other than SUCCESS, including DONE (1), closes Device and yields False, so
    ''' callers just return the status without closing again.
    ''' </summary>
    Private Function ConfirmSuccess(ByVal Device As IntPtr, ByVal Status As DeviceStatusEnum) As Boolean

        If Status <> DeviceStatusEnum.DC_STATUS_SUCCESS Then
            Call dc_device_close(Device)
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Runs on the worker thread whenever the library reports an event in the registered mask. Only
    ''' PROGRESS changes the percentage; DEVINFO and CLOCK are passed on as events, and CLOCK also
    ''' stores the clock values used by SensusUltraCallback.
    ''' </summary>
    Private Sub EventCallback(ByRef device As IntPtr, ByVal events As DeviceEvent,
        ByVal data As IntPtr, ByVal userdata As IntPtr)

        Dim iPercentage As Integer

        Select Case events

            Case DeviceEvent.DEVICE_EVENT_WAITING
                'Waiting for user action.

            Case DeviceEvent.DEVICE_EVENT_PROGRESS
                'Progress information about the transfer.

                Dim dcProgress As DeviceProgress = CType(Marshal.PtrToStructure(data, GetType(DeviceProgress)), DeviceProgress)
                ' The / operator works in Double, so the ratio is not truncated before scaling:
                ' Current 512 of Maximum 2048 gives 0.25 x 100 = 25, and 1 of 3 gives 33.3, which
                ' CInt rounds to 33.
                iPercentage = CInt(dcProgress.Current / dcProgress.Maximum * 100)

            Case DeviceEvent.DEVICE_EVENT_DEVINFO
                'Device information.

                Dim dcInfo As DeviceDevinfo = CType(Marshal.PtrToStructure(data, GetType(DeviceDevinfo)), DeviceDevinfo)

                RaiseEvent DeviceInfoEvent(dcInfo)

            Case DeviceEvent.DEVICE_EVENT_CLOCK

                Dim dcClock As DeviceClock = CType(Marshal.PtrToStructure(data, GetType(DeviceClock)), DeviceClock)
                ' Kept in fields because SensusUltraCallback needs DevTime to date each dive.
                DevTime = dcClock.DevTime
                SysTime = dcClock.SysTime

                RaiseEvent DeviceClockEvent(dcClock)

        End Select

        ' Reported for every event, so WAITING, DEVINFO and CLOCK events send a percentage of 0
        ' with the DeviceForEach message.
        BWorker.ReportProgress(iPercentage, StatusMessage.DeviceForEach)

    End Sub

    ''' <summary>
    ''' Library log sink, installed only when WriteToLogfile is True; each call appends one line to
    ''' m_Logfile.
    ''' </summary>
    Private Sub LogCallback(ByVal context As IntPtr, ByVal loglevel As LibdivecomputerContext.eLogLevel,
        ByVal sourceFile As String, ByVal line As UInteger, ByVal [function] As String, ByVal message As String, ByVal userdata As IntPtr)

        Dim LogMessage As String

        ' INFO and DEBUG lines carry only the level and message, such as "DEBUG: text"; other
        ' levels also name the source file, line and function.
        If loglevel = LibdivecomputerContext.eLogLevel.DC_LOGLEVEL_INFO OrElse
            loglevel = LibdivecomputerContext.eLogLevel.DC_LOGLEVEL_DEBUG Then

            LogMessage = String.Format("{0}: {1}", loglevel.ToString().Replace("DC_LOGLEVEL_", ""), message) & vbCrLf

        Else

            LogMessage = String.Format("{0}: {1} [in {2}:{3} ({4})]", loglevel.ToString().Replace("DC_LOGLEVEL_", ""), message, sourceFile, line, [function]) & vbCrLf

        End If
        ' Opens and appends per message; the DL functions delete the previous log before opening
        ' the device, so a log holds one download.
        File.AppendAllText(m_Logfile, LogMessage)

    End Sub

#End Region

#Region "Publics"

    ''' <summary>
    ''' Both flags must be set before use: ReportProgress throws if WorkerReportsProgress is False,
    ''' and CancelAsync throws if WorkerSupportsCancellation is False.
    ''' </summary>
    Public Sub New()

        BWorker.WorkerReportsProgress = True
        BWorker.WorkerSupportsCancellation = True

    End Sub

#Region "Fields"

    ''' <summary>
    ''' One worker per instance, so only one download runs at a time; WithEvents wires the DoWork,
    ''' ProgressChanged and RunWorkerCompleted handlers below.
    ''' </summary>
    Private WithEvents BWorker As New BackgroundWorker
    Private m_PortName As String = "COM1"
    Private m_Logfile As String = Common.AppDataPath & "Libdivecomputer.txt"
    Private m_WriteToLogfile As Boolean = False
    Private m_Data() As Byte
    ''' <summary>
    ''' Filled only by SensusUltraCallback and cleared at the start of DLSensusUltra.
    ''' </summary>
    Private m_DataList As New ArrayList
    Private m_Handshake() As Byte
    Private m_BinaryOutputfile As String = Common.AppDataPath & "Libdivecomputer.bin"
    Private m_BinaryInputfile As String = Common.AppDataPath & "Libdivecomputer.bin"
    Private m_WriteToBinary As Boolean = False
    Private m_ReadFromBinary As Boolean = False
    Private m_DeviceType As DeviceTypeEnum

#End Region

#Region "Properties"

    Public Property PortName() As String
        Get
            Return m_PortName
        End Get
        Set(ByVal value As String)
            m_PortName = value
        End Set
    End Property

    Public Property Logfile() As String
        Get
            Return m_Logfile
        End Get
        Set(ByVal value As String)
            m_Logfile = value
        End Set
    End Property

    Public Property WriteToLogfile() As Boolean
        Get
            Return m_WriteToLogfile
        End Get
        Set(ByVal value As Boolean)
            m_WriteToLogfile = value
        End Set
    End Property

    Public Property Data() As Byte()
        Get
            Return m_Data
        End Get
        Set(ByVal value As Byte())
            m_Data = value
        End Set
    End Property

    Public Property DataList() As ArrayList
        Get
            Return m_DataList
        End Get
        Set(ByVal value As ArrayList)
            m_DataList = value
        End Set
    End Property
    Public Property Handshake() As Byte()
        Get
            Return m_Handshake
        End Get
        Set(ByVal value As Byte())
            m_Handshake = value
        End Set
    End Property

    Public Property BinaryOutputfile() As String
        Get
            Return m_BinaryOutputfile
        End Get
        Set(ByVal value As String)
            m_BinaryOutputfile = value
        End Set
    End Property

    Public Property BinaryInputfile() As String
        Get
            Return m_BinaryInputfile
        End Get
        Set(ByVal value As String)
            m_BinaryInputfile = value
        End Set
    End Property

    Public Property WriteToBinary() As Boolean
        Get
            Return m_WriteToBinary
        End Get
        Set(ByVal value As Boolean)
            m_WriteToBinary = value
        End Set
    End Property

    Public Property ReadFromBinary() As Boolean
        Get
            Return m_ReadFromBinary
        End Get
        Set(ByVal value As Boolean)
            m_ReadFromBinary = value
        End Set
    End Property

    Public ReadOnly Property DeviceType() As DeviceTypeEnum
        Get
            Return m_DeviceType
        End Get
    End Property

#End Region

#Region "Functions"

#Region "BackgroundWorkers"

    ''' <summary>
    ''' Uses 1 January 2000, which SensusUltraCallback reads as no stop date.
    ''' </summary>
    Public Sub DownloadSensusUltra()
        DownloadSensusUltra(New DateTime(2000, 1, 1))
    End Sub

    Public Sub DownloadSensusUltra(ByVal StopDate As DateTime)
        Dim DevType As DeviceTypeEnum = DeviceTypeEnum.DEVICE_TYPE_REEFNET_SENSUSULTRA
        Univ = False
        Me.TimestampDate = StopDate
        ' A call while the worker is busy is ignored and raises no event.
        If Not BWorker.IsBusy Then Call BWorker.RunWorkerAsync(DevType)
    End Sub

    Public Sub DownloadUwatecSmart()
        DownloadUwatecSmart(New DateTime(2000, 1, 1))
    End Sub

    Public Sub DownloadUwatecSmart(ByVal StopDate As DateTime)
        Dim DevType As DeviceTypeEnum = DeviceTypeEnum.DEVICE_TYPE_UWATEC_SMART
        Univ = False
        Me.TimestampDate = StopDate
        ' Replays a saved file synchronously on the calling thread instead of using the worker. If
        ' the input path is empty or the file is missing, ReadBinary returns without raising
        ' DownloadComplete.
        If m_ReadFromBinary Then
            Call ReadBinary(DevType)
        Else
            If Not BWorker.IsBusy Then Call BWorker.RunWorkerAsync(DevType)
        End If
    End Sub

    Public Sub DownloadUwatecAladin()
        Dim DevType As DeviceTypeEnum = DeviceTypeEnum.DEVICE_TYPE_UWATEC_ALADIN
        Univ = False
        If Not BWorker.IsBusy Then Call BWorker.RunWorkerAsync(DevType)
    End Sub

    Public Sub DownloadUwatecMemomouse()
        ' Zero is passed on as the Memomouse timestamp.
        DownloadUwatecMemomouse(0)
    End Sub

    Public Sub DownloadUwatecMemomouse(ByVal Timestamp As Integer)
        Dim DevType As DeviceTypeEnum = DeviceTypeEnum.DEVICE_TYPE_UWATEC_MEMOMOUSE
        Univ = False
        Me.TimestampInt = Timestamp
        If m_ReadFromBinary Then
            Call ReadBinary(DevType)
        Else
            If Not BWorker.IsBusy Then Call BWorker.RunWorkerAsync(DevType)
        End If
    End Sub

    ''' <summary>
    ''' Downloads whatever device the given descriptor names, with UniversalCallback receiving the
    ''' dives.
    ''' </summary>
    Public Sub DownloadUniversal(ByVal Desc As LibdivecomputerDescriptor)
        Univ = True
        If Not BWorker.IsBusy Then
            Call BWorker.RunWorkerAsync(Desc)
        End If
    End Sub

    ''' <summary>
    ''' Only sets the worker's CancellationPending flag; it does not interrupt a native call already
    ''' running.
    ''' </summary>
    Public Sub CancelDownload()
        BWorker.CancelAsync()
    End Sub

    ''' <summary>
    ''' Closes the handle from the last open; DLUniversal leaves its device open on success, and
    ''' this is how that device gets closed.
    ''' </summary>
    Public Sub CloseDevice()
        Call dc_device_close(m_Device)
    End Sub

    ''' <summary>
    ''' Fingerprint must not be Nothing, since its Length is read before the native call; it applies
    ''' to whichever device is in m_Device.
    ''' </summary>
    Public Sub SetFingerprint(ByVal Fingerprint() As Byte)
        Call dc_device_set_fingerprint(m_Device, Fingerprint, CUInt(Fingerprint.Length))
    End Sub

#Region "Device Classes"

    Private Function DLSensusUltra() As DeviceStatusEnum

        ' scan eithin -> list devices
        ' get desired device descriptor
        Dim gotDescriptor As LibdivecomputerDescriptor = Nothing
        ' GetDevices yields the descriptors the library knows; the loop stops at the first Reefnet
        ' Sensus Ultra.
        For Each gotDescriptor In GetDevices
            If gotDescriptor.Vendor = "Reefnet" AndAlso gotDescriptor.Product = "Sensus Ultra" Then
                Exit For
            End If
        Next
        ' When nothing matches, For Each leaves the variable on the last descriptor, so Product is
        ' checked again; an empty list leaves it Nothing.
        If gotDescriptor Is Nothing OrElse gotDescriptor.Product <> "Sensus Ultra" Then
            Return DeviceStatusEnum.DC_STATUS_UNSUPPORTED
        End If

        Dim Status As DeviceStatusEnum

        Dim ptrEvent As IntPtr
        Dim eventCallback As New device_event_callback(AddressOf Me.EventCallback)
        Dim calledback As dive_callback = New dive_callback(AddressOf SensusUltraCallback)
        ' All four event kinds, 15 in total, so EventCallback also sees CLOCK events, the only
        ' source of DevTime for SensusUltraCallback.
        Dim EventMask As UInteger = DeviceEvent.DEVICE_EVENT_WAITING Or
                               DeviceEvent.DEVICE_EVENT_PROGRESS Or
                               DeviceEvent.DEVICE_EVENT_DEVINFO Or
                               DeviceEvent.DEVICE_EVENT_CLOCK

        ' ReDim takes an upper bound, so these arrays hold one more element than the constants: 25
        ' handshake bytes and 16385 user bytes, and the handshake call gets the full Length of 25.
        ReDim m_Handshake(SensusUltraHandshakeSize)
        ReDim m_Data(SensusUltraUserSize)
        Dim SenseData(SensusUltraSenseSize) As Byte

        BWorker.ReportProgress(0, StatusMessage.Initialize)

        ' open device
        BWorker.ReportProgress(0, StatusMessage.DeviceOpen)
        m_Context = New LibdivecomputerContext
        If m_WriteToLogfile Then
            Try
                ' Deleting the old log is best effort; a failure is swallowed so it does not stop
                ' the download.
                If File.Exists(m_Logfile) Then File.Delete(m_Logfile)
            Catch ex As Exception
            End Try
            m_Context.LogFunc = New LibdivecomputerContext.dc_logfunc_t(AddressOf LogCallback)
            m_Context.LogLevel = LibdivecomputerContext.eLogLevel.DC_LOGLEVEL_ALL
        End If
        ' On failure ConfirmSuccess closes the handle and the status goes back to BWorker_DoWork
        ' as e.Result.
        Status = dc_device_open(m_Device, m_Context.m_Context, gotDescriptor.m_Descriptor, m_PortName)
        If Not ConfirmSuccess(m_Device, Status) Then Return Status

        ' set event callback
        Status = dc_device_set_events(m_Device, EventMask, eventCallback, ptrEvent)

        ' Cleared before enumeration so m_DataList holds only this download's dives.
        m_DataList.Clear()

        ' this is the real thing
        BWorker.ReportProgress(0, StatusMessage.DeviceForEach)
        ' ptrEvent is never assigned, so IntPtr.Zero goes to the library as userdata here and for
        ' events; the callbacks ignore it.
        Status = dc_device_foreach(m_Device, calledback, ptrEvent)
        If Not ConfirmSuccess(m_Device, Status) Then Return Status
        ' Reverses the list so it holds the dives in the opposite order to the one in which the
        ' library delivered them.
        m_DataList.Reverse()
        m_DeviceType = dc_device_get_type(m_Device)
        ' get handshake
        Status = reefnet_sensusultra_device_get_handshake(m_Device, m_Handshake, CUInt(m_Handshake.Length))
        If Not ConfirmSuccess(m_Device, Status) Then Return Status

        RaiseEvent HandshakeReceived()

        ' close the device
        BWorker.ReportProgress(100, StatusMessage.DeviceClose)
        Status = dc_device_close(m_Device)
        If Status <> DeviceStatusEnum.DC_STATUS_SUCCESS Then Return Status

        ' Holds the event delegate until after dc_device_close, so the native pointer registered
        ' with dc_device_set_events never refers to a collected delegate while the device is open.
        GC.KeepAlive(eventCallback)

        Return Status

    End Function

    Private Function DLUwatecSmart(ByVal StopDate As DateTime) As DeviceStatusEnum

        ' scan eithin -> list devices
        ' get desired device descriptor
        Dim gotDescriptor As LibdivecomputerDescriptor = Nothing
        For Each gotDescriptor In GetDevices
            If gotDescriptor.Vendor = "Uwatec" AndAlso gotDescriptor.Product = "Smart Z" Then
                Exit For
            End If
        Next
        If gotDescriptor Is Nothing OrElse gotDescriptor.Product <> "Smart Z" Then
            Return DeviceStatusEnum.DC_STATUS_UNSUPPORTED
        End If

        Dim Status As DeviceStatusEnum

        Dim ptrEvent As IntPtr
        Dim eventCallback As New device_event_callback(AddressOf Me.EventCallback)
        Dim calledback As dive_callback = New dive_callback(AddressOf UwatecSmartCallback)
        Dim EventMask As UInteger = DeviceEvent.DEVICE_EVENT_WAITING Or
                               DeviceEvent.DEVICE_EVENT_PROGRESS Or
                               DeviceEvent.DEVICE_EVENT_DEVINFO Or
                               DeviceEvent.DEVICE_EVENT_CLOCK

        ' Upper bound SmartVersionSize - 1 gives exactly 9 bytes, the count ReadBinary reads back
        ' as the handshake from a saved file.
        ReDim m_Handshake(SmartVersionSize - 1)

        BWorker.ReportProgress(0, StatusMessage.Initialize)

        If m_WriteToBinary Then
            ' FileMode.Create with an empty array truncates the output file, so the version and
            ' dive blocks appended below come from this run only.
            WriteBinary(New Byte() {}, FileMode.Create)
        End If

        ' open device
        BWorker.ReportProgress(0, StatusMessage.DeviceOpen)
        m_Context = New LibdivecomputerContext
        If m_WriteToLogfile Then
            Try
                If File.Exists(m_Logfile) Then File.Delete(m_Logfile)
            Catch ex As Exception
            End Try
            m_Context.LogFunc = New LibdivecomputerContext.dc_logfunc_t(AddressOf LogCallback)
            m_Context.LogLevel = LibdivecomputerContext.eLogLevel.DC_LOGLEVEL_ALL
        End If

        Status = dc_device_open(m_Device, m_Context.m_Context, gotDescriptor.m_Descriptor, m_PortName)
        If Not ConfirmSuccess(m_Device, Status) Then Return Status

        Status = dc_device_set_events(m_Device, EventMask, eventCallback, ptrEvent)

        BWorker.ReportProgress(0, StatusMessage.DeviceHandshake)
        m_DeviceType = dc_device_get_type(m_Device)

        BWorker.ReportProgress(0, StatusMessage.DeviceVersion)
        ' Reads the version into m_Handshake, which is announced through HandshakeReceived and
        ' written first into the binary file.
        Status = device_version(m_Device, m_Handshake, CUInt(m_Handshake.Length))
        If Not ConfirmSuccess(m_Device, Status) Then Return Status

        If m_WriteToBinary Then
            WriteBinary(m_Handshake, FileMode.Append)
        End If

        RaiseEvent HandshakeReceived()

        ' this is the real thing
        BWorker.ReportProgress(0, StatusMessage.DeviceForEach)

        Status = dc_device_foreach(m_Device, calledback, ptrEvent)
        If Not ConfirmSuccess(m_Device, Status) Then Return Status

        ' close the device
        BWorker.ReportProgress(100, StatusMessage.DeviceClose)
        Status = dc_device_close(m_Device)
        If Status <> DeviceStatusEnum.DC_STATUS_SUCCESS Then
            Return Status
        End If

        GC.KeepAlive(eventCallback)

        Return Status

    End Function

    Private Function DLUwatecAladin() As DeviceStatusEnum

        ' scan eithin -> list devices
        ' get desired device descriptor
        Dim gotDescriptor As LibdivecomputerDescriptor = Nothing
        For Each gotDescriptor In GetDevices
            If gotDescriptor.Vendor = "Uwatec" AndAlso gotDescriptor.Product = "Aladin" Then
                Exit For
            End If
        Next
        If gotDescriptor Is Nothing OrElse gotDescriptor.Product <> "Aladin" Then
            Return DeviceStatusEnum.DC_STATUS_UNSUPPORTED
        End If

        Dim Status As DeviceStatusEnum

        Dim ptrEvent As IntPtr
        Dim eventCallback As New device_event_callback(AddressOf Me.EventCallback)
        Dim EventMask As UInteger = DeviceEvent.DEVICE_EVENT_WAITING Or
                               DeviceEvent.DEVICE_EVENT_PROGRESS Or
                               DeviceEvent.DEVICE_EVENT_DEVINFO Or
                               DeviceEvent.DEVICE_EVENT_CLOCK

        ReDim m_Data(AladinDataSize)

        ' Created before the device opens; dc_device_dump later fills it with the memory image.
        Dim Buffer As IntPtr = dc_buffer_new(New UIntPtr(0))
        BWorker.ReportProgress(0, StatusMessage.Initialize)

        BWorker.ReportProgress(0, StatusMessage.DeviceOpen)
        m_Context = New LibdivecomputerContext
        If m_WriteToLogfile Then
            Try
                If File.Exists(m_Logfile) Then File.Delete(m_Logfile)
            Catch ex As Exception
            End Try
            m_Context.LogFunc = New LibdivecomputerContext.dc_logfunc_t(AddressOf LogCallback)
            m_Context.LogLevel = LibdivecomputerContext.eLogLevel.DC_LOGLEVEL_ALL
        End If

        Status = dc_device_open(m_Device, m_Context.m_Context, gotDescriptor.m_Descriptor, m_PortName)
        If Not ConfirmSuccess(m_Device, Status) Then Return Status

        m_DeviceType = dc_device_get_type(m_Device)

        Status = dc_device_set_events(m_Device, EventMask, eventCallback, ptrEvent)
        If Not ConfirmSuccess(m_Device, Status) Then Return Status

        ' dump data from device
        BWorker.ReportProgress(0, StatusMessage.DeviceForEach)
        ' One dump replaces per-dive callbacks: the Aladin memory comes back as a single block in
        ' m_Data, and DataBlockReceived is not raised.
        Status = dc_device_dump(m_Device, Buffer)
        If Not ConfirmSuccess(m_Device, Status) Then Return Status

        ' read device buffer data into arraybuffer
        Dim data As IntPtr = dc_buffer_get_data(Buffer)
        ' The size is converted through UInteger to Integer to size the managed copy: a 2049-byte
        ' dump gives ArrBytes(2048), 2049 elements. The copy has to finish before dc_buffer_free
        ' releases the storage.
        Dim size As UIntPtr = dc_buffer_get_size(Buffer)
        Dim length As Integer = CInt(CUInt(size))
        Dim ArrBytes(length - 1) As Byte

        ' copy to our arraybuffer for further processing
        Marshal.Copy(data, ArrBytes, 0, length)

        ' free the buffer
        dc_buffer_free(Buffer)

        m_Data = ArrBytes

        ' close the device
        BWorker.ReportProgress(100, StatusMessage.DeviceClose)
        Status = dc_device_close(m_Device)
        If Status <> DeviceStatusEnum.DC_STATUS_SUCCESS Then Return Status

        GC.KeepAlive(eventCallback)

        Return Status

    End Function

    Private Function DLUwatecMemomouse(ByVal Stoptime As UInteger) As DeviceStatusEnum

        ' scan eithin -> list devices
        ' get desired device descriptor
        Dim gotDescriptor As LibdivecomputerDescriptor = Nothing
        For Each gotDescriptor In GetDevices
            If gotDescriptor.Vendor = "Uwatec" AndAlso gotDescriptor.Product = "Memomouse" Then
                Exit For
            End If
        Next
        If gotDescriptor Is Nothing OrElse gotDescriptor.Product <> "Memomouse" Then
            Return DeviceStatusEnum.DC_STATUS_UNSUPPORTED
        End If

        Dim Status As DeviceStatusEnum
        Dim ptrEvent As IntPtr
        Dim eventCallback As New device_event_callback(AddressOf Me.EventCallback)
        Dim EventMask As UInteger = DeviceEvent.DEVICE_EVENT_WAITING Or
                               DeviceEvent.DEVICE_EVENT_PROGRESS Or
                               DeviceEvent.DEVICE_EVENT_DEVINFO Or
                               DeviceEvent.DEVICE_EVENT_CLOCK

        ' This preallocated array is replaced by the dump below, so m_Data ends with the dump's
        ' own length.
        ReDim m_Data(MemomouseDataSize)

        Dim Buffer As IntPtr = dc_buffer_new(New UIntPtr(0))

        BWorker.ReportProgress(0, StatusMessage.Initialize)

        ' open device
        BWorker.ReportProgress(0, StatusMessage.DeviceOpen)
        m_Context = New LibdivecomputerContext
        If m_WriteToLogfile Then
            Try
                If File.Exists(m_Logfile) Then File.Delete(m_Logfile)
            Catch ex As Exception
            End Try
            m_Context.LogFunc = New LibdivecomputerContext.dc_logfunc_t(AddressOf LogCallback)
            m_Context.LogLevel = LibdivecomputerContext.eLogLevel.DC_LOGLEVEL_ALL
        End If

        Status = dc_device_open(m_Device, m_Context.m_Context, gotDescriptor.m_Descriptor, m_PortName)
        If Not ConfirmSuccess(m_Device, Status) Then Return Status

        m_DeviceType = dc_device_get_type(m_Device)

        Status = dc_device_set_events(m_Device, EventMask, eventCallback, ptrEvent)
        ' dc_device_dump fills Buffer with the memory image, which is copied into m_Data below as
        ' in DLUwatecAladin.
        Status = dc_device_dump(m_Device, Buffer)
        If Not ConfirmSuccess(m_Device, Status) Then Return Status

        ' read device buffer data into arraybuffer
        Dim data As IntPtr = dc_buffer_get_data(Buffer)
        Dim size As UIntPtr = dc_buffer_get_size(Buffer)
        Dim length As Integer = CInt(CUInt(size))
        Dim ArrBytes(length - 1) As Byte

        Marshal.Copy(data, ArrBytes, 0, length)
        dc_buffer_free(Buffer)

        m_Data = ArrBytes

        If WriteToBinary Then
            ' Unlike the Smart path, the Memomouse file is created fresh and holds the whole dump
            ' in one write.
            WriteBinary(m_Data, FileMode.Create)
        End If

        ' close the device
        BWorker.ReportProgress(100, StatusMessage.DeviceClose)
        Status = dc_device_close(m_Device)
        If Status <> DeviceStatusEnum.DC_STATUS_SUCCESS Then Return Status

        GC.KeepAlive(eventCallback)

        Return Status

    End Function

    ''' <summary>
    ''' Downloads the device given by Desc with no descriptor lookup, handshake or binary file: each
    ''' dive goes out through UniversalCallback and DataBlockReceived.
    ''' </summary>
    Private Function DLUniversal(ByVal Desc As LibdivecomputerDescriptor) As DeviceStatusEnum
        Dim Status As DeviceStatusEnum

        Dim ptrEvent As IntPtr
        Dim eventCallback As New device_event_callback(AddressOf Me.EventCallback)
        Dim calledback As dive_callback = New dive_callback(AddressOf UniversalCallback)
        Dim EventMask As UInteger = DeviceEvent.DEVICE_EVENT_WAITING Or
                               DeviceEvent.DEVICE_EVENT_PROGRESS Or
                               DeviceEvent.DEVICE_EVENT_DEVINFO Or
                               DeviceEvent.DEVICE_EVENT_CLOCK

        BWorker.ReportProgress(0, StatusMessage.DeviceOpen)
        m_Context = New LibdivecomputerContext
        If m_WriteToLogfile Then
            Try
                If File.Exists(m_Logfile) Then File.Delete(m_Logfile)
            Catch ex As Exception
            End Try
            m_Context.LogFunc = New LibdivecomputerContext.dc_logfunc_t(AddressOf LogCallback)
            m_Context.LogLevel = LibdivecomputerContext.eLogLevel.DC_LOGLEVEL_ALL
        End If

        Status = dc_device_open(m_Device, m_Context.m_Context, Desc.m_Descriptor, m_PortName)
        If Not ConfirmSuccess(m_Device, Status) Then Return Status

        ' set event callback
        Status = dc_device_set_events(m_Device, EventMask, eventCallback, ptrEvent)
        If Not ConfirmSuccess(m_Device, Status) Then Return Status

        ' this is the real thing
        BWorker.ReportProgress(0, StatusMessage.DeviceForEach)
        Status = dc_device_foreach(m_Device, calledback, ptrEvent)
        If Not ConfirmSuccess(m_Device, Status) Then Return Status

        ' Both delegates stay reachable until enumeration ends. On success the device is not
        ' closed here and stays open in m_Device until CloseDevice is called.
        GC.KeepAlive(calledback)
        GC.KeepAlive(eventCallback)

        Return Status
    End Function

#End Region

#Region "Binaries"

    ''' <summary>
    ''' BinaryWriter.Write(Byte()) writes the raw bytes with no length prefix. Create makes or
    ''' truncates the file and Append adds to its end; an empty output path skips writing.
    ''' </summary>
    Private Sub WriteBinary(ByVal ArrBytes() As Byte, Optional ByVal fMode As FileMode = FileMode.Create)

        If m_BinaryOutputfile = "" Then Exit Sub

        Dim fs As FileStream = New FileStream(m_BinaryOutputfile, fMode, FileAccess.Write)
        Dim writer As BinaryWriter = New BinaryWriter(fs)
        writer.Write(ArrBytes)
        writer.Close()
        fs.Close()

    End Sub

    ''' <summary>
    ''' Replays a file written during a Smart download: 9 version bytes, then dive blocks back to
    ''' back. Each block is measured by peeking its first 8 bytes, taking the UInt32 at offset 4 as
    ''' the block's full length, rewinding and reading the whole block.
    ''' </summary>
    Private Sub ReadBinary(ByVal devType As DeviceTypeEnum)

        If m_BinaryInputfile = "" Then Exit Sub

        If Not File.Exists(m_BinaryInputfile) Then Exit Sub

        Dim fs As FileStream = New FileStream(m_BinaryInputfile, FileMode.Open, FileAccess.Read)
        Dim reader As BinaryReader = New BinaryReader(fs)
        Dim arrBytes() As Byte
        ' One-element array passed as the fingerprint, since the file stores none.
        ReDim arrBytes(0)
        Dim blockBytes() As Byte

        Select Case devType

            Case DeviceTypeEnum.DEVICE_TYPE_UWATEC_SMART

                m_Handshake = reader.ReadBytes(SmartVersionSize)
                RaiseEvent HandshakeReceived()

                Do While Not fs.Position >= fs.Length

                    blockBytes = reader.ReadBytes(8)
                    Dim length As Integer = CInt(BitConverter.ToUInt32(blockBytes, 4))
                    ' Example: if bytes 4 to 7 give 100, the position steps back 8 and the next
                    ' 100 bytes, header included, form one block raised through DataBlockReceived.
                    fs.Position -= 8
                    blockBytes = reader.ReadBytes(length)
                    RaiseEvent DataBlockReceived(blockBytes, arrBytes)

                Loop

        End Select

        reader.Close()
        fs.Close()

        ' Raised for every device type once the file was opened; a type with no Case here, such as
        ' Memomouse, reads nothing before it.
        RaiseEvent DownloadComplete(DeviceStatusEnum.DC_STATUS_SUCCESS)

    End Sub

#End Region

#End Region

#End Region

#Region "Thread"

    ''' <summary>
    ''' Runs on a thread-pool thread. A device type without a Case leaves Status at its default,
    ''' DC_STATUS_SUCCESS (0). The status becomes e.Result for BWorker_RunWorkerCompleted.
    ''' </summary>
    Private Sub BWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BWorker.DoWork

        Dim Status As DeviceStatusEnum

        If Not Univ Then
            Select Case CInt(e.Argument)
                Case DeviceTypeEnum.DEVICE_TYPE_REEFNET_SENSUSULTRA
                    Status = DLSensusUltra()
                Case DeviceTypeEnum.DEVICE_TYPE_UWATEC_SMART
                    Status = DLUwatecSmart(TimestampDate)
                Case DeviceTypeEnum.DEVICE_TYPE_UWATEC_ALADIN
                    Status = DLUwatecAladin()
                Case DeviceTypeEnum.DEVICE_TYPE_UWATEC_MEMOMOUSE
                    Status = DLUwatecMemomouse(CUInt(TimestampInt))
            End Select
        Else
            Dim Desc As LibdivecomputerDescriptor = CType(e.Argument, LibdivecomputerDescriptor)
            Status = DLUniversal(Desc)
        End If
        e.Result = Status

    End Sub

    ''' <summary>
    ''' Runs on the thread that called RunWorkerAsync when it has a synchronisation context, such as
    ''' a UI thread, so StatusUpdate handlers there can touch controls.
    ''' </summary>
    Private Sub BWorker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BWorker.ProgressChanged
        Dim Message As StatusMessage = CType(e.UserState, StatusMessage)
        RaiseEvent StatusUpdate(e.ProgressPercentage, Message)
    End Sub

    ''' <summary>
    ''' If DoWork threw, reading e.Result rethrows that exception wrapped in a
    ''' TargetInvocationException, so DownloadComplete is not raised.
    ''' </summary>
    Private Sub BWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BWorker.RunWorkerCompleted
        Dim Status As DeviceStatusEnum = CType(e.Result, DeviceStatusEnum)
        RaiseEvent DownloadComplete(Status)
    End Sub

#End Region

#End Region

End Class
End Namespace
