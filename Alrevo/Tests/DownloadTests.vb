Imports System.IO
Imports System.Threading
Imports Alrevo.Download
Imports Xunit

Public Class DownloadTests

    ''' <summary>
    ''' Writes the lines to a new temp file and returns its path. Download then uses that path as
    ''' the port name, so these lines are the data the download reads.
    ''' </summary>
    Private Shared Function WritePort(ParamArray Lines() As String) As String
        Dim Port As String = Path.GetTempFileName
        File.WriteAllLines(Port, Lines)
        Return Port
    End Function

    ''' <summary>
    ''' Downloads as frmDownload does, and waits for DownloadComplete.
    ''' </summary>
    Private Shared Function Download(ByVal Port As String, ByRef ErrNr As Libdivecomputer.DeviceStatusEnum) As List(Of Logbook.Dive)
        ' Status starts as success and only a DownloadError event changes it. ErrNr therefore
        ' reports success unless an error was raised before DownloadComplete.
        Dim clsUniversal As New Universal
        Dim Done As New ManualResetEventSlim
        Dim Status As Libdivecomputer.DeviceStatusEnum = Libdivecomputer.DeviceStatusEnum.DC_STATUS_SUCCESS
        AddHandler clsUniversal.DownloadError, Sub(e) Status = e
        AddHandler clsUniversal.DownloadComplete, Sub() Done.Set()
        clsUniversal.OnlyNewDives = False
        clsUniversal.PortName = Port
        ' Every download here uses the first Suunto entry from GetDeviceList, whatever the file
        ' holds.
        clsUniversal.Download(clsUniversal.GetDeviceList("Suunto")(0))
        ' The wait allows up to 10 seconds. The missing-port test also goes through here, so
        ' DownloadComplete must be raised after an error as well, or that test fails on this
        ' assert.
        Assert.True(Done.Wait(10000))
        ErrNr = Status
        Return clsUniversal.DiveList
    End Function

    <Fact>
    Public Sub NewUniversalListsTheComputersWithTheirSpecialCases()
        Dim clsUniversal As New Universal
        ' The manufacturers are expected in alphabetical order, with each device list in the order
        ' shown.
        Assert.Equal({"Mares", "Oceanic", "Shearwater", "Subgear", "Suunto", "Uwatec"}, clsUniversal.GetManufacturerList)
        Dim Uwatec = clsUniversal.GetDeviceList("Uwatec")
        Assert.Equal({"Aladin Air X", "Aladin Air X Nitrox", "Aladin Air X O2", "Aladin Pro", "Aladin Pro Nitrox", "Galileo Sol"}, Uwatec.Select(Function(d) d.DeviceName))
        ' Within the Uwatec list, the last device (Galileo Sol) needs no port while the first
        ' does.
        Assert.False(Uwatec.Last.PortRequired)
        Assert.True(Uwatec.First.PortRequired)
        Assert.Equal({"Atom 2.0", "OC1"}, clsUniversal.GetDeviceList("Oceanic").Select(Function(d) d.DeviceName))
        Assert.Equal("XP5", clsUniversal.GetDeviceList("Subgear").Single.DeviceName)
        Assert.True(clsUniversal.GetDeviceList("Shearwater").Single.Bluetooth)
        Assert.False(clsUniversal.GetDeviceList("Suunto").First.Bluetooth)
    End Sub

    <Fact>
    Public Sub DownloadTurnsEveryDiveOfTheComputerIntoALogbookDive()
        Dim ErrNr As Libdivecomputer.DeviceStatusEnum
        ' Each "dive" line starts a dive at the given time. Each later line is one sample of four
        ' numbers: time, depth, temperature and pressure. A "gas" line inside the second dive sets
        ' its mix.
        Dim Port As String = WritePort("serial 4711",
                                       "dive 2024-05-01 10:30:45", "0 0 24.5 200", "60 12.5 21.0 180", "120 18.0 19.5 150", "180 0 23.0 140",
                                       "dive 2024-05-02 09:00:00", "0 0 26 210", "60 8.0 25 195", "gas 32 0", "120 10 24.5 170", "180 0 27.5 160")
        Dim Dives = Download(Port, ErrNr)
        Assert.Equal(Libdivecomputer.DeviceStatusEnum.DC_STATUS_SUCCESS, ErrNr)
        Assert.Equal(2, Dives.Count)

        Dim First As Logbook.Dive = Dives(0)
        Assert.Equal(1, First.Number)
        ' The seconds of the start time are dropped, so 10:30:45 is stored as 10:30.
        Assert.Equal(New Date(2024, 5, 1, 10, 30, 0), First.Divedate)
        ' From the samples: the greatest depth is 18.0; 180 s is 3.0 minutes; the lowest
        ' temperature is 19.5; the first sample's temperature of 24.5 becomes Airtemp; the first
        ' and last pressures are 200 and 140.
        Assert.Equal(18.0, First.Depth)
        Assert.Equal(3.0, First.Divetime)
        Assert.Equal(19.5, First.Watertemp)
        Assert.Equal(24.5, First.Airtemp)
        Assert.Equal(200.0, First.PresS)
        Assert.Equal(140.0, First.PresE)
        ' ProfileInt is the 60 s spacing between samples.
        Assert.Equal(60, First.ProfileInt)
        ' The stored Profile and Profile2 are rebuilt into a ProfileBuilder, so each track can be
        ' read back point by point.
        Dim Profile As New Logbook.ProfileBuilder(First.ProfileInt, First.Profile, First.Profile2)
        Assert.Equal({0.0F, 12.5F, 18.0F, 0.0F}, Enumerable.Range(0, 4).Select(Function(i) Profile.GetDepth(i)))
        Assert.Equal({24.5F, 21.0F, 19.5F, 23.0F}, Enumerable.Range(0, 4).Select(Function(i) Profile.GetTemperature(i)))
        Assert.Equal({200.0F, 180.0F, 150.0F, 140.0F}, Enumerable.Range(0, 4).Select(Function(i) Profile.GetPress1(i)))

        Dim Second As Logbook.Dive = Dives(1)
        Assert.Equal(2, Second.Number)
        Assert.Equal(New Date(2024, 5, 2, 9, 0, 0), Second.Divedate)
        Assert.Equal(10.0, Second.Depth)
        ' The gas line's 32 shows up as the dive's O2, even though it comes in the middle of the
        ' samples.
        Assert.Equal(32.0, Second.O2)
    End Sub

    <Fact>
    Public Sub DownloadFromAMissingPortEndsInDownloadError()
        Dim ErrNr As Libdivecomputer.DeviceStatusEnum
        Dim Dives = Download(Path.Combine(Path.GetTempPath, "no such port"), ErrNr)
        ' A port path that does not exist gives DC_STATUS_NODEVICE and no dives.
        Assert.Equal(Libdivecomputer.DeviceStatusEnum.DC_STATUS_NODEVICE, ErrNr)
        Assert.Empty(Dives)
    End Sub

End Class
