' Wraps a native libdivecomputer context. The constructor has dc_context_new fill m_Context, and
' the two write-only properties pass a log level and a log callback to that handle. m_Context is
' Friend, so other classes in the assembly can pass the same handle to further native calls.
Imports System.Runtime.InteropServices

Namespace Download
Public Class LibdivecomputerContext
    Friend m_Context As IntPtr
    <DllImport("libdivecomputer-0.dll", CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)> Private Shared Function dc_context_new(ByRef context As IntPtr) As Libdivecomputer.DeviceStatusEnum
    End Function
    <DllImport("libdivecomputer-0.dll", CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)> Private Shared Function dc_context_free(ByVal context As IntPtr) As Libdivecomputer.DeviceStatusEnum
    End Function
    <DllImport("libdivecomputer-0.dll", CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)> Private Shared Function dc_context_set_loglevel(ByVal context As IntPtr, ByVal loglevel As eLogLevel) As Libdivecomputer.DeviceStatusEnum
    End Function
    <DllImport("libdivecomputer-0.dll", CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)> Private Shared Function dc_context_set_logfunc(ByVal context As IntPtr, ByVal logfunc As dc_logfunc_t, ByVal userdata As IntPtr) As Libdivecomputer.DeviceStatusEnum
    End Function

    Public Sub New()
        dc_context_new(m_Context)
    End Sub

    Public WriteOnly Property LogLevel As eLogLevel
        Set(value As eLogLevel)
            dc_context_set_loglevel(m_Context, value)
        End Set
    End Property
    Public WriteOnly Property LogFunc As dc_logfunc_t
        Set(value As dc_logfunc_t)
            ' Userdata is always IntPtr.Zero. The delegate is not stored here, so the caller must
            ' keep a reference to it for as long as native code may call it.
            dc_context_set_logfunc(m_Context, value, IntPtr.Zero)
        End Set
    End Property

    ''' <summary>
    ''' Values count up from zero in declaration order and are passed to native code as integers, so
    ''' this order must match the native log levels.
    ''' </summary>
    Public Enum eLogLevel
        DC_LOGLEVEL_NONE
        DC_LOGLEVEL_ERROR
        DC_LOGLEVEL_WARNING
        DC_LOGLEVEL_INFO
        DC_LOGLEVEL_DEBUG
        DC_LOGLEVEL_ALL
    End Enum
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> Public Delegate Sub dc_logfunc_t(ByVal context As IntPtr, ByVal loglevel As eLogLevel, ByVal file As String, ByVal line As UInteger, ByVal [function] As String, ByVal message As String, ByVal userdata As IntPtr)
End Class
End Namespace
