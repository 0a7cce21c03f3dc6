' Runs a four-page import wizard that copies dives from a SQL Server source, either a named
' database on a server or an attached .mdf file, into an Access logbook file. Page one fills
' connection defaults from the registry and lists the source dives. Page two lets the user select
' dives, whose list positions go into SelList when page three opens. Page three sets the options,
' and the last page starts a BackgroundWorker whose DoWork runs Import. Import appends each
' selected dive to the logbook, rebuilding its profiles from sampled series, then optionally
' copies sites, divers, equipment and trips. Progress text reaches a label through ReportProgress,
' and the log in strProt is shown when the worker completes.
Imports Microsoft.Win32

Public Class Form1

    ''' <summary>
    ''' Connection to the SQL Server source. btnRead, both drop-down handlers and Import reconfigure
    ''' and reuse this one instance, opening and closing it around each use.
    ''' </summary>
    Private SbDB As New DBConn
    ''' <summary>
    ''' Builds the profile data for one dive at a time. Because the same builder serves every dive,
    ''' Import clears it before appending the first depth of each dive.
    ''' </summary>
    Private Profile As New Logbook.ProfileBuilder

    Dim Server As String
    Dim Logfile As String
    ''' <summary>
    ''' Current wizard page, 1 to 4. btnNext and btnBack change it and bring the matching panel to
    ''' the front.
    ''' </summary>
    Dim Bild As Integer
    ''' <summary>
    ''' When False, Import stops after ten dives and shows the licence message.
    ''' </summary>
    Dim IsRegistered As Boolean = True
    ''' <summary>
    ''' Import log built by Import on the worker thread, one line per dive. It is copied into
    ''' txtProt once the worker has completed.
    ''' </summary>
    Dim strProt As String
    Dim ToImport As Integer

    ''' <summary>
    ''' Runs Import off the UI thread. Form1_Load enables progress reporting, so the ReportProgress
    ''' calls in Import reach BWorker_ProgressChanged.
    ''' </summary>
    Private WithEvents BWorker As New System.ComponentModel.BackgroundWorker

    ''' <summary>
    ''' Zero-based positions of the selected ListBox1 items. Import compares them with row indexes
    ''' of the Dives table, and these match only because btnRead and Import load that table with the
    ''' same ORDER BY DiveNumber query.
    ''' </summary>
    Private SelList As New List(Of Integer)
    ''' <summary>
    ''' Option flags copied from the check boxes before the worker starts. Each flag enables one of
    ''' the extra copy sections at the end of Import.
    ''' </summary>
    Private ImpPlace As Boolean
    Private ImpBuddy As Boolean
    Private ImpEquipment As Boolean
    Private ImpTrip As Boolean
    ''' <summary>
    ''' Path of the Access logbook that receives the new rows.
    ''' </summary>
    Private LogbookFile As String

    Private Sub Form1_Load(ByVal sender As System.Object, _
ByVal e As System.EventArgs) Handles Me.Load

        Dim args() As String

        ' The wizard starts on page one.
        Bild = 1
        Panel1.BringToFront()
        BWorker.WorkerReportsProgress = True

        ' Parameter von Diving Log übernehmen
        args = System.Environment.GetCommandLineArgs

        ' UBound above zero means at least one argument follows the program path in args(0). With
        ' exactly one argument, reading args(2) throws, and the empty Catch leaves the path box
        ' and its controls as designed.
        If UBound(args) > 0 Then
            Try
                ' When the second argument equals a fixed key, the first argument is taken as the
                ' logbook path. The controls for choosing another file are hidden, and the form
                ' stays on top.
                If args(2) = "LAUNCH_KEY_PLACEHOLDER" Then
                    txtAlreVo.Text = args(1)

                    txtAlreVo.Visible = False
                    Label3.Visible = False
                    Label8.Visible = False
                    btnBrowse2.Visible = False
                    Me.TopMost = True
                Else
                    txtAlreVo.Visible = True
                    Label3.Visible = True
                    Label8.Visible = True
                    btnBrowse2.Visible = True
                    Me.TopMost = False
                End If
            Catch ex As Exception

            End Try
        Else
            ' Without arguments, the logbook path comes from the registry, with an empty string as
            ' the default.
            txtAlreVo.Text = Registry.GetValue("HKEY_CURRENT_USER\Software\Alrevo\Alrevo50\Start", "LogFile", "")
        End If

        ' The server and database defaults come from another registry key; either one can come
        ' back empty.
        cmbServer.Text = Registry.GetValue("HKEY_CURRENT_USER\Software\VB and VBA Program Settings\Scubase\General", "Server", "")
        cmbDatabase.Text = Registry.GetValue("HKEY_CURRENT_USER\Software\VB and VBA Program Settings\Scubase\General", "Database", "")


    End Sub

    ''' <summary>
    ''' Writes all selected dives into the logbook with one UpdateData call after the dive loop. It
    ''' then runs each enabled extra section, and each section loads, fills and updates its own
    ''' target table. SbDB must already be configured by btnRead, which sets its type and its file
    ''' or server. Until On Error Resume Next is reached, errors go to ErrHandler, which skips error
    ''' 5 and aborts on any other error.
    ''' </summary>
    Private Sub Import()
        On Error GoTo ErrHandler

        Dim dPoint As Integer
        Dim i As Integer
        Dim n As Integer
        Dim NextID As Integer
        Dim DSet As System.Data.DataSet
        Dim dRow As System.Data.DataRow
        Dim dAda As System.Data.OleDb.OleDbDataAdapter
        Dim DBL As DBConn
        Dim Limit As Integer
        Dim Taucherdaten As String
        Dim DecoTimes As System.Data.DataTable
        Dim StopTimes, StopDepths As System.Data.DataTable
        Dim iStopDepth As Integer
        Dim Pressures As System.Data.DataTable
        Dim DFTable As System.Data.DataTable
        Dim Temperatures As System.Data.DataTable
        Dim HasTemp, HasDecoTime, HasTank, HasStopTime, HasStopDepth As Boolean
        Dim IsWaves As Boolean

        Dim dtB, dtT As Integer
        Dim tTemp, tPresS As Single
        Dim DecoTime, StopTime As Single
        Dim StopDepth As Single

        Dim ImpMeldung, Meldung As String
        ' Holds the highest dive number in the logbook. It stays 0 for an empty logbook, so the
        ' first automatically numbered dive gets 1.
        Dim Tauchnummer As Integer = 0
        Dim NumberImported As Integer = 0
        ' Counts error-5 failures, such as reads of columns the source table lacks. The log
        ' reports this count as an average per selected dive.
        Dim IgnoredColumns As Integer = 0
        Dim timeX As Integer
        Dim Interval As Integer
        Dim Depth As Single

        ' %1 and %2 are replaced for each dive by the imported count and by the size of the
        ' selection.
        ImpMeldung = "%1 of %2 Dive(s) Imported."

        DBL = New DBConn

        Taucherdaten = ""
        Limit = 0
        strProt = ""

        'Diving Log Logbuch
        DBL.DBType = DBConn.DBTypes.AccessDB
        ' The logbook is always opened as an Access file, whatever the source type is.
        DBL.DBFile = LogbookFile

        'Logbuch nach letzter Dnummer und nummer scannen
        If Not DBL.OpenDB() Then
            MsgBox("Error open Diving Log logbook file.", MsgBoxStyle.Exclamation, Me.Text)
            Exit Sub
        End If

        ' Fetched once. Each imported dive takes this ID and then increments it, so IDs stay
        ' distinct within the run.
        NextID = DBL.GetNextID("Logbook")

        'TABLE
        DBL.LoadData("SELECT * FROM Logbook ORDER BY Number", "Logbook")
        DSet = DBL.DBDataSet
        dAda = DBL.DBDataAdapterOle

        ' Rows are ordered by Number, so the last row holds the highest dive number.
        If DBL.DBTable.Rows.Count > 0 Then
            Tauchnummer = DBL.DBTable.Rows(DBL.DBTable.Rows.Count - 1)("Number")
        End If

        ' %1 is replaced by Limit when the message is shown.
        Taucherdaten = "No Diving Log licence found on this computer. There are %1"
        Taucherdaten += " dives in the logbook, but you can import in the demo version only 10 dives." & vbCrLf & vbCrLf
        Taucherdaten += "Please go to www.logbook-vendor.example to obtain a licence or delete some dives from the logbook."

        ' Limit was set to 0 above, so with that start value the Else branch runs. The per-dive
        ' limit check follows each added row.
        If Limit >= 10 And IsRegistered = False Then
            MessageBox.Show(Replace(Taucherdaten, "%1", Limit), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else

            ' Source reads use the type, file or server that btnRead set on SbDB.
            If SbDB.OpenDB Then
                If SbDB.LoadData("SELECT * FROM Dives ORDER BY DiveNumber", "Dives") Then

                    ' Keeps a reference to the Dives table, because SbDB.DBTable is reloaded by
                    ' the site and profile queries inside the loop.
                    DFTable = SbDB.DBTable

                    ' dPoint walks every source row, and only positions listed in SelList are
                    ' imported.
                    For dPoint = 0 To DFTable.Rows.Count - 1

                        If SelList.Contains(dPoint) Then

                            'Log Daten übertragen
                            dRow = DSet.Tables("Logbook").NewRow

                            With dRow
                                ' The dive number is either the source dive number or the next one
                                ' after the highest logbook number. Example: the logbook ends at
                                ' 57, two dives are selected and the box is unchecked, so the
                                ' dives become 58 and 59.
                                If chkKeepNumber.Checked Then
                                    Tauchnummer = DFTable.Rows(dPoint)("DiveNumber")
                                Else
                                    Tauchnummer += 1
                                End If

                                .Item("ID") = NextID

                                .Item("Number") = Tauchnummer
                                ' The date is stored as a short-date string in the current
                                ' culture. Entrytime keeps only the time of day, because it is
                                ' formatted as short time and parsed back with CDate.
                                .Item("Divedate") = FormatDateTime(DFTable.Rows(dPoint)("DiveStart"), DateFormat.ShortDate)
                                .Item("Entrytime") = CDate(FormatDateTime(DFTable.Rows(dPoint)("DiveStart"), DateFormat.ShortTime))

                                ' With imperial selected, each measurement is converted to metric
                                ' with impConvert; otherwise the source value is copied unchanged.
                                ' Each field is tried first from an X-prefixed column and then
                                ' from the plain column. When both exist, the second assignment
                                ' wins. When a column is missing, the error-5 path skips that
                                ' line.
                                If optImperial.Checked Then
                                    .Item("Depth") = Calculations.Units.impConvert(DFTable.Rows(dPoint)("XMaxDepth"), Calculations.Units.eConvType.FeetToMeter, 2, False, True)
                                    .Item("Depth") = Calculations.Units.impConvert(DFTable.Rows(dPoint)("MaxDepth"), Calculations.Units.eConvType.FeetToMeter, 2, False, True)

                                    .Item("Watertemp") = Calculations.Units.impConvert(DFTable.Rows(dPoint)("XTempBottom"), Calculations.Units.eConvType.FahrenhToCelsius, 2, False, True)
                                    .Item("Watertemp") = Calculations.Units.impConvert(DFTable.Rows(dPoint)("TempBottom"), Calculations.Units.eConvType.FahrenhToCelsius, 2, False, True)

                                    .Item("PresS") = Calculations.Units.impConvert(DFTable.Rows(dPoint)("XTankStart"), Calculations.Units.eConvType.PsiToBar, 2, False, True)
                                    .Item("PresS") = Calculations.Units.impConvert(DFTable.Rows(dPoint)("TankStart"), Calculations.Units.eConvType.PsiToBar, 2, False, True)

                                    .Item("PresE") = Calculations.Units.impConvert(DFTable.Rows(dPoint)("XTankEnd"), Calculations.Units.eConvType.PsiToBar, 2, False, True)
                                    .Item("PresE") = Calculations.Units.impConvert(DFTable.Rows(dPoint)("TankEnd"), Calculations.Units.eConvType.PsiToBar, 2, False, True)

                                    .Item("Tanksize") = Calculations.Units.impConvert(DFTable.Rows(dPoint)("XTanksize"), Calculations.Units.eConvType.CuftToLiter, 2, False, True)
                                    .Item("Tanksize") = Calculations.Units.impConvert(DFTable.Rows(dPoint)("Tanksize"), Calculations.Units.eConvType.CuftToLiter, 2, False, True)

                                    .Item("Airtemp") = Calculations.Units.impConvert(DFTable.Rows(dPoint)("XAirTemperature"), Calculations.Units.eConvType.FahrenhToCelsius, 2, False, True)
                                    .Item("Airtemp") = Calculations.Units.impConvert(DFTable.Rows(dPoint)("AirTemperature"), Calculations.Units.eConvType.FahrenhToCelsius, 2, False, True)

                                    .Item("PresW") = Calculations.Units.impConvert(DFTable.Rows(dPoint)("XTankWP"), Calculations.Units.eConvType.PsiToBar, 2, False, True)
                                    .Item("PresW") = Calculations.Units.impConvert(DFTable.Rows(dPoint)("TankWP"), Calculations.Units.eConvType.PsiToBar, 2, False, True)

                                    ' Weight is run through NullCheck and parsed to Double before
                                    ' the unit conversion.
                                    .Item("Weight") = Calculations.Units.impConvert(Double.Parse(Main.NullCheck(DFTable.Rows(dPoint)("XWeights"), Main.FTyp.Zahl)), Calculations.Units.eConvType.LbsToKg, 2, False, True)
                                    .Item("Weight") = Calculations.Units.impConvert(Double.Parse(Main.NullCheck(DFTable.Rows(dPoint)("Weights"), Main.FTyp.Zahl)), Calculations.Units.eConvType.LbsToKg, 2, False, True)
                                Else

                                    .Item("Depth") = DFTable.Rows(dPoint)("XMaxDepth")
                                    .Item("Depth") = DFTable.Rows(dPoint)("MaxDepth")

                                    .Item("Watertemp") = DFTable.Rows(dPoint)("XTempBottom")
                                    .Item("Watertemp") = DFTable.Rows(dPoint)("TempBottom")

                                    .Item("PresS") = DFTable.Rows(dPoint)("XTankStart")
                                    .Item("PresS") = DFTable.Rows(dPoint)("TankStart")

                                    .Item("PresE") = DFTable.Rows(dPoint)("XTankEnd")
                                    .Item("PresE") = DFTable.Rows(dPoint)("TankEnd")

                                    .Item("Tanksize") = DFTable.Rows(dPoint)("XTanksize")
                                    .Item("Tanksize") = DFTable.Rows(dPoint)("Tanksize")

                                    .Item("Airtemp") = DFTable.Rows(dPoint)("XAirTemperature")
                                    .Item("Airtemp") = DFTable.Rows(dPoint)("AirTemperature")

                                    .Item("PresW") = DFTable.Rows(dPoint)("XTankWP")
                                    .Item("PresW") = DFTable.Rows(dPoint)("TankWP")

                                    .Item("Weight") = Double.Parse(Main.NullCheck(DFTable.Rows(dPoint)("XWeights"), Main.FTyp.Zahl))
                                    .Item("Weight") = Double.Parse(Main.NullCheck(DFTable.Rows(dPoint)("Weights"), Main.FTyp.Zahl))
                                End If

                                ' Fields that need no unit conversion follow the same pattern: the
                                ' X-prefixed column first, then the plain column.
                                .Item("Divetime") = DFTable.Rows(dPoint)("XBottomTime")
                                .Item("Divetime") = DFTable.Rows(dPoint)("BottomTime")

                                .Item("Surfint") = DFTable.Rows(dPoint)("XSurfaceInterval")
                                .Item("Surfint") = DFTable.Rows(dPoint)("SurfaceInterval")

                                .Item("Buddy") = DFTable.Rows(dPoint)("XBuddy")
                                .Item("Buddy") = DFTable.Rows(dPoint)("Buddy")

                                .Item("VisHor") = DFTable.Rows(dPoint)("XVisibility")
                                .Item("VisHor") = DFTable.Rows(dPoint)("Visibility")

                                .Item("UWCurrent") = DFTable.Rows(dPoint)("XCurrentStrength")
                                .Item("UWCurrent") = DFTable.Rows(dPoint)("CurrentStrength")

                                .Item("Gas") = DFTable.Rows(dPoint)("XGas")
                                .Item("Gas") = DFTable.Rows(dPoint)("Gas")

                                ' Surface is left unset when XWaves is null. A value that parses
                                ' as a Boolean becomes Yes or No, so True gives Yes; any other
                                ' text is copied as it is.
                                If Not DFTable.Rows(dPoint)("XWaves") Is System.DBNull.Value Then

                                    If Boolean.TryParse(DFTable.Rows(dPoint)("XWaves"), IsWaves) Then
                                        If IsWaves Then
                                            .Item("Surface") = "Yes"
                                        Else
                                            .Item("Surface") = "No"

                                        End If
                                    Else
                                        .Item("Surface") = DFTable.Rows(dPoint)("XWaves")
                                    End If

                                End If

                                .Item("Comments") = DFTable.Rows(dPoint)("XComment")
                                .Item("Comments") = DFTable.Rows(dPoint)("Comment")

                                .Item("Deco") = DFTable.Rows(dPoint)("XDeco")
                                .Item("Deco") = DFTable.Rows(dPoint)("Deco")

                                .Item("Weather") = DFTable.Rows(dPoint)("XWeather")
                                .Item("Weather") = DFTable.Rows(dPoint)("Weather")

                                .Item("Divesuit") = DFTable.Rows(dPoint)("XDivesuit")
                                .Item("Divesuit") = DFTable.Rows(dPoint)("Divesuit")

                                .Item("Computer") = DFTable.Rows(dPoint)("XComputer")
                                .Item("Computer") = DFTable.Rows(dPoint)("Computer")

                                'Site 
                                SbDB.LoadData("SELECT * FROM Sites WHERE SiteID = " & DFTable.Rows(dPoint)("SiteID"), "Site")

                                ' Location fields are filled from the first matching site. With no
                                ' match, they stay unset.
                                If SbDB.DBTable.Rows.Count > 0 Then
                                    .Item("Country") = SbDB.DBTable.Rows(0)("SiteRegion")
                                    .Item("City") = SbDB.DBTable.Rows(0)("SiteLandReference")
                                    .Item("Place") = SbDB.DBTable.Rows(0)("Site")
                                    .Item("Altitude") = SbDB.DBTable.Rows(0)("SiteAltitude")
                                End If

                                'Profil
                                SbDB.LoadData("SELECT * FROM Profiles WHERE DiveID = " & DFTable.Rows(dPoint)("DiveID") & " AND Series = 2 ORDER BY DiveTime", "Profile")

                                ' A profile needs at least two series 2 depth samples, because the
                                ' sample interval is the time between the first two.
                                If SbDB.DBTable.Rows.Count > 1 Then
                                    ' Example: samples at DiveTime 0 and 10 give an Interval of
                                    ' 10. Every later step, and every secondary series, is counted
                                    ' in this unit.
                                    Interval = SbDB.DBTable.Rows(1)("DiveTime") - SbDB.DBTable.Rows(0)("DiveTime")
                                    ' Profile is shared across dives, so it is cleared before the
                                    ' first depth of this dive is appended.
                                    Profile.Clear()

                                    'Messwert 1
                                    Depth = SbDB.DBTable.Rows(0)("ProfileValue")

                                    If optImperial.Checked Then
                                        Depth = Calculations.Units.impConvert(Depth, Calculations.Units.eConvType.FeetToMeter, 2, False, False)
                                    End If

                                    Profile.Append1(Depth)

                                    'Profil1
                                    For n = 1 To SbDB.DBTable.Rows.Count - 1

                                        ' A gap wider than the interval is filled with repeated
                                        ' points, so the profile keeps one point per interval.
                                        ' Example: with Interval 10 and samples at 20 and then 40,
                                        ' timeX starts at 20. The loop appends the depth at 40 for
                                        ' timeX 20 and 30 and stops at 40, so the gap yields two
                                        ' points.
                                        If (SbDB.DBTable.Rows(n)("DiveTime") - SbDB.DBTable.Rows(n - 1)("DiveTime")) > Interval Then
                                            timeX = SbDB.DBTable.Rows(n - 1)("DiveTime")

                                            'Werte zwischen einfügen
                                            Do While timeX < SbDB.DBTable.Rows(n)("DiveTime")

                                                ' Each filler point takes the depth of the later
                                                ' sample, not the earlier one.
                                                Depth = SbDB.DBTable.Rows(n)("ProfileValue")

                                                If optImperial.Checked Then
                                                    Depth = Calculations.Units.impConvert(Depth, Calculations.Units.eConvType.FeetToMeter, 2, False, False)
                                                End If

                                                Profile.Append1(Depth)
                                                timeX += Interval
                                            Loop
                                        Else
                                            'Messwerte übertragen
                                            Depth = SbDB.DBTable.Rows(n)("ProfileValue")

                                            If optImperial.Checked Then
                                                Depth = Calculations.Units.impConvert(Depth, Calculations.Units.eConvType.FeetToMeter, 2, False, False)
                                            End If

                                            Profile.Append1(Depth)
                                        End If
                                    Next

                                    'Profil 5 Temperatur einlesen
                                    SbDB.LoadData("SELECT * FROM Profiles WHERE DiveID = " & DFTable.Rows(dPoint)("DiveID") & " AND Series = 5 ORDER BY DiveTime", "Profile")

                                    ' Series 5 holds temperatures. Only the first value is read
                                    ' here, as the start value; the remaining samples are stepped
                                    ' through below.
                                    Temperatures = SbDB.DBTable

                                    ' With no samples, HasTemp is False and 0 is used for every
                                    ' temperature point.
                                    If Temperatures.Rows.Count > 0 Then
                                        HasTemp = True
                                        tTemp = Temperatures.Rows(0)("ProfileValue")

                                        If optImperial.Checked Then
                                            tTemp = Calculations.Units.impConvert(tTemp, Calculations.Units.eConvType.FahrenhToCelsius, 2, False, False)
                                        End If
                                    Else
                                        HasTemp = False
                                        tTemp = 0
                                    End If

                                    'Profil 9 Tankdruck
                                    SbDB.LoadData("SELECT * FROM Profiles WHERE DiveID = " & DFTable.Rows(dPoint)("DiveID") & " AND Series = 9 ORDER BY DiveTime", "Profile")
                                    ' Series 9 holds tank pressure. It is handled like the
                                    ' temperatures and converted from psi when imperial is
                                    ' selected.
                                    Pressures = SbDB.DBTable

                                    If Pressures.Rows.Count > 0 Then
                                        HasTank = True
                                        tPresS = Pressures.Rows(0)("ProfileValue")

                                        If optImperial.Checked Then
                                            tPresS = Calculations.Units.impConvert(tPresS, Calculations.Units.eConvType.PsiToBar, 2, False, False)
                                        End If
                                    Else
                                        HasTank = False
                                        tPresS = 0
                                    End If

                                    'Profil 5 & 9 übertragen
                                    If HasTemp Or HasTank Then
                                        ' CalcValues is called before ProfilePoints(1) is read as
                                        ' the step count for the loop below.
                                        Profile.CalcValues()
                                        dtB = 0
                                        dtT = 0

                                        ' Step i stands for time i * Interval. A sample is taken
                                        ' at the first step that reaches its DiveTime; until the
                                        ' next one, the last value is carried forward.
                                        For i = 1 To Profile.ProfilePoints(1)
                                            ' At most one sample per series is taken at each step.
                                            ' Example: with Interval 10 and temperatures at 0 and
                                            ' 25, step 1 (time 10) takes the first sample, step 2
                                            ' (time 20) repeats it, and step 3 (time 30) takes the
                                            ' sample at 25.
                                            If dtB < Temperatures.Rows.Count Then
                                                If Temperatures.Rows(dtB)("DiveTime") <= i * Interval Then
                                                    tTemp = Temperatures.Rows(dtB)("ProfileValue")

                                                    If optImperial.Checked Then
                                                        tTemp = Calculations.Units.impConvert(tTemp, Calculations.Units.eConvType.FahrenhToCelsius, 2, False, False)
                                                    End If

                                                    dtB += 1
                                                End If
                                            End If

                                            If dtT < Pressures.Rows.Count Then
                                                If Pressures.Rows(dtT)("DiveTime") <= i * Interval Then
                                                    tPresS = Pressures.Rows(dtT)("ProfileValue")

                                                    If optImperial.Checked Then
                                                        tPresS = Calculations.Units.impConvert(tPresS, Calculations.Units.eConvType.PsiToBar, 2, False, False)
                                                    End If

                                                    dtT += 1
                                                End If
                                            End If

                                            ' Appends one point per depth step, carrying the
                                            ' current temperature and pressure plus two zero
                                            ' fields.
                                            Profile.Append2(tTemp, tPresS, 0, 0)

                                        Next
                                    End If

                                    'Profil 4 einlesen
                                    SbDB.LoadData("SELECT * FROM Profiles WHERE DiveID = " & DFTable.Rows(dPoint)("DiveID") & " AND Series = 4 ORDER BY DiveTime", "Profile")
                                    ' Series 4, 3 and 1 give the deco time, stop time and stop
                                    ' depth. Each series starts from its first sample, or from 0
                                    ' when it has none, and only stop depth is unit-converted.
                                    DecoTimes = SbDB.DBTable

                                    If DecoTimes.Rows.Count > 0 Then
                                        HasDecoTime = True
                                        DecoTime = DecoTimes.Rows(0)("ProfileValue")
                                    Else
                                        HasDecoTime = False
                                        DecoTime = 0
                                    End If

                                    'Profil 3
                                    SbDB.LoadData("SELECT * FROM Profiles WHERE DiveID = " & DFTable.Rows(dPoint)("DiveID") & " AND Series = 3 ORDER BY DiveTime", "Profile")
                                    StopTimes = SbDB.DBTable

                                    If StopTimes.Rows.Count > 0 Then
                                        HasStopTime = True
                                        StopTime = StopTimes.Rows(0)("ProfileValue")
                                    Else
                                        HasStopTime = False
                                        StopTime = 0
                                    End If

                                    'Profil 1
                                    SbDB.LoadData("SELECT * FROM Profiles WHERE DiveID = " & DFTable.Rows(dPoint)("DiveID") & " AND Series = 1 ORDER BY DiveTime", "Profile")
                                    StopDepths = SbDB.DBTable

                                    If StopDepths.Rows.Count > 0 Then
                                        HasStopDepth = True
                                        StopDepth = StopDepths.Rows(0)("ProfileValue")

                                        If optImperial.Checked Then
                                            StopDepth = Calculations.Units.impConvert(StopDepth, Calculations.Units.eConvType.FeetToMeter, 2, False, False)
                                        End If
                                    Else
                                        HasStopDepth = False
                                        StopDepth = 0
                                    End If

                                    ' Runs when at least one of the three series has samples. A
                                    ' series with no samples contributes 0 at every step.
                                    If HasDecoTime Or HasStopTime Or HasStopDepth Then

                                        ' CalcValues is called again, after any Append2 points
                                        ' were added, before the step count is read.
                                        Profile.CalcValues()
                                        dtB = 0
                                        dtT = 0
                                        iStopDepth = 0

                                        ' This uses the same step rule as the series 5 and 9 loop:
                                        ' a sample is taken at the first step that reaches its
                                        ' time, else the previous value repeats.
                                        For i = 1 To Profile.ProfilePoints(1)
                                            ' Uses the same stepping as the temperature loop. The
                                            ' three indexes advance independently of each other.
                                            If dtB < DecoTimes.Rows.Count Then
                                                If DecoTimes.Rows(dtB)("DiveTime") <= i * Interval Then
                                                    DecoTime = DecoTimes.Rows(dtB)("ProfileValue")
                                                    dtB += 1
                                                End If
                                            End If

                                            If dtT < StopTimes.Rows.Count Then
                                                If StopTimes.Rows(dtT)("DiveTime") <= i * Interval Then
                                                    StopTime = StopTimes.Rows(dtT)("ProfileValue")
                                                    dtT += 1
                                                End If
                                            End If

                                            If iStopDepth < StopDepths.Rows.Count Then
                                                If StopDepths.Rows(iStopDepth)("DiveTime") <= i * Interval Then
                                                    StopDepth = StopDepths.Rows(iStopDepth)("ProfileValue")

                                                    If optImperial.Checked Then
                                                        StopDepth = Calculations.Units.impConvert(StopDepth, Calculations.Units.eConvType.FeetToMeter, 2, False, False)
                                                    End If

                                                    iStopDepth += 1
                                                End If
                                            End If

                                            ' CInt rounds each value to the nearest whole number,
                                            ' with halves going to even, so a stop time of 2.5 is
                                            ' stored as 2.
                                            Profile.Append4(CInt(DecoTime), CInt(StopTime), CInt(StopDepth))
                                        Next

                                    End If

                                    'Profil in Dataset bringen
                                    .Item("ProfileInt") = Interval
                                    ' The builder's series 1, 2 and 4 are stored next to
                                    ' ProfileInt, which records the step length.
                                    .Item("Profile") = Profile(1)
                                    .Item("Profile2") = Profile(2)
                                    .Item("Profile4") = Profile(4)


                                Else
                                    ' Without two series 2 depth samples there is no interval, so
                                    ' no profile is built, and ProfileInt stays unset.
                                    .Item("Profile") = ""
                                End If

                            End With

                            ' The row is only added to the in-memory table. Nothing reaches the
                            ' file until UpdateData runs after the loop.
                            DSet.Tables("Logbook").Rows.Add(dRow)

                            ' Log line example: source dive 12 imported as number 58 gives
                            ' "Imported dive 12 as number 58".
                            Meldung = Replace("Imported dive %1 as number %2", "%1", DFTable.Rows(dPoint)("DiveNumber"))
                            Meldung = Replace(Meldung, "%2", Tauchnummer)
                            strProt += Meldung & vbCrLf
                            NumberImported += 1

                            ' Progress example: the third of five selected dives gives "3 of 5
                            ' Dive(s) Imported."
                            Meldung = Replace(ImpMeldung, "%1", NumberImported)
                            Meldung = Replace(Meldung, "%2", SelList.Count)

                            ' The percentage is always 0. Only the text in UserState is used, and
                            ' BWorker_ProgressChanged shows it on the UI thread.
                            BWorker.ReportProgress(0, Meldung)

                            NextID += 1
                            Limit += 1

                            ' With IsRegistered False, the tenth imported dive ends the loop. The
                            ' ten rows already added are still written by UpdateData.
                            If Limit >= 10 And IsRegistered = False Then
                                MessageBox.Show(Replace(Taucherdaten, "%1", Limit), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                Exit For
                            End If

                        End If

                    Next

                    'Daten übertragen
                    BWorker.ReportProgress(0, "Please wait, storing data...")
                    ' Writes all selected dives in one call through the adapter from the Logbook
                    ' load. This must come before the extra sections, because they replace DBL's
                    ' data set and adapter.
                    DBL.UpdateData(DSet, "Logbook", dAda)

                End If
            End If

            ' Once this runs, any failing line in the rest of Import is skipped instead of
            ' reaching ErrHandler. That includes the place, buddy, equipment and trip sections.
            On Error Resume Next

            ' Reports the average number of ignored columns per selected dive. Example: 40 errors
            ' over 8 dives logs 5.
            If IgnoredColumns > 0 Then
                strProt += "Ignored Columns: " & (IgnoredColumns / SelList.Count).ToString
            End If

        End If

        ' The extra sections run whether or not any dive was imported. Each one copies the whole
        ' source table, with no selection.
        If ImpPlace Then

            ' Loading the rows with ID -1 gives the Place table's columns for the new rows. The
            ' in-memory table keeps the name Logbook, which the code below uses.
            DBL.LoadData("SELECT * FROM Place WHERE ID=-1", "Logbook")
            DSet = DBL.DBDataSet
            dAda = DBL.DBDataAdapterOle

            ' All source sites are copied, in order of site name.
            SbDB.LoadData("SELECT * FROM Sites ORDER BY Site", "Sites")
            'Places
            For Each dRowW As System.Data.DataRow In SbDB.DBTable.Rows()

                ' For each new row, GetNextID is asked with the in-memory table, which already
                ' holds the rows added earlier in this loop.
                dRow = DSet.Tables("Logbook").NewRow

                'ID
                dRow.Item("ID") = DBL.GetNextID(DSet.Tables("Logbook"))
                'Strings
                dRow.Item("Place") = dRowW("Site")
                dRow.Item("WaterName") = dRowW("SiteWaterBody")
                dRow.Item("Altitude") = dRowW("SiteAltitude")
                dRow.Item("Difficulty") = dRowW("SiteDifficulty")

                ' The comment text is turned into a string with ToNormalString and then converted
                ' from RTF to plain text.
                dRow.Item("Comments") = Converter.RTF.ToText(Converter.Format.ToNormalString(dRowW("SiteComment")))

                'Lat Lon
                If Not dRowW("SiteLatitude") Is System.DBNull.Value Then
                    ' Coordinates are converted only when present. A null latitude or longitude
                    ' leaves the target column unset.
                    dRow.Item("Lat") = Converter.Geo.DoubleToWGS84(dRowW("SiteLatitude"), Converter.Geo.eCoordinateType.Latitude)
                End If

                If Not dRowW("SiteLongitude") Is System.DBNull.Value Then
                    dRow.Item("Lon") = Converter.Geo.DoubleToWGS84(dRowW("SiteLongitude"), Converter.Geo.eCoordinateType.Longitude)
                End If

                'Water
                If Converter.Format.ToNormalString(dRowW("SiteWater")) = "Salt" Then
                    ' Salt maps to 1 and Fresh to 2. Any other text leaves Water unset.
                    dRow.Item("Water") = 1
                ElseIf Converter.Format.ToNormalString(dRowW("SiteWater")) = "Fresh" Then
                    dRow.Item("Water") = 2
                End If

                'Rating
                Select Case Converter.Format.ToNormalString(dRowW("SiteRating"))
                    ' The rating is the number of stars, one to five. Any other text, including
                    ' empty text, gives 0.
                    Case "*"
                        dRow.Item("Rating") = 1
                    Case "**"
                        dRow.Item("Rating") = 2
                    Case "***"
                        dRow.Item("Rating") = 3
                    Case "****"
                        dRow.Item("Rating") = 4
                    Case "*****"
                        dRow.Item("Rating") = 5
                    Case Else
                        dRow.Item("Rating") = 0
                End Select

                DSet.Tables("Logbook").Rows.Add(dRow)

            Next

            ' Daten übertragen
            DBL.UpdateData(DSet, "Logbook", dAda)
        End If

        'Buddies
        If ImpBuddy Then

            ' Buddies use the same pattern: an ID -1 query gives the Buddy table's columns, then
            ' one new row is added per source diver.
            DBL.LoadData("SELECT * FROM Buddy WHERE ID=-1", "Logbook")
            DSet = DBL.DBDataSet
            dAda = DBL.DBDataAdapterOle

            SbDB.LoadData("SELECT * FROM Divers ORDER BY Diver", "Divers")
            'Buddies
            For Each dRowW As System.Data.DataRow In SbDB.DBTable.Rows()

                dRow = DSet.Tables("Logbook").NewRow

                'ID
                dRow.Item("ID") = DBL.GetNextID(DSet.Tables("Logbook"))
                'Strings
                dRow.Item("Firstname") = dRowW("DiverFirstName")
                dRow.Item("Lastname") = dRowW("DiverLastName")
                dRow.Item("Street") = dRowW("DiverAddress1")
                dRow.Item("City") = dRowW("DiverCity")
                dRow.Item("State") = dRowW("DiverState")
                dRow.Item("Country") = dRowW("DiverCountry")
                dRow.Item("Zip") = dRowW("DiverZip")
                dRow.Item("Phone") = dRowW("DiverPhone")
                dRow.Item("Email") = dRowW("DiverEmail")

                dRow.Item("Comments") = Converter.RTF.ToText(Converter.Format.ToNormalString(dRowW("DiverComment")))


                DSet.Tables("Logbook").Rows.Add(dRow)

            Next

            ' Daten übertragen
            DBL.UpdateData(DSet, "Logbook", dAda)
        End If

        If ImpEquipment Then

            ' Equipment uses the same pattern, reading the source rows in order of equipment name.
            DBL.LoadData("SELECT * FROM Equipment WHERE ID=-1", "Logbook")
            DSet = DBL.DBDataSet
            dAda = DBL.DBDataAdapterOle

            SbDB.LoadData("SELECT * FROM Equipment ORDER BY Equipment", "Equipment")

            'Equipment
            For Each dRowW As System.Data.DataRow In SbDB.DBTable.Rows()

                ' Object joins the equipment name and the model with a space, using
                ' CombineStrings.
                dRow = DSet.Tables("Logbook").NewRow

                'ID
                dRow.Item("ID") = DBL.GetNextID(DSet.Tables("Logbook"))
                'Strings
                dRow.Item("Object") = Converter.Format.CombineStrings(Converter.Format.ToNormalString(dRowW("Equipment")), " ", Converter.Format.ToNormalString(dRowW("EquipmentModel")))
                dRow.Item("Serial") = dRowW("EquipmentSerialNumber")
                dRow.Item("Manufacturer") = dRowW("EquipmentManufacturer")
                dRow.Item("Shop") = dRowW("EquipmentDealer")
                dRow.Item("DateP") = dRowW("EquipmentPurchaseDate")
                dRow.Item("Price") = dRowW("EquipmentPurchasePrice")
                dRow.Item("DateRN") = dRowW("EquipmentNextMaintenance")

                dRow.Item("Comments") = Converter.RTF.ToText(Converter.Format.ToNormalString(dRowW("EquipmentComment")))

                DSet.Tables("Logbook").Rows.Add(dRow)

            Next

            ' Daten übertragen
            DBL.UpdateData(DSet, "Logbook", dAda)
        End If

        'Trips
        If ImpTrip Then

            ' Trips use the same pattern and are copied in TripStart order.
            DBL.LoadData("SELECT * FROM Trip WHERE ID=-1", "Logbook")
            DSet = DBL.DBDataSet
            dAda = DBL.DBDataAdapterOle

            SbDB.LoadData("SELECT * FROM Trips ORDER BY TripStart", "Trips")

            For Each dRowW As System.Data.DataRow In SbDB.DBTable.Rows()

                dRow = DSet.Tables("Logbook").NewRow

                'ID
                dRow.Item("ID") = DBL.GetNextID(DSet.Tables("Logbook"))
                'Strings
                dRow.Item("StartDate") = dRowW("TripStart")
                dRow.Item("EndDate") = dRowW("TripEnd")
                dRow.Item("TripName") = dRowW("YName")

                dRow.Item("Comments") = Converter.RTF.ToText(Converter.Format.ToNormalString(dRowW("YComment")))

                DSet.Tables("Logbook").Rows.Add(dRow)

            Next

            ' Daten übertragen
            DBL.UpdateData(DSet, "Logbook", dAda)
        End If


        ' Both connections are closed on the normal path. ErrHandler closes them as well for
        ' errors that abort the import.
        SbDB.CloseDB()
        DBL.CloseDB()

        Exit Sub

ErrHandler:
        ' Any error other than 5 shows its number and text, closes both databases and ends Import.
        ' Inside the dive loop this happens before UpdateData, so none of that run's dives are
        ' written.
        Select Case Err.Number
            ' Error 5 is counted, and execution continues at the line after the one that failed.
            Case 5
                IgnoredColumns += 1
                Resume Next

        End Select

        ' Shown from the worker thread. After this, Import ends and the worker completes, and
        ' strProt still holds the lines for dives added before the error.
        MessageBox.Show("Error " & Err.Number & vbCrLf & vbCrLf & Err.Description, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)

        SbDB.CloseDB()
        DBL.CloseDB()

    End Sub

    ''' <summary>
    ''' Opens a file dialog for an attached SQL Server .mdf source file, starting from the current
    ''' text.
    ''' </summary>
    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click

        OpenFileDialog1.FileName = cmbDatabase.Text
        OpenFileDialog1.Filter = "SQL Server Files (*.mdf)|*.mdf"

        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            cmbDatabase.Text = OpenFileDialog1.FileName
        End If

    End Sub

    ''' <summary>
    ''' Opens a file dialog for the target Access logbook, starting from the current path.
    ''' </summary>
    Private Sub btnBrowse2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse2.Click
        OpenFileDialog1.FileName = txtAlreVo.Text
        OpenFileDialog1.Filter = "Diving Log (*.mdb)|*.mdb"

        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtAlreVo.Text = OpenFileDialog1.FileName
        End If

    End Sub

    ''' <summary>
    ''' Configures SbDB from the page-one controls and fills ListBox1 with one entry per source
    ''' dive. The entries are in the same order in which Import later reads the rows.
    ''' </summary>
    Private Sub btnRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRead.Click

        Dim i As Integer
        Dim n As String
        Me.Cursor = Cursors.WaitCursor


        ' A name ending in .mdf is treated as an attached database file, with the SQL version
        ' chosen by the option button. Any other text is taken as a database name on the chosen
        ' server.
        If cmbDatabase.Text.EndsWith(".mdf") Then
            SbDB.DBType = DBConn.DBTypes.SqlServerFile
            SbDB.DBFile = cmbDatabase.Text

            If optSQL2008.Checked Then
                SbDB.SQLVersion = DBConn.eSQLVersion.Ver2008
            Else
                SbDB.SQLVersion = DBConn.eSQLVersion.Ver2012
            End If

        Else
            SbDB.DBType = DBConn.DBTypes.SqlServerDB
            SbDB.DBName = cmbDatabase.Text
            SbDB.DBServer = cmbServer.Text
        End If

        ListBox1.Items.Clear()

        If SbDB.OpenDB() Then
            If SbDB.LoadData("SELECT * FROM Dives ORDER BY DiveNumber", "Dives") Then

                ' Each entry is the dive number, a dash and the DiveStart text, for example "12 -
                ' " followed by the start time.
                For i = 0 To SbDB.DBTable.Rows.Count - 1
                    n = SbDB.DBTable.Rows(i)("DiveNumber").ToString

                    n = n & " - " & SbDB.DBTable.Rows(i)("DiveStart").ToString

                    ListBox1.Items.Add(n)
                Next
            End If
            ' The connection is closed after listing. Import reopens it with these same settings.
            SbDB.CloseDB()
        Else

            ' When the connection fails on Windows Vista or later and the program has no admin
            ' rights, a hint to run it elevated is shown. Otherwise the list just stays empty.
            If RunsOnVista() And Main.HasAdminRights() = False Then
                MessageBox.Show("Try to run the program as administrator on Windows Vista or later.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        End If

        ' Shows how many dives were listed.
        Label4.Text = "Dives in logbook: " & ListBox1.Items.Count.ToString

        ' Next becomes enabled once at least one dive is listed.
        If ListBox1.Items.Count > 0 Then
            btnNext.Enabled = True
        End If

        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Selects every listed dive. Each SetSelected call raises SelectedIndexChanged, which keeps
    ''' the count label current.
    ''' </summary>
    Private Sub btnSelAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelAll.Click

        Dim i As Integer

        For i = 0 To ListBox1.Items.Count - 1
            ListBox1.SetSelected(i, True)
        Next

    End Sub

    Private Sub btnSelNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelNone.Click
        Dim i As Integer

        For i = 0 To ListBox1.Items.Count - 1
            ListBox1.SetSelected(i, False)
        Next
    End Sub

    ''' <summary>
    ''' Advances the wizard one page. Page 2 requires the logbook file to exist, page 3 copies the
    ''' selection into SelList, and page 4 starts the import.
    ''' </summary>
    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click
        Dim i As Integer
        Dim S As String

        Bild += 1

        ' Bild has already been incremented, so each case names the page being entered.
        Select Case Bild
            Case 2
                If Not System.IO.File.Exists(txtAlreVo.Text) Then
                    MessageBox.Show("Diving Log Logbook file not found!", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ' Undoes the increment so the user stays on page one.
                    Bild -= 1
                    Exit Sub
                End If

                Panel2.BringToFront()
                lblInfo.Text = "Select Dives"

                S = "%1 of %2 Dive(s) Selected."
                S = Replace(S, "%1", ListBox1.SelectedItems.Count)

                Label7.Text = Replace(S, "%2", ListBox1.Items.Count)
                btnBack.Enabled = True
            Case 3
                ' SelList is rebuilt from scratch, so a change of selection made after going back
                ' is picked up before Finish.
                SelList.Clear()

                For i = 0 To ListBox1.Items.Count - 1
                    If ListBox1.GetSelected(i) Then
                        SelList.Add(i)
                    End If
                Next

                Panel3.BringToFront()
                lblInfo.Text = "Import Options"
                btnNext.Text = "Finish"

            Case 4

                Panel4.BringToFront()
                lblInfo.Text = "Importing..."
                btnClose.Text = "Close"
                btnClose.Enabled = False
                btnNext.Visible = False
                btnBack.Visible = False

                ToImport = ListBox1.SelectedItems.Count

                ' The logbook path and the options are copied to fields before the worker starts,
                ' so Import reads these fields rather than the controls.
                LogbookFile = txtAlreVo.Text
                ImpPlace = chkImpPlace.Checked
                ImpBuddy = chkImpBuddy.Checked
                ImpEquipment = chkImpEquipment.Checked
                ImpTrip = chkImpTrip.Checked

                ' RunWorkerAsync is called only when no import is running, since starting a busy
                ' worker would throw.
                If BWorker.IsBusy <> True Then
                    BWorker.RunWorkerAsync()
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Steps back one page. Back is hidden on page 4, so this only moves from page 3 to 2 or from
    ''' page 2 to 1.
    ''' </summary>
    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        Bild -= 1

        Select Case Bild
            Case 1
                Panel1.BringToFront()
                lblInfo.Text = "Enter the connection informations and click on 'Connect'"
                btnBack.Enabled = False

            Case 2
                Panel2.BringToFront()
                lblInfo.Text = "Select Dives"
                ' Going back from the options page restores the Next caption that page 3 had
                ' changed to Finish.
                btnNext.Text = "Next >"

        End Select
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Keeps the selected-count label in step with the list, for example "3 of 20 Dive(s)
    ''' Selected."
    ''' </summary>
    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged


        Dim S As String
        S = "%1 of %2 Dive(s) Selected."

        S = Replace(S, "%1", ListBox1.SelectedItems.Count)

        Label7.Text = Replace(S, "%2", ListBox1.Items.Count)
    End Sub

    ''' <summary>
    ''' Lists SQL Server instances each time the drop-down opens. Each entry is the first two
    ''' columns of a row joined with a backslash.
    ''' </summary>
    Private Sub cmbServer_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbServer.DropDown

        Me.Cursor = Cursors.WaitCursor

        Dim SRV As System.Data.DataTable
        Dim i As Integer

        SRV = SbDB.GetSQLServers

        cmbServer.Items.Clear()

        For i = 0 To SRV.Rows.Count - 1
            cmbServer.Items.Add(SRV.Rows(i)(0) & "\" & SRV.Rows(i)(1))
        Next

        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Needs a server name. It connects to that server and lists its databases, leaving out the
    ''' system databases master, model, tempdb and msdb.
    ''' </summary>
    Private Sub cmbDatabase_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDatabase.DropDown

        If cmbServer.Text = "" Then Exit Sub

        Me.Cursor = Cursors.WaitCursor

        ' This switches SbDB to server mode, which is why btnRead sets the type and name again
        ' before reading.
        SbDB.DBType = DBConn.DBTypes.SqlServerDB
        SbDB.DBServer = cmbServer.Text

        If SbDB.OpenDB Then

            Dim SRV As System.Data.DataTable
            Dim i As Integer

            SRV = SbDB.GetSQLDatabases

            cmbDatabase.Items.Clear()

            For i = 0 To SRV.Rows.Count - 1

                Select Case (SRV.Rows(i)(0))

                    ' These empty cases skip the system databases.
                    Case "master"
                    Case "model"
                    Case "tempdb"
                    Case "msdb"
                    Case Else
                        cmbDatabase.Items.Add(SRV.Rows(i)(0))

                End Select

            Next

            SbDB.CloseDB()

        End If

        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Runs Import on a worker thread rather than the UI thread.
    ''' </summary>
    Private Sub BWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BWorker.DoWork
        Import()
    End Sub

    ''' <summary>
    ''' UserState carries the message text passed to ReportProgress.
    ''' </summary>
    Private Sub BWorker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BWorker.ProgressChanged
        Label10.Text = e.UserState.ToString
    End Sub

    ''' <summary>
    ''' Runs on the UI thread after Import returns, whether it finished or stopped on an error. It
    ''' hides the progress label, shows the completion label and the import log, and enables Close.
    ''' </summary>
    Private Sub BWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BWorker.RunWorkerCompleted
        Label10.Visible = False
        Label11.Visible = True

        txtProt.Text = strProt
        btnClose.Enabled = True
    End Sub

    ''' <summary>
    ''' Windows Vista reports version 6.0, so Vista and every later version compare as greater or
    ''' equal.
    ''' </summary>
    Public Shared Function RunsOnVista() As Boolean
        Return (Environment.OSVersion.Version >= New Version(6, 0))
    End Function

End Class
