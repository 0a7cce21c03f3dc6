' Runs a window that downloads dives from a dive computer and imports the new ones into an open
' logbook database. Loading restores the saved port, manufacturer, device and new-dives choices,
' opens a logbook, and then translates the captions. A click on the button starts a download that
' reports back through the StatusUpdate, DownloadComplete and DownloadError events. ShowDives then
' marks the dives newer than the last logged dive and sets the button's Tag to "Import", so the
' next click runs ImportDives instead of a new download. The port list is rebuilt whenever the
' selected device switches between Bluetooth and serial, or a COM device is plugged in or removed.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Imaging
Imports Alrevo.Controls.USB
Imports Alrevo.Download
Imports Alrevo.Logbook
Imports Alrevo.Sync

Public Class frmDownload
    ''' <summary>
    ''' Download engine: its events drive progress, completion and error handling, and it keeps the
    ''' downloaded DiveList that ShowDives and ImportDives work on.
    ''' </summary>
    Private WithEvents clsUniversal As New Alrevo.Download.Universal
    ''' <summary>
    ''' Raises DeviceArrived and DeviceRemoved so the port list can follow devices as they are
    ''' plugged in and removed.
    ''' </summary>
    Private WithEvents DeviceWatcher As New DriveDetector

    Private clsTouch As New Touch
    ''' <summary>
    ''' Preferred index into cmbPort. It is loaded from settings, kept current by
    ''' cmbPort_SelectionChanged, and reapplied each time LoadPorts rebuilds the list.
    ''' </summary>
    Private ComIndex As Integer
    ''' <summary>
    ''' Number of dives that ShowDives marked as new. ImportDives divides by it for the progress
    ''' bar, which is safe because the Import state is only set when it is above zero.
    ''' </summary>
    Private NewCount As Integer
    ''' <summary>
    ''' Set by DownloadError and cleared on each click, so a DownloadComplete that follows an error
    ''' leaves the error text on screen.
    ''' </summary>
    Private ErrorOccured As Boolean
    Private BackgroundImage As String
    ''' <summary>
    ''' Transport type of the port list currently loaded. LoadPorts compares it with the selected
    ''' device to decide whether the list must be rebuilt.
    ''' </summary>
    Private Bluetooth As Boolean

    Private Sub frmDownload_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Tools.Reg.CheckRegistration()
        ' LoadSettings has to run before Translate, because it opens the logbook and fixes the
        ' database type that picks the title text.
        LoadSettings()
        Translate()

        Me.Activate()
        Me.Topmost = True
    End Sub

    Private Sub frmDownload_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' Saves the choices that LoadSettings restores at the next start. The port is stored by
        ' index, not by name.
        If cmbPort.SelectedItem IsNot Nothing Then
            Settings.SaveString("Download", "COM", cmbPort.SelectedIndex.ToString)
        End If
        If cmbManufacturer.SelectedItem IsNot Nothing Then
            Settings.SaveString("Download", "UniversalManufacturer", cmbManufacturer.SelectedItem.ToString)
        End If
        If cmbDevice.SelectedItem IsNot Nothing Then
            Settings.SaveString("Download", "UniversalDevice", cmbDevice.SelectedItem.ToString)
        End If
        Settings.SaveString("Download", "UniversalNewDives", Converter.Format.ToBooleanString(chkNewDives.IsChecked, "1", "0"))
        ' The window owns the logbook connection it opened in LoadSettings, so it closes it here.
        If Common.LogDB.IsOpen Then
            Common.LogDB.CloseDB()
        End If
    End Sub

#Region "Methods"
    Private Sub Translate()
        With Common.lngDLL
            btnDownload.Content = .LoadText(20013)
            lblPort.Text = .LoadText(20003)
            lblManufacturer.Text = .LoadText(4547, True)
            lblModel.Text = .LoadText(18538)
            chkNewDives.Content = .LoadText(17507)
            ' The title depends on the database type, which LoadSettings has already set from the
            ' command line or the saved logbook.
            If Common.LogDB.DBType = DBConn.DBTypes.SQLiteDB Then
                lblTitle.Text = .LoadText(20013)
            Else
                lblTitle.Text = "Diving Log"
            End If

            If cmbDevice.SelectedItem IsNot Nothing Then
                Dim cDevice As Universal.Device = cmbDevice.SelectedItem
                lblInfo.Text = Common.lngDLL.LoadText(20004, cDevice.DeviceName)
            End If
        End With
    End Sub

    Private Sub LoadSettings()
        ComIndex = Settings.GetString("Download", "COM", 0)
        LoadPorts()
        ' The handler is detached while the list fills and reattached before a brand is selected.
        ' That selection then fills cmbDevice and selects its first entry, which sets the port,
        ' checkbox and button state in the device handler.
        RemoveHandler cmbManufacturer.SelectionChanged, AddressOf cmbManufacturer_SelectionChanged
        For Each Brand As String In clsUniversal.GetManufacturerList()
            cmbManufacturer.Items.Add(Brand)
        Next
        AddHandler cmbManufacturer.SelectionChanged, AddressOf cmbManufacturer_SelectionChanged
        Dim SelectedBrand As String = Settings.GetString("Download", "UniversalManufacturer", "")
        ' An unknown or empty saved brand falls back to the first manufacturer, so a device list
        ' is always loaded when any brand exists.
        If cmbManufacturer.Items.Count > 0 Then
            If cmbManufacturer.Items.Contains(SelectedBrand) Then
                cmbManufacturer.SelectedItem = SelectedBrand
            Else
                cmbManufacturer.SelectedIndex = 0
            End If
        End If
        Dim DeviceModel As String = Settings.GetString("Download", "UniversalDevice", "")
        ' This runs after the manufacturer handler has already selected index 0. The saved model
        ' only replaces that choice when a device with the same DeviceName is present.
        If cmbDevice.Items.Count > 0 Then
            For Each Device In cmbDevice.Items
                If Device.DeviceName = DeviceModel Then
                    cmbDevice.SelectedItem = Device
                    Exit For
                End If
            Next
        End If
        ' The checkbox is enabled only when the selected device supports fingerprints. Otherwise
        ' the saved choice is ignored and the box stays unchecked.
        If chkNewDives.IsEnabled = True Then
            chkNewDives.IsChecked = Converter.Format.ToBoolean(Settings.GetString("Download", "UniversalNewDives", "0"), "1")
        End If

        Dim sLanguage As String = Settings.GetString("Start", "Language", "")
        If [Enum].IsDefined(GetType(Language.eLanguages), sLanguage) Then Common.lngDLL.SelectedLanguage = [Enum].Parse(GetType(Language.eLanguages), sLanguage)

        'Load Logbook file from command line arguments
        If Environment.GetCommandLineArgs().Count > 1 Then
            Dim Launch As String = Environment.GetCommandLineArgs()(1)
            ' The argument is expected as "dcdl:<path>[&BackgroundImage=<image>]", and both paths
            ' are relative to the data path. For example,
            ' "dcdl:my%20log.db&BackgroundImage=bg.jpg" becomes "my
            ' log.db&BackgroundImage=bg.jpg". The image is then the data path plus "bg.jpg", and
            ' the logbook is the data path plus "my log.db".
            If Launch.StartsWith("dcdl:") Then
                Dim BGI As String = "&BackgroundImage="
                'fix %20 to space in path
                Launch = Launch.Substring(5).Replace("%20", " ")
                If Launch.Contains(BGI) Then
                    BackgroundImage = Launch.Substring(Launch.IndexOf(BGI) + BGI.Length)
                    BackgroundImage = clsTouch.GetDataPath & BackgroundImage
                    If System.IO.File.Exists(BackgroundImage) Then
                        imgBackground.ImageSource = New BitmapImage(New Uri(BackgroundImage))
                    End If
                    ' The image part is cut off here, so only the logbook path is left for the
                    ' existence check below.
                    Launch = Launch.Substring(0, Launch.IndexOf(BGI))
                End If
                Launch = clsTouch.GetDataPath & Launch
                ' When the logbook is given on the command line, the other app is closed and the
                ' file is opened as SQLite. btnBack_MouseUp launches that app again when the
                ' window closes.
                If System.IO.File.Exists(Launch) Then
                    clsTouch.CloseApp()
                    Common.LogFile = Launch
                    Common.LogDB.DBType = DBConn.DBTypes.SQLiteDB
                    Common.LogDB.DBFile = Common.LogFile
                    Common.LogDB.OpenDB()
                End If
            End If
        End If
        ' If no logbook came from the command line, the saved logbook is opened as an Access
        ' database. If neither exists, no database is open and ShowDives only reports a count.
        If Common.LogDB.IsOpen = False Then
            Dim LogFile = Settings.GetString("Start", "LogFile", "")
            If System.IO.File.Exists(LogFile) Then
                Common.LogFile = LogFile
                Common.LogDB.DBType = DBConn.DBTypes.AccessDB
                Common.LogDB.DBFile = Common.LogFile
                Common.LogDB.OpenDB()
            End If
        End If
    End Sub

    Private Sub LoadPorts()
        ' When this runs from LoadSettings no device is selected yet, so the Bluetooth flag keeps
        ' its previous value and a non-Bluetooth list is loaded first.
        If cmbDevice.SelectedItem IsNot Nothing Then
            Dim cDevice As Universal.Device = cmbDevice.SelectedItem
            Bluetooth = cDevice.Bluetooth
        End If

        Dim SerialPorts() As String
        If Bluetooth Then
            SerialPorts = Tools.SystemTools.GetBluetoothPortNames
        Else
            SerialPorts = Tools.SystemTools.GetPortNames
        End If

        ' The handler is detached so that Clear, which empties the selection, cannot overwrite
        ' ComIndex with -1 and lose the saved port.
        RemoveHandler cmbPort.SelectionChanged, AddressOf cmbPort_SelectionChanged
        cmbPort.Items.Clear()
        For X = 0 To UBound(SerialPorts)
            cmbPort.Items.Add(SerialPorts(X))
        Next
        If cmbPort.Items.Count > 0 Then
            ' An index that is out of range falls back to the first port. For example, with
            ' ComIndex 3 and two ports, index 0 is selected. A saved index of 0 also ends up at 0.
            If ComIndex > 0 AndAlso ComIndex < cmbPort.Items.Count Then
                cmbPort.SelectedIndex = ComIndex
            Else
                cmbPort.SelectedIndex = 0
            End If
        End If
        AddHandler cmbPort.SelectionChanged, AddressOf cmbPort_SelectionChanged
    End Sub

    Private Sub ShowDives()
        Dim DivesImported As Integer
        If Common.LogDB.IsOpen Then
            Dim LastDive = GetLastDive()
            NewCount = 0
            DivesImported = clsUniversal.DiveList.Count
            For Each Dive In clsUniversal.DiveList
                ' Only dives strictly later than the newest logged dive count as new. A dive at
                ' exactly the same instant gives zero ticks and is skipped. New dives are flagged
                ' by setting ID to -1, which is the marker ImportDives filters on.
                If Dive.Divedate.Subtract(LastDive).Ticks > 0 Then
                    Dive.ID = -1
                    NewCount += 1
                End If
            Next
            If NewCount = 0 Then
                lblStatus.Text = Common.lngDLL.LoadText(20084, DivesImported.ToString) & " " & Common.lngDLL.LoadText(20085)
            Else
                lblStatus.Text = Common.lngDLL.LoadText(20084, DivesImported.ToString) & " " & Common.lngDLL.LoadText(20086, NewCount.ToString, Tools.File.FileOnly(Common.LogFile))
                ' Switches the button into its second phase. The next click imports the flagged
                ' dives instead of downloading again.
                btnDownload.Content = Common.lngDLL.LoadText(2012)
                btnDownload.Tag = "Import"
            End If
        Else
            ' With no logbook open, nothing can be compared or imported, so only the downloaded
            ' count is shown and the button keeps its download role.
            DivesImported = clsUniversal.DiveList.Count
            lblStatus.Text = Common.lngDLL.LoadText(20084, DivesImported.ToString) & vbNewLine & Common.lngDLL.LoadText(20087)
        End If
        lblStatus.Visibility = Visibility.Visible
    End Sub

    Private Sub ImportDives()
        Dim NextNr As Integer
        Dim CurDive As Dive = Nothing
        Dim OriginalNr As Integer
        Dim ImportCount As Integer = 0
        Dim DiveCount = clsUniversal.DiveList.Count

        ' The next ID is fetched before the Logbook table is loaded, and the full table ordered by
        ' Number is loaded so that the last dive number can be read from it.
        Import.ImportBase.NextID = Common.LogDB.GetNextID("Logbook")
        Common.LogDB.LoadData("SELECT * FROM Logbook ORDER BY Number", "Logbook")

        For Each CurDive In clsUniversal.DiveList
            If CurDive.ID = -1 Then
                ' OriginalNr keeps the number the computer gave the dive. The dive is then
                ' renumbered to one more than the highest number in the table, so the numbers
                ' continue the logbook's sequence.
                OriginalNr = CInt(CurDive.Number)
                NextNr = Import.ImportBase.GetLastDiveNumber(Common.LogDB.DBTable) + 1
                CurDive.Number = NextNr
                ' Round-tripping through the short date string drops the time of day from
                ' Divedate.
                CurDive.Divedate = CDate(CurDive.Divedate.ToShortDateString)
                CurDive.Computer = clsUniversal.DiveComputerName
                If Common.LogDB.DBType = DBConn.DBTypes.SQLiteDB Then
                    NextNr = Import.ImportBase.AddDiveToSQLiteTable(CurDive, Common.LogDB.DBTable)
                Else
                    ' An unregistered Access logbook takes dives only while it holds fewer than 10
                    ' rows. At 10 rows the import stops with a message, but rows that were already
                    ' added are still written by UpdateData below.
                    If Common.IsRegistered = False AndAlso Common.LogDB.DBTable.Rows.Count >= 10 Then
                        MessageBox.Show(Common.lngDLL.LoadText(18140), Common.lngDLL.LoadText(2012), MessageBoxButton.OK, MessageBoxImage.Information)
                        ' No fingerprint is saved for a dive that was not imported.
                        CurDive = Nothing
                        Exit For
                    End If
                    NextNr = Import.ImportBase.AddDiveToTable(CurDive, Common.LogDB.DBTable)
                End If

                ImportCount += 1
                ' Progress is the share of new dives imported so far. For example, 3 of 4 new
                ' dives gives 3 / 4 * 100 = 75.
                ProgressBar1.Value = ImportCount / NewCount * 100
                lblStatus.Text = Common.lngDLL.LoadText(20008, ImportCount.ToString, DiveCount.ToString)
            End If
        Next
        ' CurDive is the last dive the loop reached, unless the import stopped early. Its Tag is
        ' handed to SaveFingerprint.
        If CurDive IsNot Nothing AndAlso CurDive.Tag IsNot Nothing Then
            clsUniversal.SaveFingerprint(CurDive.Tag)
        End If
        ' Every row added in the loop is written back to the database in a single call.
        Common.LogDB.UpdateData(Common.LogDB.DBTable)

        'show download complete message
        ProgressBar1.Visibility = Visibility.Collapsed
        ProgressBar1.Value = 0
        lblStatus.Text = Common.lngDLL.LoadText(20009)

        btnDownload.IsEnabled = True
        btnDownload.Content = Common.lngDLL.LoadText(20013)
        btnDownload.Tag = Nothing
        ' Controls are unlocked again, and the port combo box is enabled only when the selected
        ' device needs a port.
        cmbPort.IsEnabled = CType(cmbDevice.SelectedItem, Universal.Device).PortRequired
        cmbManufacturer.IsEnabled = True
        cmbDevice.IsEnabled = True
        chkNewDives.IsEnabled = True

        CType(Me.Resources("HideStatusLabel"), Storyboard).Begin()
    End Sub

    Private Function GetLastDive() As DateTime
        ' Loads only the date and entry time, newest first, so row 0 is the latest logged dive.
        Common.LogDB.LoadData("SELECT Divedate, Entrytime FROM Logbook ORDER BY Divedate DESC, Entrytime DESC", "Logbook")
        If Common.LogDB.DBTable.Rows.Count > 0 Then
            Try
                ' If combining the date and time fails, the date alone is used. An empty logbook
                ' uses 1 January 2000 as the cut-off, so every dive after that counts as new.
                Return Converter.Format.CombineDateTime(Common.LogDB.DBTable.Rows(0).Item(0), Common.LogDB.DBTable.Rows(0).Item(1))
            Catch
                Return Common.LogDB.DBTable.Rows(0).Item(0)
            End Try
        Else
            Return DateSerial(2000, 1, 1)
        End If
    End Function
#End Region

    Private Sub cmbPort_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ComIndex = cmbPort.SelectedIndex
    End Sub

    Private Sub cmbManufacturer_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ' The device handler is detached while the list is cleared and refilled. It is reattached
        ' before index 0 is selected, so that selection updates the port list, checkbox and button
        ' for the first model.
        RemoveHandler cmbDevice.SelectionChanged, AddressOf cmbDevice_SelectionChanged
        cmbDevice.Items.Clear()
        For Each Device In clsUniversal.GetDeviceList(cmbManufacturer.SelectedItem)
            cmbDevice.Items.Add(Device)
        Next
        AddHandler cmbDevice.SelectionChanged, AddressOf cmbDevice_SelectionChanged
        If cmbDevice.Items.Count > 0 Then
            cmbDevice.SelectedIndex = 0
        End If
    End Sub

    Private Sub cmbDevice_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        If cmbDevice.SelectedItem IsNot Nothing Then
            Dim cDevice As Universal.Device = cmbDevice.SelectedItem
            lblInfo.Text = Common.lngDLL.LoadText(20004, cDevice.DeviceName)
            ' The port list is rebuilt only when the transport type changes. LoadPorts itself
            ' updates the Bluetooth field from this device.
            If cDevice.Bluetooth <> Bluetooth Then
                LoadPorts()
            End If
            ' Without fingerprint support the download cannot be limited to new dives, so the
            ' option is disabled and unchecked.
            chkNewDives.IsEnabled = clsUniversal.FingerprintAvailable(cDevice.Manufacturer, cDevice.DeviceName)
            If chkNewDives.IsEnabled = False Then
                chkNewDives.IsChecked = False
            End If
            If cDevice.PortRequired = False Then
                cmbPort.IsEnabled = False
                btnDownload.IsEnabled = True
            Else
                cmbPort.IsEnabled = True
                ' A device that needs a port cannot be downloaded from while no port is listed.
                If cmbPort.Items.Count = 0 Then
                    btnDownload.IsEnabled = False
                Else
                    btnDownload.IsEnabled = True
                End If
            End If
        End If
    End Sub

    Private Sub lblLink_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles lblLink.MouseUp
        Tools.Web.OpenWebsite("http://www.libdivecomputer.org/")
    End Sub

    ''' <summary>
    ''' All inputs are locked for the whole operation. DownloadComplete, DownloadError or the end of
    ''' ImportDives unlocks them again.
    ''' </summary>
    Private Sub btnDownload_Click(sender As Object, e As RoutedEventArgs) Handles btnDownload.Click
        lblStatus.Text = ""
        lblStatus.Visibility = Visibility.Visible
        CType(Me.Resources("ShowStatusLabel"), Storyboard).Begin()
        ProgressBar1.Value = 0
        ProgressBar1.Visibility = Visibility.Visible
        btnDownload.IsEnabled = False
        cmbPort.IsEnabled = False
        cmbManufacturer.IsEnabled = False
        cmbDevice.IsEnabled = False
        chkNewDives.IsEnabled = False
        ErrorOccured = False

        ' A Tag of "Import" means ShowDives has flagged new dives, and the import runs at once.
        ' Otherwise the download settings are passed on and the download starts, with results
        ' arriving through the clsUniversal events.
        If btnDownload.Tag = "Import" Then
            ImportDives()
        Else
            clsUniversal.OnlyNewDives = chkNewDives.IsChecked
            ' With an empty port list, PortName is set to Nothing. That case only reaches here for
            ' devices that need no port.
            clsUniversal.PortName = cmbPort.SelectedItem
            clsUniversal.Download(cmbDevice.SelectedItem)
        End If
    End Sub

    Private Sub btnDownload_MouseEnter(sender As Object, e As MouseEventArgs) Handles btnDownload.MouseEnter
        btnDownload.Background = CType(Application.Current.Resources("ButtonPointerOverBackgroundThemeBrush"), Media.Brush)
        btnDownload.Foreground = CType(Application.Current.Resources("ButtonPointerOverForegroundThemeBrush"), Media.Brush)
    End Sub

    Private Sub btnDownload_MouseLeave(sender As Object, e As MouseEventArgs) Handles btnDownload.MouseLeave
        ' Restores the enabled or disabled theme colours, so hovering does not leave a disabled
        ' button looking active.
        If btnDownload.IsEnabled Then
            btnDownload.Background = CType(Application.Current.Resources("ButtonBackgroundThemeBrush"), Media.Brush)
            btnDownload.Foreground = CType(Application.Current.Resources("ButtonForegroundThemeBrush"), Media.Brush)
            btnDownload.BorderBrush = CType(Application.Current.Resources("ButtonBorderThemeBrush"), Media.Brush)
        Else
            btnDownload.Background = CType(Application.Current.Resources("ButtonDisabledBackgroundThemeBrush"), Media.Brush)
            btnDownload.Foreground = CType(Application.Current.Resources("ButtonDisabledForegroundThemeBrush"), Media.Brush)
            btnDownload.BorderBrush = CType(Application.Current.Resources("ButtonDisabledBorderThemeBrush"), Media.Brush)
        End If
    End Sub

    Private Sub btnDownload_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs) Handles btnDownload.PreviewMouseDown
        btnDownload.Background = CType(Application.Current.Resources("ButtonPressedBackgroundThemeBrush"), Media.Brush)
        btnDownload.Foreground = CType(Application.Current.Resources("ButtonPressedForegroundThemeBrush"), Media.Brush)
    End Sub

    Private Sub btnDownload_PreviewMouseUp(sender As Object, e As MouseButtonEventArgs) Handles btnDownload.PreviewMouseUp
        If btnDownload.IsEnabled Then
            btnDownload.Background = CType(Application.Current.Resources("ButtonPointerOverBackgroundThemeBrush"), Media.Brush)
            btnDownload.Foreground = CType(Application.Current.Resources("ButtonPointerOverForegroundThemeBrush"), Media.Brush)
            btnDownload.BorderBrush = CType(Application.Current.Resources("ButtonBorderThemeBrush"), Media.Brush)
        Else
            btnDownload.Background = CType(Application.Current.Resources("ButtonDisabledBackgroundThemeBrush"), Media.Brush)
            btnDownload.Foreground = CType(Application.Current.Resources("ButtonDisabledForegroundThemeBrush"), Media.Brush)
            btnDownload.BorderBrush = CType(Application.Current.Resources("ButtonDisabledBorderThemeBrush"), Media.Brush)
        End If
    End Sub

    Private Sub btnDownload_TouchDown(sender As Object, e As TouchEventArgs) Handles btnDownload.TouchDown
        btnDownload.Background = CType(Application.Current.Resources("ButtonPressedBackgroundThemeBrush"), Media.Brush)
        btnDownload.Foreground = CType(Application.Current.Resources("ButtonPressedForegroundThemeBrush"), Media.Brush)
    End Sub

    Private Sub btnDownload_TouchUp(sender As Object, e As TouchEventArgs) Handles btnDownload.TouchUp
        btnDownload.Background = CType(Application.Current.Resources("ButtonBackgroundThemeBrush"), Media.Brush)
        btnDownload.Foreground = CType(Application.Current.Resources("ButtonForegroundThemeBrush"), Media.Brush)
    End Sub

    ''' <summary>
    ''' Keeps the button's colours in step with its enabled state, because the state is switched in
    ''' code throughout the download and import.
    ''' </summary>
    Private Sub btnDownload_IsEnabledChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles btnDownload.IsEnabledChanged
        If btnDownload.IsEnabled Then
            btnDownload.Background = CType(Application.Current.Resources("ButtonBackgroundThemeBrush"), Media.Brush)
            btnDownload.Foreground = CType(Application.Current.Resources("ButtonForegroundThemeBrush"), Media.Brush)
            btnDownload.BorderBrush = CType(Application.Current.Resources("ButtonBorderThemeBrush"), Media.Brush)
        Else
            btnDownload.Background = CType(Application.Current.Resources("ButtonDisabledBackgroundThemeBrush"), Media.Brush)
            btnDownload.Foreground = CType(Application.Current.Resources("ButtonDisabledForegroundThemeBrush"), Media.Brush)
            btnDownload.BorderBrush = CType(Application.Current.Resources("ButtonDisabledBorderThemeBrush"), Media.Brush)
        End If
    End Sub

    Private Sub clsUniversal_StatusUpdate(Progress As Integer, Message As Libdivecomputer.StatusMessage) Handles clsUniversal.StatusUpdate
        ProgressBar1.Value = Progress
        ' Only the open, progress and close messages change the text. Any other message updates
        ' the progress bar alone.
        Select Case Message
            Case Libdivecomputer.StatusMessage.DeviceOpen
                lblStatus.Text = "Download started"
            Case Libdivecomputer.StatusMessage.DeviceForEach
                lblStatus.Text = String.Format(Common.lngDLL.LoadText(12039) & " ({0}%)", Progress)
            Case Libdivecomputer.StatusMessage.DeviceClose
                lblStatus.Text = "Download complete"
        End Select
    End Sub

    Private Sub clsUniversal_DownloadComplete() Handles clsUniversal.DownloadComplete
        ' If an error was reported first, this does nothing, so the error text and the controls
        ' that DownloadError set stay as they are.
        If Not ErrorOccured Then
            ProgressBar1.Visibility = Visibility.Collapsed
            ProgressBar1.Value = 0
            lblStatus.Visibility = Visibility.Collapsed
            lblStatus.Text = ""
            btnDownload.IsEnabled = True
            cmbPort.IsEnabled = CType(cmbDevice.SelectedItem, Universal.Device).PortRequired
            cmbManufacturer.IsEnabled = True
            cmbDevice.IsEnabled = True
            chkNewDives.IsEnabled = True
            ShowDives()
        End If
    End Sub

    Private Sub clsUniversal_DownloadError(ErrNr As Libdivecomputer.DeviceStatusEnum) Handles clsUniversal.DownloadError
        ' The status label stays visible with the error name, and only the progress bar is hidden.
        ErrorOccured = True
        lblStatus.Text = "Error: " & ErrNr.ToString
        ProgressBar1.Value = 0
        ProgressBar1.Visibility = Visibility.Collapsed
        btnDownload.IsEnabled = True
        cmbPort.IsEnabled = CType(cmbDevice.SelectedItem, Universal.Device).PortRequired
        cmbManufacturer.IsEnabled = True
        cmbDevice.IsEnabled = True
        chkNewDives.IsEnabled = True
    End Sub

    Private Sub DeviceWatcher_DeviceArrived(sender As Object, e As DriveDetectorEventArgs) Handles DeviceWatcher.DeviceArrived
        ' Only COM devices refresh the list. ComIndex is kept, so the same index is selected again
        ' if it is still in range.
        If e.DeviceType = DriveDetectorEventArgs.eDeviceType.COM Then
            LoadPorts()
        End If
    End Sub

    Private Sub DeviceWatcher_DeviceRemoved(sender As Object, e As DriveDetectorEventArgs) Handles DeviceWatcher.DeviceRemoved
        If e.DeviceType = DriveDetectorEventArgs.eDeviceType.COM Then
            LoadPorts()
        End If
    End Sub

    Private Sub btnBack_MouseEnter(sender As Object, e As MouseEventArgs) Handles btnBack.MouseEnter
        btnBackCircle.Fill = New Media.SolidColorBrush(Media.Color.FromArgb(80, 255, 255, 255))
    End Sub

    Private Sub btnBack_MouseLeave(sender As Object, e As MouseEventArgs) Handles btnBack.MouseLeave
        btnBackCircle.Fill = New Media.SolidColorBrush(Media.Colors.Transparent)
        btnBackCircle.Stroke = New Media.SolidColorBrush(Media.Colors.White)
        btnBackArrow.Fill = New Media.SolidColorBrush(Media.Colors.White)
        btnBackArrow.Stroke = New Media.SolidColorBrush(Media.Colors.White)
    End Sub

    Private Sub btnBack_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles btnBack.MouseDown
        btnBackCircle.Fill = New Media.SolidColorBrush(Media.Colors.LightGray)
        btnBackCircle.Stroke = New Media.SolidColorBrush(Media.Colors.LightGray)
        btnBackArrow.Fill = New Media.SolidColorBrush(Media.Colors.Black)
        btnBackArrow.Stroke = New Media.SolidColorBrush(Media.Colors.Black)
    End Sub

    Private Sub btnBack_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles btnBack.MouseUp
        btnBackCircle.Fill = New Media.SolidColorBrush(Media.Color.FromArgb(80, 255, 255, 255))
        btnBackCircle.Stroke = New Media.SolidColorBrush(Media.Colors.White)
        btnBackArrow.Fill = New Media.SolidColorBrush(Media.Colors.White)
        btnBackArrow.Stroke = New Media.SolidColorBrush(Media.Colors.White)

        ' A SQLite logbook means the window was started from the command line, which closed the
        ' other app. That app is launched again before this window closes.
        If Common.LogDB.DBType = DBConn.DBTypes.SQLiteDB Then
            clsTouch.LaunchApp()
        End If
        Me.Close()
    End Sub

    Private Sub btnClose_MouseEnter(sender As Object, e As MouseEventArgs) Handles btnClose.MouseEnter
        btnClose.Background = New Media.SolidColorBrush(Media.Color.FromArgb(100, 100, 100, 100))
        btnClose.Opacity = 1
    End Sub

    Private Sub btnClose_MouseLeave(sender As Object, e As MouseEventArgs) Handles btnClose.MouseLeave
        btnClose.Background = New Media.SolidColorBrush(Media.Colors.Transparent)
        btnClose.Opacity = 0.7
    End Sub

    Private Sub btnClose_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles btnClose.MouseDown
        btnClose.Background = New Media.SolidColorBrush(Media.Color.FromArgb(100, 50, 50, 50))
    End Sub

    Private Sub btnClose_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles btnClose.MouseUp
        btnClose.Background = New Media.SolidColorBrush(Media.Color.FromArgb(100, 100, 100, 100))
        ' Unlike the back button, closing here does not launch the other app.
        Me.Close()
    End Sub
End Class
