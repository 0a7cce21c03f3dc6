' Holds application-wide shared state: unit flags, the current logbook path, the shared database
' connection and language object, and folder paths under the user's documents and common
' application data folders. ReadSettings creates the base folders and loads the unit flags,
' LogFile and language from stored settings. OpenLogbook then uses LogFile to open and
' version-check the Access logbook through LogDB. LogFile also marks state: an empty string asks
' for the default logbook, and "Null" means none is open. The Cancel* helpers let callers abort an
' action with a message when no logbook is open or an unregistered logbook is over the dive limit.
Imports System.Windows

Public Class Common
    ''' <summary>
    ''' When True, OpenLogbook skips the unregistered-limit warning; CancelUnregistered does not
    ''' consult it.
    ''' </summary>
    Public Shared IsUpdated As Boolean = False
    Public Shared LogDB As New DBConn
    Public Shared lngDLL As New Language

    Public Shared ReadOnly ProgramTitle As String = "Diving Log 5.0"
    ''' <summary>
    ''' ToString(3) keeps major, minor and build and drops the revision.
    ''' </summary>
    Public Shared ReadOnly ProgramTitleVersion As String = "Diving Log " & My.Application.Info.Version.ToString(3)
    Public Shared ReadOnly AppPath As String = My.Application.Info.DirectoryPath & "\"
    Public Shared ReadOnly FileExtension As String = ".mdb"
    ''' <summary>
    ''' Yields a filter showing *.mdb in both the label and the mask; FileExtension is already set
    ''' because shared initializers run in declaration order.
    ''' </summary>
    Public Shared ReadOnly FileDialogFilter As String = String.Format("Diving Log (*{0})|*{0}", Common.FileExtension)
    Public Shared AppDataPath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\" & "Diving Log" & "\"
    Public Shared AppDocumentsPath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments) & "\" & "Diving Log" & "\"
    ''' <summary>
    ''' ReadSettings resets this to the German or English subfolder according to the selected
    ''' language.
    ''' </summary>
    Public Shared AppReportPath As String = AppDocumentsPath & "Reports\English\"
    Public Shared AppTemplatePath As String = AppDocumentsPath & "Templates\"
    Public Shared AppLayoutPath As String = AppDocumentsPath & "Layouts\"
    Public Shared AppFilterPath As String = AppDocumentsPath & "Filter\"
    Public Shared StartupCommand As String = ""
    ''' <summary>
    ''' Computed once from the initial AppLayoutPath; later changes to AppLayoutPath do not update
    ''' it.
    ''' </summary>
    Public Shared ReadOnly DefaultLayoutFile As String = AppLayoutPath & "LayoutDefault.xml"
    ''' <summary>
    ''' OpenLogbook upgrades logbooks below this version, e.g. 4.1.0; a 4.1.1 logbook opens as is.
    ''' </summary>
    Public Shared ReadOnly MinDBVersion As New Version(4, 1, 1)

    ''' <summary>
    ''' An empty string means use the default logbook, "Null" means none is open, and anything else
    ''' is a file path.
    ''' </summary>
    Public Shared LogFile As String

    ''' <summary>
    ''' Each unit flag is True for the imperial unit; ReadSettings loads them with "0" as the
    ''' default, which gives metric.
    ''' </summary>
    Public Shared UnitFeet As Boolean
    Public Shared UnitCuft As Boolean
    Public Shared UnitPsi As Boolean
    Public Shared UnitFahrenh As Boolean
    Public Shared UnitLbs As Boolean
    Public Shared IsRegistered As Boolean

    Private Sub New()
    End Sub

    Public Shared Sub ReadSettings()
        ' Folders are created before any settings are copied or read.
        CreateFolders()
        Settings.CopySettings40()

        'Read Start
        UnitFeet = Converter.Format.ToBoolean(Settings.GetString("Start", "UnitFeet", "0"))
        UnitCuft = Converter.Format.ToBoolean(Settings.GetString("Start", "UnitCuft", "0"))
        UnitPsi = Converter.Format.ToBoolean(Settings.GetString("Start", "UnitPsi", "0"))
        UnitFahrenh = Converter.Format.ToBoolean(Settings.GetString("Start", "UnitFahrenh", "0"))
        UnitLbs = Converter.Format.ToBoolean(Settings.GetString("Start", "UnitLbs", "0"))
        LogFile = Settings.GetString("Start", "LogFile", "")

        'Set language
        Dim tmpLang As String = Settings.GetString("Start", "Language", "")
        ' Enum.IsDefined with a string matches member names exactly, so an empty or unknown value
        ' leaves SelectedLanguage unchanged.
        If System.Enum.IsDefined(GetType(Language.eLanguages), tmpLang) = True Then lngDLL.SelectedLanguage = CInt(System.Enum.Parse(GetType(Language.eLanguages), tmpLang))
        ' Only German gets its own report folder; every other language uses the English one.
        If lngDLL.SelectedLanguage = Language.eLanguages.German Then
            AppReportPath = AppDocumentsPath & "Reports\German\"
        Else
            AppReportPath = AppDocumentsPath & "Reports\English\"
        End If
    End Sub

    Public Shared Function OpenLogbook() As Boolean
        'Returns True if the logbook file was successfully opened or the logbook is actually opened;
        'otherwise, closes logbook, sets LogFile = "Null" and returns False.

        Dim ret As Boolean = False

        ' Any open logbook is closed first, so a failed open leaves none open.
        If LogDB.IsOpen Then LogDB.CloseDB()

        LogDB.DBType = DBConn.DBTypes.AccessDB

        'use default logbook (if file does not exist)
        If LogFile = "" Then
            ' The bundled template is copied only when the default Logbook.mdb does not exist yet.
            ' A missing template makes File.Copy throw outside the Try, so that exception reaches
            ' the caller.
            Dim strSourceTemplatePath = AppPath + "Logbook.tpl"
            Dim strStandardLogAuto = AppDocumentsPath + "Logbook.mdb"
            If Not System.IO.File.Exists(strStandardLogAuto) Then
                If Not System.IO.Directory.Exists(Tools.File.PathOnly(strStandardLogAuto)) Then
                    System.IO.Directory.CreateDirectory(Tools.File.PathOnly(strStandardLogAuto))
                End If
                System.IO.File.Copy(strSourceTemplatePath, strStandardLogAuto, False)
            End If
            LogFile = strStandardLogAuto
        End If

        ' The "Null" marker stops here and leaves the stored settings untouched.
        If LogFile = "Null" Then
            MessageBox.Show("No logbook file opened." + vbNewLine + "Please select an existing logbook file or create a new one.", Common.ProgramTitle, MessageBoxButton.OK, MessageBoxImage.Information)
            Return False
        End If

        If Not System.IO.File.Exists(LogFile) Then
            MessageBox.Show(lngDLL.LoadText(18700, LogFile), Common.ProgramTitle, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            ' A missing file is saved as "Null" so the next start does not retry the vanished
            ' path.
            LogFile = "Null"
            Settings.SaveString("Start", "LogFile", LogFile)
            Return False
        End If

        LogDB.DBFile = LogFile
        Try
            ' OpenDB's result stands unless a version check below fails or UpdateDB's result
            ' replaces it.
            ret = LogDB.OpenDB(True)
            If LogDB.TableExists("DBInfo") Then
                Dim dbVersion = Logbook.Info.DBVersion
                If dbVersion < New Version(4, 0, 0, 5) OrElse (LogDB.ColumnExists("UUID", "DBInfo") = False) Then
                    MessageBox.Show("This logbook file has not the correct version. Please open this file in Diving Log 4.0.13 first or send the file to support@logbook-help.example for assistance.", Common.ProgramTitle, MessageBoxButton.OK, MessageBoxImage.Error)
                    ret = False
                ElseIf dbVersion < MinDBVersion Then
                    ret = Tools.Database.UpdateDB()
                End If
            Else
                MessageBox.Show(lngDLL.LoadText(18704, LogFile), Common.ProgramTitle, MessageBoxButton.OK, MessageBoxImage.Error)
                ret = False
            End If
        Catch ex As OleDb.OleDbException
            MessageBox.Show("Error opening logbook file:" & ControlChars.NewLine & ControlChars.NewLine & ex.Message, Common.ProgramTitle, MessageBoxButton.OK, MessageBoxImage.Error)
            ret = False
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message, Common.ProgramTitle, MessageBoxButton.OK, MessageBoxImage.Error)
            ret = False
        End Try
        If ret Then
            ' Only a successful open is stored as the last logbook.
            Settings.SaveString("Start", "LogFile", LogFile)

            ' Unregistered users are warned once the logbook holds more than 10 dives, e.g. 11,
            ' but it still opens.
            If IsRegistered = False AndAlso Logbook.Info.DiveCount > 10 Then
                If IsUpdated = False Then
                    MessageBox.Show(lngDLL.LoadText(18500), Common.ProgramTitle, MessageBoxButton.OK, MessageBoxImage.Warning)
                End If
            End If
        Else
            ' On failure the connection is closed and LogFile becomes "Null" in memory only; the
            ' stored setting keeps its previous value.
            If LogDB.IsOpen Then LogDB.CloseDB()
            LogFile = "Null"
        End If
        Return ret
    End Function

    Public Shared Function OpenLogbook(ByVal LogbookFile As String) As Boolean
        'Returns True if the logbook file was successfully opened or the logbook is actually opened;
        'otherwise, closes logbook, sets LogFile = "Null" and returns False.
        LogFile = LogbookFile
        ' Passing an empty string therefore opens the default logbook, and "Null" shows the
        ' no-logbook message.
        Return OpenLogbook()
    End Function

    Public Shared Function CancelUnregistered() As Boolean
        ' Same more-than-10-dives rule as OpenLogbook but ignoring IsUpdated; True tells the
        ' caller to abort.
        If IsRegistered = False AndAlso Logbook.Info.DiveCount > 10 Then
            MessageBox.Show(lngDLL.LoadText(18500), Common.ProgramTitle, MessageBoxButton.OK, MessageBoxImage.Warning)
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Function CancelNoOpenLogbook() As Boolean
        ' Both the empty string and "Null" count as no logbook here, although OpenLogbook treats
        ' the empty string as a request for the default file.
        If LogFile = "Null" OrElse LogFile = "" Then
            MessageBox.Show("No logbook file opened." + vbNewLine + "Please select an existing logbook file or create a new one.", Common.ProgramTitle, MessageBoxButton.OK, MessageBoxImage.Information)
            Return True
        Else
            Return False
        End If
    End Function

    Private Shared Sub CreateFolders()
        ' AppFilterPath lies under AppDocumentsPath, so the parent is created first; report,
        ' template and layout folders are not created here.
        If Not System.IO.Directory.Exists(AppDocumentsPath) Then System.IO.Directory.CreateDirectory(AppDocumentsPath)
        If Not System.IO.Directory.Exists(AppDataPath) Then System.IO.Directory.CreateDirectory(AppDataPath)
        If Not System.IO.Directory.Exists(AppFilterPath) Then System.IO.Directory.CreateDirectory(AppFilterPath)
    End Sub

    Private Shared Sub CreateDivetypes()
        Dim row As DataRow

        ' The next ID is fetched once and incremented locally, so the new rows get consecutive
        ' IDs.
        Dim NID As Integer = CInt(LogDB.GetNextID("Divetype"))

        'Create Divetypes if no Divetypes present
        LogDB.LoadData("SELECT * FROM Divetype", "Divetype")
        ' Rows are seeded only into an empty table, so existing types are never duplicated.
        If LogDB.DBTable.Rows.Count = 0 Then
            'load the table with data
            For i As Integer = 0 To 17
                row = LogDB.DBTable.NewRow
                row("ID") = NID : NID += 1
                row("Typename") = lngDLL.LoadText(i + 18705)
                row("SortOrd") = i + 1
                row("UUID") = Guid.NewGuid()
                row("Updated") = DateTime.UtcNow
                LogDB.DBTable.Rows.Add(row)
            Next
            ' All new rows are written back in one UpdateData call after they have been added.
            LogDB.UpdateData(LogDB.DBTable)
        End If
    End Sub

End Class
