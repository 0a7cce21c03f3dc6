Imports System.Runtime.InteropServices

Namespace Download
''' <summary>
''' One dive computer the native library supports: vendor, product, family and the native
''' descriptor handle that dc_device_open takes.
''' </summary>
Public Class LibdivecomputerDescriptor
    ''' <summary>
    ''' This is the native pointer handed out by the iterator. Each property reads it again through
    ''' the native library on every access.
    ''' </summary>
    Friend m_Descriptor As IntPtr
    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> Private Shared Function dc_descriptor_iterator(ByRef iterator As IntPtr) As Libdivecomputer.DeviceStatusEnum
    End Function
    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> Private Shared Function dc_iterator_next(ByVal iterator As IntPtr, ByRef item As IntPtr) As Libdivecomputer.DeviceStatusEnum
    End Function
    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> Private Shared Function dc_iterator_free(ByVal iterator As IntPtr) As Libdivecomputer.DeviceStatusEnum
    End Function
    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> Private Shared Function dc_descriptor_get_vendor(ByVal descriptor As IntPtr) As IntPtr
    End Function
    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> Private Shared Function dc_descriptor_get_product(ByVal descriptor As IntPtr) As IntPtr
    End Function
    <DllImport("libdivecomputer-0.dll", CallingConvention:=CallingConvention.Cdecl)> Private Shared Function dc_descriptor_get_type(ByVal descriptor As IntPtr) As Libdivecomputer.eDeviceFamily
    End Function

    ''' <summary>
    ''' Private, so objects are only made from iterator results in GetDevices.
    ''' </summary>
    Private Sub New(ByVal Descriptor As IntPtr)
        m_Descriptor = Descriptor
    End Sub

    Public ReadOnly Property Vendor As String
        Get
            ' PtrToStringAnsi returns Nothing when the library gives a null pointer.
            Return Marshal.PtrToStringAnsi(dc_descriptor_get_vendor(m_Descriptor))
        End Get
    End Property

    Public ReadOnly Property Product As String
        Get
            Return Marshal.PtrToStringAnsi(dc_descriptor_get_product(m_Descriptor))
        End Get
    End Property

    Public ReadOnly Property Type As Libdivecomputer.eDeviceFamily
        Get
            Return dc_descriptor_get_type(m_Descriptor)
        End Get
    End Property

    ''' <summary>
    ''' Every descriptor the library lists, in its order. The handles stay valid for the download.
    ''' </summary>
    Public Shared Function GetDevices() As List(Of LibdivecomputerDescriptor)
        Dim Devices As New List(Of LibdivecomputerDescriptor)
        Dim Iterator As IntPtr
        Dim Descriptor As IntPtr
        ' If the iterator cannot be created, an empty list comes back.
        If dc_descriptor_iterator(Iterator) <> Libdivecomputer.DeviceStatusEnum.DC_STATUS_SUCCESS Then Return Devices
        ' The loop ends at the first status other than success, which is also how the end of the
        ' list is reported.
        Do While dc_iterator_next(Iterator, Descriptor) = Libdivecomputer.DeviceStatusEnum.DC_STATUS_SUCCESS
            Devices.Add(New LibdivecomputerDescriptor(Descriptor))
        Loop
        ' Only the iterator is freed. The descriptor handles stay with the returned objects.
        dc_iterator_free(Iterator)
        Return Devices
    End Function
End Class
End Namespace
