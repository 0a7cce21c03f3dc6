Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Namespace Controls.USB

Public Class DriveDetectorEventArgs
    Inherits EventArgs

    Public Enum eDeviceType
        COM
    End Enum

    Public Sub New(ByVal pDeviceType As eDeviceType)
        DeviceType = pDeviceType
    End Sub

    Public ReadOnly Property DeviceType As eDeviceType
End Class

''' <summary>
''' Raises DeviceArrived and DeviceRemoved when Windows reports a port device arriving or leaving.
''' The WM_DEVICECHANGE broadcasts reach a hidden top-level window that the detector makes itself.
''' </summary>
Public Class DriveDetector
    Inherits NativeWindow

    Private Const WM_DEVICECHANGE As Integer = &H219
    Private Const DBT_DEVICEARRIVAL As Integer = &H8000
    Private Const DBT_DEVICEREMOVECOMPLETE As Integer = &H8004
    Private Const DBT_DEVTYP_PORT As Integer = 3

    Public Event DeviceArrived(ByVal sender As Object, ByVal e As DriveDetectorEventArgs)
    Public Event DeviceRemoved(ByVal sender As Object, ByVal e As DriveDetectorEventArgs)

    Public Sub New()
        CreateHandle(New CreateParams)
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        If m.Msg = WM_DEVICECHANGE AndAlso m.LParam <> IntPtr.Zero Then
            ' The header's second field, dbch_devicetype, tells what kind of device it is.
            If Marshal.ReadInt32(m.LParam, 4) = DBT_DEVTYP_PORT Then
                Select Case m.WParam.ToInt32
                    Case DBT_DEVICEARRIVAL
                        RaiseEvent DeviceArrived(Me, New DriveDetectorEventArgs(DriveDetectorEventArgs.eDeviceType.COM))
                    Case DBT_DEVICEREMOVECOMPLETE
                        RaiseEvent DeviceRemoved(Me, New DriveDetectorEventArgs(DriveDetectorEventArgs.eDeviceType.COM))
                End Select
            End If
        End If
        MyBase.WndProc(m)
    End Sub
End Class

End Namespace
