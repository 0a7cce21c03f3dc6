' Wraps the native libdivecomputer parser so that one raw dive record from a dive computer becomes
' a start time, header values and a Logbook.ProfileBuilder profile. A caller picks the
' CreateParser overload that fits the arguments the device family needs. It then hands over the
' raw bytes with SetData, reads GetDateTime, GetHeaderValue and GetProfile, and ends with
' CloseParser. All of these share the single native handle held in Parser. GetProfile passes
' ParserCallback to the native sample loop, and the callback keeps the latest value of each sample
' kind in instance fields, writing one profile row whenever a depth sample arrives. That carried
' state belongs to the instance and is reset at the start of each GetProfile call.
Imports System.Runtime.InteropServices

Namespace Download
#Disable Warning BC42105 ' Funktion gibt auf allen Pfaden keinen Wert zurück.
Public Class LibdivecomputerParser
    ''' <summary>
    ''' Opaque native parser handle, written by whichever CreateParser overload matches the device
    ''' and released by CloseParser; every other native call takes it, so it must be set before
    ''' SetData or any read.
    ''' </summary>
    Private Parser As IntPtr
    ''' <summary>
    ''' The same builder instance is cleared and refilled by each GetProfile call and then returned,
    ''' so an earlier result refers to the object the next parse overwrites.
    ''' </summary>
    Private ProfileB As New Logbook.ProfileBuilder
    ''' <summary>
    ''' Dive handed to GetProfile, kept here so gas-change events raised during the native loop can
    ''' look up the matching tank through Import.ImportBase.GetTankID.
    ''' </summary>
    Private TempDive As Logbook.Dive
    ''' <summary>
    ''' Collects every time sample of the current profile; only the first two are read, to derive
    ''' the sample interval.
    ''' </summary>
    Private TimeValues As New List(Of Integer)
    ''' <summary>
    ''' The fields from here down carry the most recent value of each sample kind between callbacks,
    ''' because the native loop reports one value per call; ClearValues resets them all before a
    ''' profile is parsed.
    ''' </summary>
    Private DepthValue As Double
    Private TempValue As Double
    Private PresValue As Single
    Private TankID As Integer
    Private O2, He As Integer
    Private RBTValue As Integer
    Private WarningFlags As String
    Private Heartbeat As Integer
    Private Bearing As Integer
    Private Setpoint As Single
    Private CNS As Single
    Private PPO2 As Single
    Private DecoTime As Single
    Private StopTime As Single
    Private StopDepth As Single

    ''' <summary>
    ''' Sample kinds in native numbering, starting at 0 for DC_SAMPLE_TIME and counting up by one to
    ''' 12 for DC_SAMPLE_DECO; the values are implicit, so inserting or reordering a member shifts
    ''' every later number and breaks the matching in ParserCallback.
    ''' </summary>
    Private Enum dc_sample_type_t As Integer
        DC_SAMPLE_TIME
        DC_SAMPLE_DEPTH
        DC_SAMPLE_PRESSURE
        DC_SAMPLE_TEMPERATURE
        DC_SAMPLE_EVENT
        DC_SAMPLE_RBT
        DC_SAMPLE_HEARTBEAT
        DC_SAMPLE_BEARING
        DC_SAMPLE_VENDOR
        DC_SAMPLE_SETPOINT
        DC_SAMPLE_PPO2
        DC_SAMPLE_CNS
        ' <remarks>Note that future versions of libdivecomputer might add new
        ' fields to the samples, even if libdivecomputer itself has not started
        ' using it yet.  This will be done in a backwards compatible way: new
        ' sample types will be added, but the sample itself will remain unchanged.
        ' This implies that a generic sample processing routine will silently ignore
        ' new fields, until it has been updated to expose them.</remarks>
        DC_SAMPLE_DECO
    End Enum
    ''' <summary>
    ''' Event codes compared with event_type in ParserCallback, where only the two gas-change codes
    ''' are acted on; the values are implicit, so the member order must stay as it is.
    ''' </summary>
    Private Enum parser_sample_event_t As Integer
        SAMPLE_EVENT_NONE
        SAMPLE_EVENT_DECOSTOP           '  1
        SAMPLE_EVENT_RBT                '  2
        SAMPLE_EVENT_ASCENT             '  3
        SAMPLE_EVENT_CEILING            '  4
        SAMPLE_EVENT_WORKLOAD           '  5
        SAMPLE_EVENT_TRANSMITTER        '  6
        SAMPLE_EVENT_VIOLATION          '  7
        SAMPLE_EVENT_BOOKMARK           '  8
        SAMPLE_EVENT_SURFACE            '  9
        ' uwatec smart
        SAMPLE_EVENT_SAFETYSTOP         ' 10
        SAMPLE_EVENT_GASCHANGE          ' 11
        ' liquivision
        SAMPLE_EVENT_SAFETYSTOP_VOLUNTARY     ' 12
        SAMPLE_EVENT_SAFETYSTOP_MANDATORY     ' 13
        SAMPLE_EVENT_DEEPSTOP                 ' 14
        SAMPLE_EVENT_CEILING_SAFETYSTOP       ' 15
        SAMPLE_EVENT_UNKNOWN                  ' 16
        ' suunto solution, eon
        SAMPLE_EVENT_DIVETIME   ' 17
        SAMPLE_EVENT_MAXDEPTH   ' 18
        SAMPLE_EVENT_OLF        ' 19
        SAMPLE_EVENT_PO2        ' 20
        SAMPLE_EVENT_AIRTIME    ' 21
        ' suunto solution
        SAMPLE_EVENT_RGBM       ' 22
        SAMPLE_EVENT_HEADING    ' 23
        ' suunto d9
        SAMPLE_EVENT_TISSUELEVEL    ' 24
        ' suunto eon
        SAMPLE_EVENT_GASCHANGE2     ' 25
        ' oceanic atom 2.0
        SAMPLE_EVENT_NONSTOPTIME    ' 26
    End Enum
    ''' <summary>
    ''' Bit flags, so BEGIN is 1 and END is 2 and both can be set in one event_flags value at once.
    ''' </summary>
    Private Enum parser_sample_flags_t As Integer
        SAMPLE_FLAGS_NONE = 0
        SAMPLE_FLAGS_BEGIN = (1 << 0)
        SAMPLE_FLAGS_END = (1 << 1)
    End Enum

    Private Enum parser_sample_vendor_t As Integer
        SAMPLE_VENDOR_NONE
        SAMPLE_VENDOR_UWATEC_ALADIN     ' Uwatec Memomouse
        SAMPLE_VENDOR_UWATEC_SMART      ' Uwatec Smart
        SAMPLE_VENDOR_OCEANIC_VTPRO     ' Oceanic VT Pro
        SAMPLE_VENDOR_OCEANIC_VEO250    ' Oceanic VEO 250
        SAMPLE_VENDOR_OCEANIC_ATOM2     ' Oceanic Atom 2.0
    End Enum

    ''' <summary>
    ''' Water type codes as stored in dc_salinity_t.type, with fresh as 0 and salt as 1.
    ''' </summary>
    Private Enum dc_water_t As Integer
        DC_WATER_FRESH
        DC_WATER_SALT
        ' <remarks>Future versions of libdivecomputer might add new water types.
        ' This will be done in a backwards compatible way by reporting the closest
        ' match for old applications.</remarks>
    End Enum
    ''' <summary>
    ''' Parser family codes with PARSER_TYPE_NULL fixed at 0 and the rest following in order, up to
    ''' 18 for PARSER_TYPE_ATOMICS_COBALT.
    ''' </summary>
    Public Enum parser_type_t As Integer
        PARSER_TYPE_NULL = 0
        PARSER_TYPE_SUUNTO_SOLUTION
        PARSER_TYPE_SUUNTO_EON
        PARSER_TYPE_SUUNTO_VYPER
        PARSER_TYPE_SUUNTO_D9
        PARSER_TYPE_REEFNET_SENSUS
        PARSER_TYPE_REEFNET_SENSUSPRO
        PARSER_TYPE_REEFNET_SENSUSULTRA
        PARSER_TYPE_UWATEC_MEMOMOUSE
        PARSER_TYPE_UWATEC_SMART
        PARSER_TYPE_MARES_NEMO
        PARSER_TYPE_MARES_DARWIN
        PARSER_TYPE_MARES_ICONHD
        PARSER_TYPE_OCEANIC_VTPRO
        PARSER_TYPE_OCEANIC_VEO250
        PARSER_TYPE_OCEANIC_ATOM2
        PARSER_TYPE_HW_OSTC
        PARSER_TYPE_CRESSI_EDY
        PARSER_TYPE_ATOMICS_COBALT
    End Enum
    ''' <summary>
    ''' Header fields GetHeaderValue can request, numbered 0 to 6; this number is passed straight to
    ''' dc_parser_get_field, so the order must not change.
    ''' </summary>
    Public Enum parser_field_type_t As Integer
        DC_FIELD_DIVETIME
        DC_FIELD_MAXDEPTH
        DC_FIELD_AVGDEPTH
        DC_FIELD_GASMIX_COUNT
        DC_FIELD_GASMIX
        DC_FIELD_SALINITY
        DC_FIELD_ATMOSPHERIC
    End Enum
#Disable Warning IDE1006 ' Benennungsstile
    ''' <summary>
    ''' Matches the native date-time record of six consecutive 32-bit integers, which
    ''' dc_parser_get_datetime fills in place.
    ''' </summary>
    Private Structure dc_datetime_t
        Public year As Integer
        Public month As Integer
        Public day As Integer
        Public hour As Integer
        Public minute As Integer
        Public second As Integer
    End Structure
#Enable Warning IDE1006 ' Benennungsstile
    ''' <summary>
    ''' Layout of the native salinity field; GetHeaderValue has no case for DC_FIELD_SALINITY and
    ''' returns Nothing for it.
    ''' </summary>
    Private Structure dc_salinity_t
        Public type As dc_water_t
        Public density As Double
    End Structure
    ''' <summary>
    ''' Gas fractions filled by dc_parser_get_field for DC_FIELD_GASMIX; GetHeaderValue multiplies
    ''' oxygen and helium by 100, so 0.32 becomes 32.
    ''' </summary>
    Public Structure gasmix_t
        Public helium As Double
        Public oxygen As Double
        Public nitrogen As Double
    End Structure
    ''' <summary>
    ''' A 4-byte type, a 4-byte time and an 8-byte depth fill exactly the 16 bytes of
    ''' parser_sample_value_t, where this structure overlays offset 0 as the deco field.
    ''' </summary>
    Private Structure deco_t
        Public type As decotype
        Public time As UInt32
        Public depth As Double

        Enum decotype As Integer
            DC_DECO_NDL
            DC_DECO_SAFETYSTOP
            DC_DECO_DECOSTOP
            DC_DECO_DEEPSTOP
            ' <remarks>Future versions of libdivecomputer might add new types of deco
            ' stops.  In such cases, DC_DECO_DECOSTOP is used as a fallback for backwards
            ' compatibility.  This logic is implement in the public API.</remarks>
        End Enum
    End Structure
    ''' <summary>
    ''' Sequential form of a pressure sample; the same pair appears in the sample union as
    ''' pressure_tank at offset 0 and pressure_value at offset 8.
    ''' </summary>
    Private Structure sample_pressure_t
        Public tank As UInt32
        Public value As Double
    End Structure
    ''' <summary>
    ''' Four 32-bit words whose offsets 0, 4, 8 and 12 match event_type, event_time, event_flags and
    ''' event_value in the sample union.
    ''' </summary>
    Private Structure sample_event_t
        Public type As UInt32
        Public time As UInt32
        Public flags As UInt32
        Public value As UInt32
    End Structure
    ''' <summary>
    ''' Two 32-bit words followed by a pointer, matching vendor_type, vendor_size and vendor_data at
    ''' offsets 0, 4 and 8 in the sample union.
    ''' </summary>
    Private Structure sample_vendor_t
        Public type As UInt32
        Public size As UInt32
        Public data As IntPtr
    End Structure
    ''' <summary>
    ''' Mirrors the native sample value union: every field overlays the same 16 bytes, and the
    ''' dc_sample_type_t passed with it decides which one holds data. Reading depth for a time
    ''' sample, for instance, would reinterpret the time bits as a Double. The size covers the
    ''' largest members, which are the pressure pair, the four event words and deco.
    ''' </summary>
    <StructLayout(LayoutKind.Explicit, Size:=16)>
    Private Structure parser_sample_value_t
        <FieldOffset(0)> Public time As UInt32
        <FieldOffset(0)> Public depth As Double
        <FieldOffset(0)> Public pressure_tank As UInt32
        <FieldOffset(8)> Public pressure_value As Double
        <FieldOffset(0)> Public temperature As Double
        <FieldOffset(0)> Public event_type As UInt32
        <FieldOffset(4)> Public event_time As UInt32
        <FieldOffset(8)> Public event_flags As UInt32
        <FieldOffset(12)> Public event_value As UInt32
        <FieldOffset(0)> Public rbt As UInt32
        <FieldOffset(0)> Public heartbeat As UInt32
        <FieldOffset(0)> Public bearing As UInt32
        <FieldOffset(0)> Public vendor_type As UInt32
        <FieldOffset(4)> Public vendor_size As UInt32
        <FieldOffset(8)> Public vendor_data As IntPtr
        <FieldOffset(0)> Public setpoint As Double
        <FieldOffset(0)> Public ppo2 As Double
        <FieldOffset(0)> Public cns As Double
        <FieldOffset(0)> Public deco As deco_t
    End Structure
    ''' <summary>
    ''' Cdecl signature the native sample loop calls once per sample value, passing the union by
    ''' value together with the sample kind.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)>
    Private Delegate Sub dc_sample_callback_t(ByVal type As dc_sample_type_t,
                                                  ByVal value As parser_sample_value_t, ByVal userdata As IntPtr)
    ''' <summary>
    ''' Builds a parser from an open native device handle and writes the new handle through the
    ''' ByRef argument.
    ''' </summary>
    <DllImport("libdivecomputer-0.dll", EntryPoint:="dc_parser_new", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function dc_parser_new(ByRef parser As IntPtr, ByVal device As IntPtr) As Libdivecomputer.DeviceStatusEnum
    End Function
    ''' <summary>
    ''' Two overloads for one export: this one marshals a managed byte array as the data pointer,
    ''' while the next passes an unmanaged buffer address as it is.
    ''' </summary>
    <DllImport("libdivecomputer-0.dll", EntryPoint:="dc_parser_set_data", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function dc_parser_set_data(ByVal parser As IntPtr, ByVal data() As Byte, ByVal size As UInt32) As Libdivecomputer.DeviceStatusEnum
    End Function
    <DllImport("libdivecomputer-0.dll", EntryPoint:="dc_parser_set_data", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function dc_parser_set_data(ByVal parser As IntPtr, ByVal data As IntPtr, ByVal size As UInt32) As Libdivecomputer.DeviceStatusEnum
    End Function
    <DllImport("libdivecomputer-0.dll", EntryPoint:="dc_parser_get_datetime", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function dc_parser_get_datetime(ByVal parser As IntPtr, ByRef datetime As dc_datetime_t) As Libdivecomputer.DeviceStatusEnum
    End Function
    ''' <summary>
    ''' Three overloads of one export that differ only in the ByRef type the field is written into;
    ''' the overload must match the field's native type, which GetHeaderValue chooses per field.
    ''' </summary>
    <DllImport("libdivecomputer-0.dll", EntryPoint:="dc_parser_get_field", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function dc_parser_get_field(ByVal parser As IntPtr, ByVal type As parser_field_type_t, ByVal flags As UInt32, ByRef value As UInt32) As Libdivecomputer.DeviceStatusEnum
    End Function
    <DllImport("libdivecomputer-0.dll", EntryPoint:="dc_parser_get_field", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function dc_parser_get_field(ByVal parser As IntPtr, ByVal type As parser_field_type_t, ByVal flags As UInt32, ByRef value As Double) As Libdivecomputer.DeviceStatusEnum
    End Function
    <DllImport("libdivecomputer-0.dll", EntryPoint:="dc_parser_get_field", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function dc_parser_get_field(ByVal parser As IntPtr, ByVal type As parser_field_type_t, ByVal flags As UInt32, ByRef value As gasmix_t) As Libdivecomputer.DeviceStatusEnum
    End Function
    <DllImport("libdivecomputer-0.dll", EntryPoint:="dc_parser_samples_foreach", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function dc_parser_samples_foreach(ByVal parser As IntPtr, ByVal callback As dc_sample_callback_t, ByVal userdata As IntPtr) As Libdivecomputer.DeviceStatusEnum
    End Function
    <DllImport("libdivecomputer-0.dll", EntryPoint:="dc_parser_destroy", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function dc_parser_destroy(ByVal parser As IntPtr) As Libdivecomputer.DeviceStatusEnum
    End Function
    ''' <summary>
    ''' Family-specific creators, used when no device handle is available; each writes the new
    ''' handle through its ByRef first argument.
    ''' </summary>
    <DllImport("libdivecomputer-0.dll", EntryPoint:="cressi_edy_parser_create", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function cressi_edy_parser_create(ByRef parser As IntPtr, ByVal model As UInt32) As Libdivecomputer.DeviceStatusEnum
    End Function
    <DllImport("libdivecomputer-0.dll", EntryPoint:="hw_ostc_parser_create", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function hw_ostc_parser_create(ByRef parser As IntPtr, ByVal frog As UInt32) As Libdivecomputer.DeviceStatusEnum
    End Function
    <DllImport("libdivecomputer-0.dll", EntryPoint:="mares_iconhd_parser_create", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function mares_iconhd_parser_create(ByRef parser As IntPtr, ByVal model As UInt32) As Libdivecomputer.DeviceStatusEnum
    End Function
    <DllImport("libdivecomputer-0.dll", EntryPoint:="mares_nemo_parser_create", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function mares_nemo_parser_create(ByRef parser As IntPtr, ByVal model As UInt32) As Libdivecomputer.DeviceStatusEnum
    End Function
    <DllImport("libdivecomputer-0.dll", EntryPoint:="mares_darwin_parser_create", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function mares_darwin_parser_create(ByRef parser As IntPtr, ByVal model As UInt32) As Libdivecomputer.DeviceStatusEnum
    End Function
    <DllImport("libdivecomputer-0.dll", EntryPoint:="oceanic_atom2_parser_create", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function oceanic_atom2_parser_create(ByRef parser As IntPtr, ByVal model As UInt32) As Libdivecomputer.DeviceStatusEnum
    End Function
    <DllImport("libdivecomputer-0.dll", EntryPoint:="oceanic_veo250_parser_create", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function oceanic_veo250_parser_create(ByRef parser As IntPtr, ByVal model As UInt32) As Libdivecomputer.DeviceStatusEnum
    End Function
    <DllImport("libdivecomputer-0.dll", EntryPoint:="oceanic_vtpro_parser_create", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function oceanic_vtpro_parser_create(ByRef parser As IntPtr) As Libdivecomputer.DeviceStatusEnum
    End Function
    ''' <summary>
    ''' The Reefnet and Uwatec creators take devtime and systime, which are passed unchanged from
    ''' the CreateParser overloads that accept them.
    ''' </summary>
    <DllImport("libdivecomputer-0.dll", EntryPoint:="reefnet_sensus_parser_create", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function reefnet_sensus_parser_create(ByRef parser As IntPtr, ByVal devtime As UInt32, ByVal systime As Int64) As Libdivecomputer.DeviceStatusEnum
    End Function
    <DllImport("libdivecomputer-0.dll", EntryPoint:="reefnet_sensuspro_parser_create", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function reefnet_sensuspro_parser_create(ByRef parser As IntPtr, ByVal devtime As UInt32, ByVal systime As Int64) As Libdivecomputer.DeviceStatusEnum
    End Function
    <DllImport("libdivecomputer-0.dll", EntryPoint:="reefnet_sensusultra_parser_create", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function reefnet_sensusultra_parser_create(ByRef parser As IntPtr, ByVal devtime As UInt32, ByVal systime As Int64) As Libdivecomputer.DeviceStatusEnum
    End Function
    <DllImport("libdivecomputer-0.dll", EntryPoint:="suunto_d9_parser_create", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function suunto_d9_parser_create(ByRef parser As IntPtr, ByVal model As UInt32) As Libdivecomputer.DeviceStatusEnum
    End Function
    <DllImport("libdivecomputer-0.dll", EntryPoint:="suunto_eon_parser_create", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function suunto_eon_parser_create(ByRef parser As IntPtr, ByVal spyder As Integer) As Libdivecomputer.DeviceStatusEnum
    End Function
    <DllImport("libdivecomputer-0.dll", EntryPoint:="suunto_solution_parser_create", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function suunto_solution_parser_create(ByRef parser As IntPtr) As Libdivecomputer.DeviceStatusEnum
    End Function
    <DllImport("libdivecomputer-0.dll", EntryPoint:="suunto_vyper_parser_create", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function suunto_vyper_parser_create(ByRef parser As IntPtr) As Libdivecomputer.DeviceStatusEnum
    End Function
    <DllImport("libdivecomputer-0.dll", EntryPoint:="uwatec_memomouse_parser_create", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function uwatec_memomouse_parser_create(ByRef parser As IntPtr, ByVal devtime As UInt32, ByVal systime As Int64) As Libdivecomputer.DeviceStatusEnum
    End Function
    <DllImport("libdivecomputer-0.dll", EntryPoint:="uwatec_smart_parser_create", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function uwatec_smart_parser_create(ByRef parser As IntPtr, ByVal model As UInt32, ByVal devtime As UInt32, ByVal systime As Int64) As Libdivecomputer.DeviceStatusEnum
    End Function
    <DllImport("libdivecomputer-0.dll", EntryPoint:="atomics_cobalt_parser_create", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function atomics_cobalt_parser_create(ByRef parser As IntPtr) As Libdivecomputer.DeviceStatusEnum
    End Function
    ''' <summary>
    ''' Builds the parser from an already open native device, so no device type needs to be chosen
    ''' here.
    ''' </summary>
    Public Sub CreateParser(ByVal Device As IntPtr)
        dc_parser_new(Parser, Device)
    End Sub
    ''' <summary>
    ''' Handles families whose native creator takes no extra arguments; a type that matches no case
    ''' leaves Parser as it was.
    ''' </summary>
    Public Sub CreateParser(ByVal DType As Libdivecomputer.DeviceTypeEnum)
        Select Case DType
            Case Libdivecomputer.DeviceTypeEnum.DEVICE_TYPE_SUUNTO_SOLUTION
                suunto_solution_parser_create(Parser)
            Case Libdivecomputer.DeviceTypeEnum.DEVICE_TYPE_SUUNTO_VYPER
                suunto_vyper_parser_create(Parser)
            Case Libdivecomputer.DeviceTypeEnum.DEVICE_TYPE_OCEANIC_VTPRO
                oceanic_vtpro_parser_create(Parser)
            Case Libdivecomputer.DeviceTypeEnum.DEVICE_TYPE_ATOMICS_COBALT
                atomics_cobalt_parser_create(Parser)
        End Select
    End Sub
    ''' <summary>
    ''' Handles families whose creator needs devtime and systime; Aladin and Memomouse share the
    ''' Memomouse parser.
    ''' </summary>
    Public Sub CreateParser(ByVal DType As Libdivecomputer.DeviceTypeEnum, ByVal devtime As UInt32, ByVal systime As Int64)
        Select Case DType
            Case Libdivecomputer.DeviceTypeEnum.DEVICE_TYPE_REEFNET_SENSUS
                reefnet_sensus_parser_create(Parser, devtime, systime)
            Case Libdivecomputer.DeviceTypeEnum.DEVICE_TYPE_REEFNET_SENSUSPRO
                reefnet_sensuspro_parser_create(Parser, devtime, systime)
            Case Libdivecomputer.DeviceTypeEnum.DEVICE_TYPE_REEFNET_SENSUSULTRA
                reefnet_sensusultra_parser_create(Parser, devtime, systime)
            Case Libdivecomputer.DeviceTypeEnum.DEVICE_TYPE_UWATEC_ALADIN, Libdivecomputer.DeviceTypeEnum.DEVICE_TYPE_UWATEC_MEMOMOUSE
                uwatec_memomouse_parser_create(Parser, devtime, systime)
        End Select
    End Sub
    ''' <summary>
    ''' Handles families that need a model number; several types share one parser: OSTC and Frog,
    ''' Edy and N2ition3, Nemo and Puck, and Vyper2 and D9.
    ''' </summary>
    Public Sub CreateParser(ByVal DType As Libdivecomputer.DeviceTypeEnum, ByVal model As UInt32)
        Select Case DType
            Case Libdivecomputer.DeviceTypeEnum.DEVICE_TYPE_HW_OSTC, Libdivecomputer.DeviceTypeEnum.DEVICE_TYPE_HW_FROG
                hw_ostc_parser_create(Parser, model)
            Case Libdivecomputer.DeviceTypeEnum.DEVICE_TYPE_MARES_DARWIN
                mares_darwin_parser_create(Parser, model)
            Case Libdivecomputer.DeviceTypeEnum.DEVICE_TYPE_CRESSI_EDY, Libdivecomputer.DeviceTypeEnum.DEVICE_TYPE_ZEAGLE_N2ITION3
                cressi_edy_parser_create(Parser, model)
            Case Libdivecomputer.DeviceTypeEnum.DEVICE_TYPE_MARES_NEMO, Libdivecomputer.DeviceTypeEnum.DEVICE_TYPE_MARES_PUCK
                mares_nemo_parser_create(Parser, model)
            Case Libdivecomputer.DeviceTypeEnum.DEVICE_TYPE_OCEANIC_ATOM2
                oceanic_atom2_parser_create(Parser, model)
            Case Libdivecomputer.DeviceTypeEnum.DEVICE_TYPE_OCEANIC_VEO250
                oceanic_veo250_parser_create(Parser, model)
            Case Libdivecomputer.DeviceTypeEnum.DEVICE_TYPE_SUUNTO_VYPER2, Libdivecomputer.DeviceTypeEnum.DEVICE_TYPE_SUUNTO_D9
                suunto_d9_parser_create(Parser, model)
            Case Libdivecomputer.DeviceTypeEnum.DEVICE_TYPE_SUUNTO_EON
                ' The EON creator takes a signed Integer, so CInt converts the model and throws
                ' OverflowException for values above Int32.MaxValue.
                suunto_eon_parser_create(Parser, CInt(model))
            Case Libdivecomputer.DeviceTypeEnum.DEVICE_TYPE_MARES_ICONHD
                mares_iconhd_parser_create(Parser, model)
        End Select
    End Sub
    ''' <summary>
    ''' Only Uwatec Smart needs model, devtime and systime together; any other type leaves Parser as
    ''' it was.
    ''' </summary>
    Public Sub CreateParser(ByVal DType As Libdivecomputer.DeviceTypeEnum, ByVal model As UInt32, ByVal devtime As UInt32, ByVal systime As Int64)
        Select Case DType
            Case Libdivecomputer.DeviceTypeEnum.DEVICE_TYPE_UWATEC_SMART
                uwatec_smart_parser_create(Parser, model, devtime, systime)
        End Select

    End Sub
    ''' <summary>
    ''' Hands the raw dive record to the native parser; it must follow a CreateParser call and come
    ''' before any read.
    ''' </summary>
    Public Sub SetData(ByRef data() As Byte, ByRef size As UInt32)
        dc_parser_set_data(Parser, data, size)
    End Sub
    Public Sub SetData(ByRef address As IntPtr, ByRef size As UInt32)
        dc_parser_set_data(Parser, address, size)
    End Sub
    ''' <summary>
    ''' Releases the native parser; Parser still holds the old handle value afterwards, so no other
    ''' member may be called until a CreateParser overload runs again.
    ''' </summary>
    Public Sub CloseParser()
        dc_parser_destroy(Parser)
    End Sub
    ''' <summary>
    ''' The dive's start on the whole minute, as the logbook keeps it (the seconds are dropped);
    ''' False when the library cannot give it.
    ''' </summary>
    Public Function GetDateTime(ByRef DateTime As DateTime) As Boolean
        Dim Value As dc_datetime_t
        If dc_parser_get_datetime(Parser, Value) <> Libdivecomputer.DeviceStatusEnum.DC_STATUS_SUCCESS Then Return False
        ' A month, day, hour or minute out of range makes the DateTime constructor throw
        ' ArgumentOutOfRangeException instead of returning False.
        DateTime = New DateTime(Value.year, Value.month, Value.day, Value.hour, Value.minute, 0)
        Return True
    End Function
    ''' <summary>
    ''' Passes flags 0, which for DC_FIELD_GASMIX also becomes tank number 0.
    ''' </summary>
    Public Function GetHeaderValue(FieldType As parser_field_type_t) As Object
        Return GetHeaderValue(FieldType, 0UI)
    End Function
    ''' <summary>
    ''' Chooses the ByRef type by field and returns the result boxed: UInt32 for dive time and
    ''' gas-mix count, Double for maximum and average depth, a Logbook.Tank for a gas mix, and
    ''' Nothing for salinity, atmospheric pressure or anything else. Callers must unbox with the
    ''' matching type.
    ''' </summary>
    Public Function GetHeaderValue(FieldType As parser_field_type_t, ByVal Flags As UInt32) As Object
        Select Case FieldType
            Case parser_field_type_t.DC_FIELD_DIVETIME, parser_field_type_t.DC_FIELD_GASMIX_COUNT
                Dim value As UInt32
                dc_parser_get_field(Parser, FieldType, Flags, value)
                Return value
            Case parser_field_type_t.DC_FIELD_MAXDEPTH, parser_field_type_t.DC_FIELD_AVGDEPTH
                Dim value As Double
                dc_parser_get_field(Parser, FieldType, Flags, value)
                Return value
            Case parser_field_type_t.DC_FIELD_GASMIX
                Dim value As gasmix_t
                dc_parser_get_field(Parser, FieldType, Flags, value)
                ' Flags is both the gas index the library reads and the tank number; oxygen 0.21
                ' and helium 0.35 give a tank with 21 and 35.
                Return New Logbook.Tank(CInt(Flags), "", CSng(value.oxygen * 100), CSng(value.helium * 100))
            Case Else
                Return Nothing
        End Select
    End Function
    Public Function GetProfile(ByRef pDive As Logbook.Dive) As Logbook.ProfileBuilder
        ' Held in a local for the whole call so the delegate, and the function pointer marshalled
        ' from it, stay reachable while native code may still call it; the GC.KeepAlive below ends
        ' that span.
        Dim cb As dc_sample_callback_t = AddressOf ParserCallback
        ' Carried values and the builder are reset before the loop so nothing from an earlier dive
        ' reaches this profile; TempDive is set before the loop because gas-change events need it.
        ClearValues()
        ProfileB.Clear()
        TempDive = pDive
        Try
            ' Runs ParserCallback synchronously for each sample value; any exception caught here
            ' is dropped, and the rows built up to that point are still finished and returned
            ' below.
            dc_parser_samples_foreach(Parser, cb, IntPtr.Zero)
        Catch ex As Exception

        End Try

        ' The interval is the gap between the first two time samples, so times 0 and 10 give 10;
        ' with fewer than two time samples the interval is not set here.
        If TimeValues.Count > 1 Then ProfileB.Interval = TimeValues.Item(1) - TimeValues.Item(0)
        ' These steps run only after the native loop returns, so they see the complete set of
        ' rows.
        ProfileB.EnsureZeroDepthEnd()
        ProfileB.FixZeroValuesAtStart()
        ProfileB.CalcValues()
        ' Keeps the callback delegate from being collected before this point, while native code
        ' may still hold its function pointer.
        GC.KeepAlive(cb)
        Return ProfileB
    End Function
    ''' <summary>
    ''' Called from native code for each sample value. Kinds other than depth only update fields,
    ''' and a depth sample writes one full row from the current field values. Values reported after
    ''' the depth within a time step therefore land in the next row, and a value that is not
    ''' reported again repeats in later rows.
    ''' </summary>
    Private Sub ParserCallback(ByVal type As dc_sample_type_t, ByVal value As parser_sample_value_t, ByVal userdata As IntPtr)
        Select Case type
            Case dc_sample_type_t.DC_SAMPLE_TIME
                ' Times are only gathered for the interval; rows are written in arrival order, not
                ' keyed by time.
                TimeValues.Add(CInt(value.time))
            Case dc_sample_type_t.DC_SAMPLE_DEPTH
                ' Each depth sample produces one row through five appends; the arguments given as
                ' literal 0 carry no sample data from this parser.
                ProfileB.Append1(CSng(value.depth), WarningFlags)
                ProfileB.Append2(CSng(TempValue), PresValue, TankID, RBTValue)
                ProfileB.Append3(0, 0, Heartbeat, Bearing)
                ProfileB.Append4(CInt(DecoTime), CInt(StopTime), CInt(StopDepth))
                ProfileB.Append5(PPO2, 0, 0, 0, CNS, Setpoint)
                ' Warning flags belong to a single row, so they go back to the same start value
                ' ClearValues uses right after the row is written.
                WarningFlags = "00000"
            Case dc_sample_type_t.DC_SAMPLE_EVENT
                Select Case value.event_type
                    Case parser_sample_event_t.SAMPLE_EVENT_GASCHANGE
                        ' On a little-endian machine the low 16 bits of event_value become O2, and
                        ' helium is forced to 0 for this event kind.
                        Dim bGas() As Byte = BitConverter.GetBytes(value.event_value)
                        O2 = BitConverter.ToUInt16(bGas, 0)
                        He = 0
                        ' TankID then stays on every later row until another gas change replaces
                        ' it.
                        TankID = Import.ImportBase.GetTankID(TempDive, O2, He)
                    Case parser_sample_event_t.SAMPLE_EVENT_GASCHANGE2
                        ' On a little-endian machine, event_value 2293781 (35 × 65536 + 21) gives
                        ' O2 = 21 and He = 35.
                        Dim bGas() As Byte = BitConverter.GetBytes(value.event_value)
                        O2 = BitConverter.ToUInt16(bGas, 0)
                        He = BitConverter.ToUInt16(bGas, 2)
                        TankID = Import.ImportBase.GetTankID(TempDive, O2, He)
                End Select
            Case dc_sample_type_t.DC_SAMPLE_TEMPERATURE
                ' Readings of 0 or below are skipped and the previous temperature carries on, so
                ' 24.5 followed by 0 keeps 24.5.
                If value.temperature > 0 Then
                    TempValue = value.temperature
                End If
            Case dc_sample_type_t.DC_SAMPLE_PRESSURE
                ' Pressures from every tank update the same PresValue, since pressure_tank is not
                ' read; readings of 0 or below are skipped.
                If value.pressure_value > 0 Then
                    PresValue = CSng(value.pressure_value)
                End If
            Case dc_sample_type_t.DC_SAMPLE_RBT
                RBTValue = CInt(value.rbt)
            Case dc_sample_type_t.DC_SAMPLE_HEARTBEAT
                Heartbeat = CInt(value.heartbeat)
            Case dc_sample_type_t.DC_SAMPLE_BEARING
                Bearing = CInt(value.bearing)
            Case dc_sample_type_t.DC_SAMPLE_SETPOINT
                Setpoint = CSng(value.setpoint)
            Case dc_sample_type_t.DC_SAMPLE_CNS
                ' The value is multiplied by 100, so 0.35 becomes 35.
                CNS = CSng(value.cns * 100)
            Case dc_sample_type_t.DC_SAMPLE_PPO2
                PPO2 = CSng(value.ppo2)
            Case dc_sample_type_t.DC_SAMPLE_DECO
                ' Safety-stop deco samples match no case here and leave the previous deco values
                ' in place.
                Select Case value.deco.type
                    Case deco_t.decotype.DC_DECO_NDL
                        ' Time is divided by 60 as a floating value, so 450 gives 7.5. Append4
                        ' later applies CInt, which rounds half to even: 7.5 becomes 8 and 2.5
                        ' (from 150) becomes 2.
                        DecoTime = CSng(value.deco.time / 60)
                        StopTime = 0
                        StopDepth = CSng(value.deco.depth)
                    Case deco_t.decotype.DC_DECO_DECOSTOP, deco_t.decotype.DC_DECO_DEEPSTOP
                        DecoTime = 0
                        StopTime = CSng(value.deco.time / 60)
                        StopDepth = CSng(value.deco.depth)
                End Select
        End Select
    End Sub
    ''' <summary>
    ''' Restores the start state used before each profile: every carried value becomes 0 except O2,
    ''' which starts at 21, and WarningFlags, which starts at "00000"; TankID starts at 0 rather
    ''' than from a tank lookup.
    ''' </summary>
    Private Sub ClearValues()
        TimeValues.Clear()
        DepthValue = 0
        TempValue = 0
        PresValue = 0
        TankID = 0
        RBTValue = 0
        O2 = 21
        He = 0
        WarningFlags = "00000"
        Heartbeat = 0
        Bearing = 0
        Setpoint = 0
        CNS = 0
        PPO2 = 0
        DecoTime = 0
        StopTime = 0
        StopDepth = 0
    End Sub
End Class
#Enable Warning BC42105 ' Funktion gibt auf allen Pfaden keinen Wert zurück.
End Namespace
