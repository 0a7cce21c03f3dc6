' Shared Windows helpers with no instance state. Version checks read Environment.OSVersion, while
' theme and glass checks call uxtheme and dwmapi directly. Serial ports come from the framework
' and are sorted by their number, and Bluetooth ports are found by asking QueryDosDevice what
' device each COM name maps to. The remaining helpers add a file to the shell's recent documents,
' look for a .NET Framework folder under the Windows directory, and turn a Win32 icon into a WPF
' bitmap.
Namespace Tools
Public Class SystemTools

#Region "API"

    ''' <summary>
    ''' Fills lpTargetPath with the device path behind lpDeviceName and returns the character count,
    ''' or 0 if the name does not resolve.
    ''' </summary>
    Private Declare Function QueryDosDevice Lib "kernel32.dll" (ByVal lpDeviceName As String, ByVal lpTargetPath As System.Text.StringBuilder, ByVal ucchMax As Integer) As UInt32

    Private Declare Unicode Function IsThemeActive Lib "uxtheme.dll" Alias "IsThemeActive" () As Integer
    Private Declare Unicode Function IsAppThemed Lib "uxtheme.dll" Alias "IsAppThemed" () As Integer
    ''' <summary>
    ''' dwmapi.dll exists only from major version 6 on, so GlassIsEnabled checks the version before
    ''' calling this.
    ''' </summary>
    Private Declare Sub DwmIsCompositionEnabled Lib "dwmapi.dll" (ByRef pfEnabled As Boolean)

    Private Declare Function SetForegroundWindow Lib "User32.dll" (ByVal hWnd As IntPtr) As Boolean 'Setzt das Fenster in den Vordergrund
    Private Declare Function AttachThreadInput Lib "User32.dll" (ByVal idAttach As IntPtr, ByVal idAttachTo As IntPtr, ByVal fAttach As Boolean) As Integer
    Private Declare Function GetForegroundWindow Lib "User32.dll" () As IntPtr 'ermittelt die oberste Fensterhandle
    Private Declare Function GetWindowThreadProcessId Lib "User32.dll" (ByVal hwnd As IntPtr, ByVal lpdwProcessId As IntPtr) As IntPtr

#End Region

#Region "OS/Version"

    ''' <summary>
    ''' Only the major number counts, so 6.0 and 10.0 give True and 5.1 gives False.
    ''' </summary>
    Public Shared Function RunsOnVista() As Boolean
        If Environment.OSVersion.Version.Major < 6 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Needs version 6.1 or higher, e.g. 6.1 and 10.0 give True and 6.0 gives False.
    ''' </summary>
    Public Shared Function RunsOnWin7() As Boolean
        If Environment.OSVersion.Version.Major < 6 Then
            Return False
        End If
        ' The minor check applies only when the major is exactly 6, so a later major such as 10
        ' with minor 0 still passes.
        If Environment.OSVersion.Version.Major = 6 AndAlso Environment.OSVersion.Version.Minor < 1 Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Needs version 6.2 or higher, e.g. 6.2 and 10.0 give True and 6.1 gives False.
    ''' </summary>
    Public Shared Function RunsOnWin8() As Boolean
        If Environment.OSVersion.Version.Major < 6 Then
            Return False
        End If
        If Environment.OSVersion.Version.Major = 6 AndAlso Environment.OSVersion.Version.Minor < 2 Then
            Return False
        End If
        Return True
    End Function

    Public Shared Function ThemeIsActive() As Boolean
        ' The API returns a Win32 BOOL, where any nonzero value means true.
        If IsThemeActive() = 0 Then Return False Else Return True
    End Function

    Public Shared Function AppIsThemed() As Boolean
        If IsAppThemed() = 0 Then Return False Else Return True
    End Function

    Public Shared Function GlassIsEnabled() As Boolean
        If Not Environment.OSVersion.Version.Major >= 6 Then Return False
        Dim result As Boolean = False
        ' The flag comes back through the ByRef argument; result starts as False, and that is
        ' returned unless the call sets it.
        DwmIsCompositionEnabled(result)
        Return result
    End Function

    ''' <summary>
    ''' Maps platform, major and minor to a name; any combination not listed, such as 6.2 or major
    ''' 10, gives "Unknown".
    ''' </summary>
    Public Shared Function GetWindowsVersion() As String
        Dim OS As OperatingSystem = Environment.OSVersion
        With OS
            Select Case .Platform
                Case PlatformID.Win32Windows
                    ' The Win32Windows branch looks only at the minor number: 0 is 95, 10 is 98
                    ' and 90 is Me.
                    Select Case .Version.Minor
                        Case 0
                            Return "Windows 95"
                        Case 10
                            If .Version.Revision.ToString = "2222A" Then
                                Return "Windows 98 Second Edition"
                            Else
                                Return "Windows 98"
                            End If
                        Case 90
                            Return "Windows Me"
                        Case Else
                            Return "Unknown"
                    End Select
                Case PlatformID.Win32NT
                    Select Case .Version.Major
                        Case 3
                            Return "Windows NT 3.51"
                        Case 4
                            Return "Windows NT 4.0"
                        Case 5
                            Select Case .Version.Minor
                                Case 0
                                    Return "Windows 2000"
                                Case 1
                                    Return "Windows XP"
                                Case 2
                                    Return "Windows Server 2003"
                                Case Else
                                    Return "Unknown"
                            End Select
                        Case 6
                            Select Case .Version.Minor
                                Case 0
                                    Return "Windows Vista"
                                Case 1
                                    Return "Windows 7"
                                Case Else
                                    Return "Unknown"
                            End Select
                        Case Else
                            Return "Unknown"
                    End Select
                Case Else
                    Return "Unknown"
            End Select
        End With
    End Function

#End Region

#Region "GetPorts"

    ''' <summary>
    ''' Orders ports by number instead of by text, e.g. COM1, COM10, COM2 becomes COM1, COM2, COM10.
    ''' </summary>
    Public Shared Function GetPortNames() As String()

        Dim Ports() As String = IO.Ports.SerialPort.GetPortNames

        ' With no ports UBound is -1, so PortNumbers is empty, the loop is skipped and an empty
        ' array is returned.
        Dim PortNumbers(UBound(Ports)) As Integer
        For i As Integer = 0 To UBound(Ports)
            Dim p As String = Ports(i)
            ' Group 1 holds the digits after the leading letters, e.g. "COM12" gives 12; a name
            ' without digits gives an empty group, which CInt cannot convert, so it throws.
            PortNumbers(i) = CInt(System.Text.RegularExpressions.Regex.Matches(p, "(?:[A-Za-z]*)(\d*)")(0).Groups(1).Value)
        Next

        ' Sorting keys and items together keeps each name paired with its parsed number.
        Array.Sort(PortNumbers, Ports)

        Return Ports

    End Function

    ''' <summary>
    ''' Probes only COM1 to COM50, so higher port numbers are never reported; a port counts as
    ''' Bluetooth when its device path contains "BthModem".
    ''' </summary>
    Public Shared Function GetBluetoothPortNames() As String()

        Dim ListBP As List(Of String) = New List(Of String)
        Dim TargetPath As New System.Text.StringBuilder(250)

        For i As Integer = 1 To 50
            Dim PortName As String = "COM" & i.ToString
            ' A result of 0 means no device has that name, so the port is skipped.
            If QueryDosDevice(PortName, TargetPath, TargetPath.Capacity) > 0 Then
                If TargetPath.ToString.Contains("BthModem") Then ListBP.Add(PortName)
            End If
        Next

        Return ListBP.ToArray

    End Function

#End Region

#Region "RecentDocuments"

    Private Declare Sub SHAddToRecentDocs Lib "shell32.dll" (ByVal flag As ShellAddToRecentDocsFlags, ByVal path As String)

    Public Shared Sub AddToRecentDocs(Path As String)
        ' The Path flag tells the shell that the second argument is a file path string, not an
        ' item ID list.
        SHAddToRecentDocs(ShellAddToRecentDocsFlags.Path, Path)
    End Sub

    Private Enum ShellAddToRecentDocsFlags
        Pidl = 1
        Path = 2
    End Enum

#End Region

#Region "Framework"

    ''' <summary>
    ''' Searches the Framework folder for a subdirectory whose first four characters equal
    ''' "v&lt;major&gt;.&lt;minor&gt;", e.g. 2 and 0 give "v2.0", which matches "v2.0.50727".
    ''' </summary>
    Public Shared Function FrameworkInstalled(ByVal MainVersion As Integer, ByVal MinorVersion As Integer) As Boolean
        Dim Installed As Boolean = False
        Dim Dirpath As String = File.GetWindowsFolder(False) & "\Microsoft.NET\Framework\"
        Dim Found As String
        Dim FormatedVersion As String = "v" & MainVersion & "." & MinorVersion
        ' Dir with an argument starts a search, and each later Dir() without one continues it; the
        ' search state is shared process-wide, so no other Dir call may run inside this loop.
        Found = Dir(Dirpath, FileAttribute.Directory)
        While Found <> ""
            If (Found <> ".") And (Found <> "..") Then
                ' Dir with the Directory attribute also returns plain files, so GetAttr keeps only
                ' real folders.
                If ((GetAttr(Dirpath & Found) And FileAttribute.Directory) = FileAttribute.Directory) Then
                    If Left(Found, 4) = FormatedVersion Then
                        Installed = True
                    End If
                End If
            End If
            Found = Dir()
        End While
        Return Installed
    End Function

    ''' <summary>
    ''' Only Major and Minor are used; Build and Revision are ignored.
    ''' </summary>
    Public Shared Function FrameworkInstalled(ByVal FrameworkVersion As System.Version) As Boolean
        Return FrameworkInstalled(FrameworkVersion.Major, FrameworkVersion.Minor)
    End Function

#End Region

    Public Shared Function GetSystemIcon(ByVal Icon As System.Drawing.Icon) As System.Windows.Media.Imaging.BitmapSource
        ' An empty rectangle converts the whole icon.
        Return System.Windows.Interop.Imaging.CreateBitmapSourceFromHIcon(Icon.Handle, System.Windows.Int32Rect.Empty, System.Windows.Media.Imaging.BitmapSizeOptions.FromEmptyOptions)
    End Function

End Class
End Namespace
