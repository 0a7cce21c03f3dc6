' Builds the list of supported dive computers from libdivecomputer descriptors and downloads from
' the chosen one, turning each received data block into a Logbook.Dive. Download stores the chosen
' Device, creates fresh LibDC and LibParser objects and starts the transfer. LibDC events then
' record clock and device info, collect raw blocks in DataList, and finally trigger ParseData.
' ParseData fills m_DiveList, the dives are numbered, and DownloadComplete is raised. Dive
' fingerprints are kept per manufacturer, model and serial in a SQLite file, so a later download
' with OnlyNewDives set can pass the latest one back to LibDC.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Download
Public Class Universal
    Inherits DownloadBase

    ''' <summary>
    ''' Both are replaced on every Download call, and assigning a WithEvents field rebinds the
    ''' Handles methods below to the new instance.
    ''' </summary>
    Private WithEvents LibDC As Libdivecomputer
    Private WithEvents LibParser As LibdivecomputerParser
    Private DevDevice As Device
    Private DevType As Libdivecomputer.DeviceTypeEnum
    ''' <summary>
    ''' These hold the latest clock and device info from LibDC events. Each DataList entry copies
    ''' the values that were current when its block arrived, and DevInfo.Serial is used as a
    ''' fingerprint key.
    ''' </summary>
    Private DevClock As Libdivecomputer.DeviceClock
    Private DevInfo As Libdivecomputer.DeviceDevinfo
    ''' <summary>
    ''' Built once in the constructor and sorted by device name. DataList holds the raw blocks of
    ''' the current download only.
    ''' </summary>
    Private DevList As New List(Of Device)
    Private DataList As New List(Of DeviceData)

    Public Event DownloadComplete()
    Public Event DownloadError(ByVal ErrNr As Libdivecomputer.DeviceStatusEnum)
    Public Event StatusUpdate(ByVal Progress As Integer, ByVal Message As Libdivecomputer.StatusMessage)
    Private m_DllFile As String
    Private m_DllInfo As String
    Private m_OnlyNewDives As Boolean

    ''' <summary>
    ''' Most descriptors give one Device, but some products are expanded into several display names
    ''' that share one descriptor, listed under another manufacturer, or dropped. The match key is
    ''' Vendor and Product joined with no separator, so vendor Uwatec with product Aladin Pro gives
    ''' "UwatecAladin Pro".
    ''' </summary>
    Public Sub New()
        For Each Descriptor As LibdivecomputerDescriptor In LibdivecomputerDescriptor.GetDevices

            Select Case Descriptor.Vendor & Descriptor.Product
                Case "UwatecAladin Pro"
                    DevList.Add(New Device(Descriptor.Vendor, Descriptor, "Aladin Pro"))
                    DevList.Add(New Device(Descriptor.Vendor, Descriptor, "Aladin Pro Nitrox"))
                    DevList.Add(New Device(Descriptor.Vendor, Descriptor, "Aladin Air X"))
                    DevList.Add(New Device(Descriptor.Vendor, Descriptor, "Aladin Air X Nitrox"))
                    DevList.Add(New Device(Descriptor.Vendor, Descriptor, "Aladin Air X O2"))

                Case "UwatecAladin Air Twin"
                    DevList.Add(New Device(Descriptor.Vendor, Descriptor, "Aladin Air"))

                Case "UwatecGalileo Trimix"
                    ' The Galileo entries are created with PortRequired False, so no port name is
                    ' passed for them.
                    DevList.Add(New Device(Descriptor.Vendor, Descriptor, "Galileo Luna Trimix", False))
                    DevList.Add(New Device(Descriptor.Vendor, Descriptor, "Galileo Sol Trimix", False))
                    DevList.Add(New Device(Descriptor.Vendor, Descriptor, "Galileo Terra Trimix", False))

                ' Both products are listed under the manufacturer Subgear, and XP-10 is shown as
                ' XP10.
                Case "SeemannXP5"
                    DevList.Add(New Device("Subgear", Descriptor, "XP5"))

                Case "SubgearXP-10"
                    DevList.Add(New Device("Subgear", Descriptor, "XP10"))

                ' Contains uses Device.Equals, which compares manufacturer and name. If a matching
                ' entry is already listed, this descriptor is skipped and the earlier one is kept.
                Case "OceanicOC1", "AerisElite T3", "AerisEpic"
                    Dim ComputerObject As New Device(Descriptor.Vendor, Descriptor, Descriptor.Product)

                    If DevList.Contains(ComputerObject) Then Continue For
                    DevList.Add(ComputerObject)

                ' No entry is added for this product, so it never appears in the device list.
                Case "OceanicVeo 1.0"

                Case Else
                    Dim NeedPort As Boolean
                    Dim IsBluetooth As Boolean

                    ' The Uwatec Smart and Atomics Cobalt families get PortRequired False, so
                    ' SetupLibDC leaves LibDC.PortName unset for them. The Shearwater Predator and
                    ' HW Frog families are marked as Bluetooth.
                    If Descriptor.Type = Libdivecomputer.eDeviceFamily.DC_FAMILY_UWATEC_SMART OrElse Descriptor.Type = Libdivecomputer.eDeviceFamily.DC_FAMILY_ATOMICS_COBALT Then
                        NeedPort = False
                    Else
                        NeedPort = True
                    End If

                    If Descriptor.Type = Libdivecomputer.eDeviceFamily.DC_FAMILY_SHEARWATER_PREDATOR OrElse Descriptor.Type = Libdivecomputer.eDeviceFamily.DC_FAMILY_HW_FROG Then
                        IsBluetooth = True
                    Else
                        IsBluetooth = False
                    End If
                    DevList.Add(New Device(Descriptor.Vendor, Descriptor, Descriptor.Product, NeedPort, IsBluetooth))
            End Select
        Next

        ' Sort uses Device.CompareTo, so entries are ordered by device name alone, across all
        ' manufacturers.
        DevList.Sort()
        ' DllFile is read later for its file version when a fingerprint is saved. Writing to the
        ' log file starts switched off.
        m_DllFile = Common.AppPath & "libdivecomputer-0.dll"
        m_Logfile = Common.AppDataPath & "Downloader.txt"
        m_WriteToLogfile = False
        m_SkipComputerInfo = True
    End Sub
    Public Property DllFile As String
        Get
            Return m_DllFile
        End Get
        Set(value As String)
            m_DllFile = value
        End Set
    End Property
    Public Property DllInfo As String
        Get
            Return m_DllInfo
        End Get
        Set(value As String)
            m_DllInfo = value
        End Set
    End Property
    Public Property OnlyNewDives As Boolean
        Get
            Return m_OnlyNewDives
        End Get
        Set(value As Boolean)
            m_OnlyNewDives = value
        End Set
    End Property
    ''' <summary>
    ''' Valid only after Download has set DevDevice; before that, DevDevice is Nothing.
    ''' </summary>
    Public Overrides ReadOnly Property DiveComputerName As String
        Get
            Return DevDevice.DeviceName
        End Get
    End Property
    ''' <summary>
    ''' A port name is passed only to devices that need one. The logging settings are copied here,
    ''' so they must be set before Download is called.
    ''' </summary>
    Private Sub SetupLibDC()
        LibDC = New Libdivecomputer
        If DevDevice.PortRequired Then LibDC.PortName = m_PortName
        LibDC.WriteToLogfile = m_WriteToLogfile
        LibDC.Logfile = m_Logfile
        LibParser = New LibdivecomputerParser
    End Sub
    ''' <summary>
    ''' DevDevice must be set before SetupLibDC reads PortRequired. Both lists are cleared before
    ''' the transfer, so the event handlers below fill them afresh. Dives are produced when LibDC
    ''' raises DownloadComplete, not by this call itself.
    ''' </summary>
    Public Sub Download(Computer As Device)
        DevDevice = Computer
        DevType = Computer.DeviceType

        SetupLibDC()
        m_DiveList.Clear()
        DataList.Clear()

        LibDC.DownloadUniversal(Computer.DeviceDesc)
    End Sub

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a '...' SQL literal, so Bob's becomes
    ''' Bob''s. Nothing is returned unchanged.
    ''' </summary>
    Private Shared Function EscapeSql(value As String) As String
        If value Is Nothing Then Return Nothing
        Return value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Keeps one row per manufacturer and model: the first row found for the pair is overwritten,
    ''' otherwise a new row is added. The method returns without saving if the database will not
    ''' open, if no device has been chosen, or if creating the table fails. DevInfo must already be
    ''' filled by the device info event, because its serial is written with the fingerprint.
    ''' </summary>
    Public Sub SaveFingerprint(Fingerprint() As Byte)
        Dim dbConn As New DBConn
        Dim dbData As DataRow
        Dim datafile As String = Common.AppDataPath & "Downloader.db"
        Dim DllVersion As String = ""
        ' Without the database file, the Fingerprint table is created first.
        Dim DBExists As Boolean = File.Exists(datafile)
        Dim NextID As Integer
        Dim sqlQuery As String

        dbConn.DBType = DBConn.DBTypes.SQLiteDB
        dbConn.DBFile = datafile

        If dbConn.OpenDB = False Then Exit Sub
        If DevDevice Is Nothing Then Exit Sub

        ' The Version column gets the DLL's file version, or an empty string if the DLL file is
        ' missing.
        If File.Exists(m_DllFile) Then DllVersion = FileVersionInfo.GetVersionInfo(m_DllFile).FileVersion

        If DBExists = False Then
            sqlQuery = "CREATE TABLE Fingerprint(ID INTEGER PRIMARY KEY, DLDate TEXT, Manufacturer TEXT, Model TEXT, Serial TEXT, Version TEXT, Fingerprint BLOB)"
            If dbConn.SQLQuery(sqlQuery) = -1 Then Exit Sub
            NextID = 1
        Else
            NextID = dbConn.GetNextSQLiteID("Fingerprint")
        End If

        sqlQuery = String.Format("SELECT * FROM Fingerprint WHERE Manufacturer='{0}' AND Model='{1}'", EscapeSql(DevDevice.Manufacturer), EscapeSql(DevDevice.DeviceName))
        dbConn.LoadData(sqlQuery, "Fingerprint")

        ' With no stored row for this pair, a new row is prepared; otherwise the existing row is
        ' edited in place.
        If dbConn.DBTable.Rows.Count = 0 Then
            dbData = dbConn.DBTable.NewRow
        Else
            dbData = dbConn.DBTable.Rows(0)
        End If

        dbData("ID") = NextID
        ' The date is UTC in a fixed, zero-padded form, so sorting it as text is also
        ' chronological. For example, 2019-03-01T08:00:00 sorts after 2018-12-31T23:59:59, which
        ' is what the ORDER BY DLDate DESC in GetFingerprint relies on.
        dbData("DLDate") = DateTime.UtcNow.ToString("yyyy-MM-ddTHH:mm:ss")
        dbData("Manufacturer") = DevDevice.Manufacturer
        dbData("Model") = DevDevice.DeviceName
        dbData("Serial") = DevInfo.Serial
        dbData("Version") = DllVersion
        dbData("Fingerprint") = Fingerprint

        ' Only a new row has to be added to the table; UpdateData then writes back either the new
        ' row or the edited one.
        If dbConn.DBTable.Rows.Count = 0 Then dbConn.DBTable.Rows.Add(dbData)
        dbConn.UpdateData(dbConn.DBTable)
        dbConn.CloseDB()
    End Sub
    ''' <summary>
    ''' Returns the stored fingerprint for the current manufacturer, model and serial. It returns
    ''' Nothing when the file, the chosen device, the connection or a matching row is missing. It
    ''' needs DevInfo, so it works only after the device info event.
    ''' </summary>
    Private Function GetFingerprint() As Byte()
        Dim Fingerprint() As Byte
        Dim dbConn As New DBConn
        Dim datafile As String = Common.AppDataPath & "Downloader.db"
        Dim sqlQuery As String

        If File.Exists(datafile) = False Then Return Nothing
        If DevDevice Is Nothing Then Return Nothing
        dbConn.DBType = DBConn.DBTypes.SQLiteDB
        dbConn.DBFile = datafile
        If dbConn.OpenDB = False Then Return Nothing

        sqlQuery = String.Format("SELECT * FROM Fingerprint WHERE Manufacturer='{0}' AND Model='{1}' AND Serial='{2}' ORDER BY DLDate DESC", EscapeSql(DevDevice.Manufacturer), EscapeSql(DevDevice.DeviceName), DevInfo.Serial)
        dbConn.LoadData(sqlQuery, "Fingerprint")
        If dbConn.DBTable.Rows.Count = 0 Then
            dbConn.CloseDB()
            Return Nothing
        End If

        ' Rows(0) is the most recent match, because the query orders rows by DLDate, newest first.
        Fingerprint = dbConn.DBTable.Rows(0)("Fingerprint")
        dbConn.CloseDB()
        Return Fingerprint
    End Function
    ''' <summary>
    ''' Unlike GetFingerprint, it ignores the serial and needs no device info, so it can be called
    ''' for any manufacturer and model without a download.
    ''' </summary>
    Public Function FingerprintAvailable(ByVal Manufacturer As String, ByVal Model As String) As Boolean
        Dim dbConn As New DBConn
        Dim datafile As String = Common.AppDataPath & "Downloader.db"
        Dim sqlQuery As String

        If File.Exists(datafile) = False Then Return False

        dbConn.DBType = DBConn.DBTypes.SQLiteDB
        dbConn.DBFile = datafile

        If dbConn.OpenDB = False Then Return False

        sqlQuery = String.Format("SELECT * FROM Fingerprint WHERE Manufacturer='{0}' AND Model='{1}'", EscapeSql(Manufacturer), EscapeSql(Model))
        dbConn.LoadData(sqlQuery, "Fingerprint")

        Dim Found As Boolean = dbConn.DBTable.Rows.Count > 0
        dbConn.CloseDB()
        Return Found
    End Function
    ''' <summary>
    ''' Returns the shared list itself, not a copy, so a caller's changes show up in later calls.
    ''' </summary>
    Public Function GetDeviceList() As List(Of Device)
        Return DevList
    End Function
    ''' <summary>
    ''' The result keeps DevList's order, so it stays sorted by device name.
    ''' </summary>
    Public Function GetDeviceList(Manufacturer As String) As List(Of Device)
        Dim DevListVendor As New List(Of Device)

        For Each Device As Device In DevList
            If Device.Manufacturer = Manufacturer Then DevListVendor.Add(Device)
        Next

        Return DevListVendor
    End Function
    ''' <summary>
    ''' The dictionary works as a set that collects each manufacturer name once; the distinct names
    ''' are then sorted alphabetically.
    ''' </summary>
    Public Function GetManufacturerList() As List(Of String)
        Dim ManufacturerDict As New Dictionary(Of String, String)
        Dim ManufacturerList As List(Of String)

        For Each Device As Device In DevList
            If ManufacturerDict.ContainsKey(Device.Manufacturer) = False Then ManufacturerDict.Add(Device.Manufacturer, Device.Manufacturer)
        Next

        ManufacturerList = New List(Of String)(ManufacturerDict.Values)
        ManufacturerList.Sort()

        Return ManufacturerList
    End Function
    Private Sub LibDC_DeviceClockEvent(ClockInfo As Libdivecomputer.DeviceClock) Handles LibDC.DeviceClockEvent
        DevClock = ClockInfo
    End Sub
    ''' <summary>
    ''' With OnlyNewDives set, the newest stored fingerprint for this device and serial is passed to
    ''' LibDC when the device info arrives. If none is stored, nothing is passed.
    ''' </summary>
    Private Sub LibDC_DeviceInfoEvent(DeviceInfo As Libdivecomputer.DeviceDevinfo) Handles LibDC.DeviceInfoEvent
        Dim Fingerprint() As Byte

        DevInfo = DeviceInfo

        If m_OnlyNewDives = True Then
            Fingerprint = GetFingerprint()
            If Fingerprint IsNot Nothing Then LibDC.SetFingerprint(Fingerprint)
        End If
    End Sub
    Private Sub LibDC_StatusUpdate(Progress As Integer, Message As Libdivecomputer.StatusMessage) Handles LibDC.StatusUpdate
        RaiseEvent StatusUpdate(Progress, Message)
    End Sub
    ''' <summary>
    ''' Each block is stored with the current clock and device info. Parsing waits until the whole
    ''' download has finished.
    ''' </summary>
    Private Sub LibDC_DataBlockReceived(BinData() As Byte, Fingerprint() As Byte) Handles LibDC.DataBlockReceived
        DataList.Add(New DeviceData(DevClock, DevInfo, BinData, Fingerprint))
    End Sub
    ''' <summary>
    ''' A failed status raises DownloadError, but parsing and DownloadComplete still follow, so any
    ''' blocks that did arrive are still turned into dives.
    ''' </summary>
    Private Sub LibDC_DownloadComplete(Status As Libdivecomputer.DeviceStatusEnum) Handles LibDC.DownloadComplete
        If Status <> Libdivecomputer.DeviceStatusEnum.DC_STATUS_SUCCESS Then RaiseEvent DownloadError(Status)

        ParseData()

        ' After parsing, dives are numbered by their position in m_DiveList: three dives get
        ' Numbers 1, 2 and 3.
        For i = 0 To m_DiveList.Count - 1
            m_DiveList(i).Number = i + 1
        Next
        RaiseEvent DownloadComplete()
    End Sub
    ''' <summary>
    ''' The parser is created from LibDC's open device handle. ParseData calls this once for each
    ''' block and closes each parser with CloseParser.
    ''' </summary>
    Private Sub CreateParser(DevData As DeviceData)
        LibParser.CreateParser(LibDC.m_Device)
    End Sub
    ''' <summary>
    ''' For each block it pins the data, creates a parser, sets the data and reads the date. A block
    ''' without a readable date produces no dive, but its parser is still closed and its handle
    ''' freed.
    ''' </summary>
    Private Sub ParseData()
        Dim TempData As IntPtr
        Dim DevData As DeviceData
        Dim GCHandle As GCHandle
        Dim DivDate As DateTime
        Dim Profile As Alrevo.Logbook.ProfileBuilder
        Dim CurrentDive As Alrevo.Logbook.Dive

        For Each DevData In DataList
            ' Pinning stops the array from moving while native code reads it through TempData. The
            ' handle is freed only after CloseParser.
            GCHandle = GCHandle.Alloc(DevData.BinData, GCHandleType.Pinned)
            TempData = GCHandle.AddrOfPinnedObject()
            CreateParser(DevData)
            LibParser.SetData(TempData, DevData.BinData.Length)

            ' A dive is built only when the parser returns a date.
            If LibParser.GetDateTime(DivDate) Then
                CurrentDive = New Logbook.Dive
                Profile = LibParser.GetProfile(CurrentDive)
                CurrentDive.Depth = LibParser.GetHeaderValue(LibdivecomputerParser.parser_field_type_t.DC_FIELD_MAXDEPTH)
                ' The header dive time is divided by 60, so 2700 becomes 45.
                CurrentDive.Divetime = LibParser.GetHeaderValue(LibdivecomputerParser.parser_field_type_t.DC_FIELD_DIVETIME) / 60
                ' Tag keeps the block's own fingerprint bytes with the dive.
                CurrentDive.Tag = DevData.Fingerprint
                CurrentDive.Computer = DevDevice.DeviceName
                CurrentDive.Divedate = DivDate
                CurrentDive.Entrytime = DivDate

                ' Values are taken only when positive, so a zero leaves the Dive default. Water
                ' temperature is the profile minimum and air temperature the maximum. For tank 1,
                ' the start pressure is the maximum and the end pressure the minimum.
                If Profile.MinTemp(True) > 0 Then CurrentDive.Watertemp = Profile.MinTemp(True)
                If Profile.MaxTemp(True) > 0 Then CurrentDive.Airtemp = Profile.MaxTemp(True)
                If Profile.MaxPress1(True) > 0 Then
                    CurrentDive.PresS = Profile.MaxPress1(True)
                    CurrentDive.PresE = Profile.MinPress1(True)
                End If

                CurrentDive.ProfileInt = Profile.Interval
                ' Channel 1 is always copied; channels 2 to 5 are copied only when they hold data.
                CurrentDive.Profile = Profile(1)

                If Profile.IsEmptyProfile(2) = False Then CurrentDive.Profile2 = Profile(2)
                If Profile.IsEmptyProfile(3) = False Then CurrentDive.Profile3 = Profile(3)
                If Profile.IsEmptyProfile(4) = False Then CurrentDive.Profile4 = Profile(4)
                If Profile.IsEmptyProfile(5) = False Then CurrentDive.Profile5 = Profile(5)
                ' Each dive is inserted at the front, so m_DiveList ends up in the reverse of the
                ' order the blocks arrived.
                m_DiveList.Insert(0, CurrentDive)
            End If

            LibParser.CloseParser()
            GCHandle.Free()
            GC.KeepAlive(DevData)
        Next

        ' Any exception from closing the device is ignored, so DownloadComplete is still raised
        ' with the parsed dives.
        Try
            LibDC.CloseDevice()
        Catch ex As Exception

        End Try

        ' These calls keep LibDC's native handles reachable until the device has been closed.
        GC.KeepAlive(LibDC.m_Device)
        GC.KeepAlive(LibDC.m_Context)
    End Sub
    ''' <summary>
    ''' Holds one raw dive block with the clock, device info and fingerprint that were current when
    ''' it arrived.
    ''' </summary>
    Private Class DeviceData
        Private m_ClockInfo As Libdivecomputer.DeviceClock
        Private m_DeviceInfo As Libdivecomputer.DeviceDevinfo
        Private m_BinData() As Byte
        Private m_Fingerprint() As Byte

        Public Sub New(pClockInfo As Libdivecomputer.DeviceClock, pDeviceInfo As Libdivecomputer.DeviceDevinfo, pBinData() As Byte, pFingerprint() As Byte)
            m_ClockInfo = pClockInfo
            m_DeviceInfo = pDeviceInfo
            m_BinData = pBinData
            m_Fingerprint = pFingerprint
        End Sub
        Public Property ClockInfo As Libdivecomputer.DeviceClock
            Get
                Return m_ClockInfo
            End Get
            Set(value As Libdivecomputer.DeviceClock)
                m_ClockInfo = value
            End Set
        End Property
        Public Property DeviceInfo As Libdivecomputer.DeviceDevinfo
            Get
                Return m_DeviceInfo
            End Get
            Set(value As Libdivecomputer.DeviceDevinfo)
                m_DeviceInfo = value
            End Set
        End Property
        Public Property BinData() As Byte()
            Get
                Return m_BinData
            End Get
            Set(value As Byte())
                m_BinData = value
            End Set
        End Property
        Public Property Fingerprint() As Byte()
            Get
                Return m_Fingerprint
            End Get
            Set(value As Byte())
                m_Fingerprint = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Equality compares manufacturer and name, while ordering compares the name only. So two
    ''' devices from different makers with the same name sort as equal but are not Equal.
    ''' </summary>
    Public Class Device
        Implements IComparable
        Implements IEquatable(Of Device)

        ''' <summary>
        ''' The constructors that take a device type leave DeviceDesc as Nothing, and the descriptor
        ''' constructors leave DeviceType at its default. Download passes DeviceDesc to LibDC.
        ''' Unless they are given, PortRequired defaults to True and Bluetooth to False.
        ''' </summary>
        Public Sub New(pManufacturer As String, pDeviceType As Libdivecomputer.DeviceTypeEnum, pDeviceName As String)
            m_DeviceName = pDeviceName
            m_DeviceType = pDeviceType
            m_Manufacturer = pManufacturer
            m_PortRequired = True
            m_Bluetooth = False
        End Sub

        Public Sub New(pManufacturer As String, pDeviceType As Libdivecomputer.DeviceTypeEnum, pDeviceName As String, pPortRequired As Boolean)
            m_DeviceName = pDeviceName
            m_DeviceType = pDeviceType
            m_Manufacturer = pManufacturer
            m_PortRequired = pPortRequired
            m_Bluetooth = False
        End Sub
        Public Sub New(pManufacturer As String, pDeviceDesc As LibdivecomputerDescriptor, pDeviceName As String)
            m_DeviceName = pDeviceName
            m_DeviceDesc = pDeviceDesc
            m_Manufacturer = pManufacturer
            m_PortRequired = True
            m_Bluetooth = False
        End Sub

        Public Sub New(pManufacturer As String, pDeviceDesc As LibdivecomputerDescriptor, pDeviceName As String, pPortRequired As Boolean)
            m_DeviceName = pDeviceName
            m_DeviceDesc = pDeviceDesc
            m_Manufacturer = pManufacturer
            m_PortRequired = pPortRequired
            m_Bluetooth = False
        End Sub
        Public Sub New(pManufacturer As String, pDeviceDesc As LibdivecomputerDescriptor, pDeviceName As String, pPortRequired As Boolean, pBluetooth As Boolean)
            m_DeviceName = pDeviceName
            m_DeviceDesc = pDeviceDesc
            m_Manufacturer = pManufacturer
            m_PortRequired = pPortRequired
            m_Bluetooth = pBluetooth
        End Sub
        Private m_Manufacturer As String
        Private m_DeviceType As Libdivecomputer.DeviceTypeEnum
        Private m_DeviceDesc As LibdivecomputerDescriptor
        Private m_DeviceName As String
        Private m_PortRequired As Boolean
        Private m_Bluetooth As Boolean

        Public Overrides Function ToString() As String
            Return m_DeviceName
        End Function

        Public Property Manufacturer As String
            Get
                Return m_Manufacturer
            End Get
            Set(value As String)
                m_Manufacturer = value
            End Set
        End Property

        Public Property DeviceType As Libdivecomputer.DeviceTypeEnum
            Get
                Return m_DeviceType
            End Get
            Set(value As Libdivecomputer.DeviceTypeEnum)
                m_DeviceType = value
            End Set
        End Property
        Public Property DeviceDesc As LibdivecomputerDescriptor
            Get
                Return m_DeviceDesc
            End Get
            Set(value As LibdivecomputerDescriptor)
                m_DeviceDesc = value
            End Set
        End Property
        Public Property DeviceName As String
            Get
                Return m_DeviceName
            End Get
            Set(value As String)
                m_DeviceName = value
            End Set
        End Property
        Public Property PortRequired As Boolean
            Get
                Return m_PortRequired
            End Get
            Set(value As Boolean)
                m_PortRequired = value
            End Set
        End Property
        Public Property Bluetooth As Boolean
            Get
                Return m_Bluetooth
            End Get
            Set(value As Boolean)
                m_Bluetooth = value
            End Set
        End Property
        ''' <summary>
        ''' Compares by device name only. Any object that is not a Device, Nothing included, throws
        ''' an ArgumentException.
        ''' </summary>
        Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
            If TypeOf obj Is Device Then
                Dim DeviceTemp As Device = CType(obj, Device)
                Return m_DeviceName.CompareTo(DeviceTemp.m_DeviceName)
            Else
                Throw New ArgumentException("Object is not a Device")
            End If
        End Function
        Public Overloads Function Equals(other As Device) As Boolean Implements IEquatable(Of Device).Equals
            If m_Manufacturer = other.Manufacturer AndAlso m_DeviceName = other.DeviceName Then Return True
            Return False
        End Function
    End Class
End Class
End Namespace
