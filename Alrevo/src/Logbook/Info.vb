' Exposes read-only shared facts about the open logbook: the name, folder, size and write time of
' the file named by LogFile, plus the dive count, dive number range, schema version, last backup
' and owner name read from the database. Nothing is cached, so every property access hits the file
' system or runs a query, and repeated reads reflect the current state at the cost of a query each
' time.
Imports Alrevo, Alrevo.Converter, Alrevo.Tools

Namespace Logbook
Public Class Info

    Public Shared ReadOnly Property LogFileOnly() As String
        Get
            Return System.IO.Path.GetFileName(LogFile)
        End Get
    End Property

    Public Shared ReadOnly Property LogPathOnly() As String
        Get
            Return System.IO.Path.GetDirectoryName(LogFile)
        End Get
    End Property

    Public Shared ReadOnly Property LogFullPath() As String
        Get
            Return LogFile
        End Get
    End Property

    Public Shared ReadOnly Property DiveCount() As Integer
        Get
            Return LogDB.SQLScalar("SELECT Count(ID) AS DiveCount FROM Logbook")
        End Get
    End Property

    ''' <summary>
    ''' Min and Max over Number give the lowest and highest dive number, not the earliest or latest
    ''' by date; on an empty Logbook table the aggregate comes back null, and ToNumericInt converts
    ''' whatever scalar is returned.
    ''' </summary>
    Public Shared ReadOnly Property FirstDive() As Integer
        Get
            Return ToNumericInt(LogDB.SQLScalar("SELECT Min(Number) AS DiveNumber FROM Logbook"))
        End Get
    End Property

    Public Shared ReadOnly Property LastDive() As Integer
        Get
            Return ToNumericInt(LogDB.SQLScalar("SELECT Max(Number) AS DiveNumber FROM Logbook"))
        End Get
    End Property

    Public Shared ReadOnly Property DBVersion() As System.Version
        Get
            ' Only the first DBInfo row is used; the Version constructor needs at least
            ' "major.minor" (for example "1.2.0"), and a string such as "1" or a non-numeric one
            ' throws.
            Dim DBStrVer As String = LogDB.SQLScalar("SELECT First(DBVersion) AS Ver FROM DBInfo")
            Return New Version(DBStrVer)
        End Get
    End Property

    Public Shared ReadOnly Property FileSize() As Int64
        Get
            Return GetFileSize(LogFile)
        End Get
    End Property

    Public Shared ReadOnly Property FileSizeString() As String
        Get
            Return FormatFileSize(GetFileSize(LogFile))
        End Get
    End Property

    Public Shared ReadOnly Property LastModified() As DateTime
        Get
            Return System.IO.File.GetLastWriteTime(LogFile)
        End Get
    End Property

    ''' <summary>
    ''' LastBackup and LastBackupString each run their own query, so reading both costs two database
    ''' round trips.
    ''' </summary>
    Public Shared ReadOnly Property LastBackup() As DateTime
        Get
            Return ToNothingOrDate(LogDB.SQLScalar("SELECT First(LastBackup) AS Backup FROM DBInfo"))
        End Get
    End Property

    Public Shared ReadOnly Property LastBackupString() As String
        Get
            Return ToDateTimeString(LogDB.SQLScalar("SELECT First(LastBackup) AS Backup FROM DBInfo"))
        End Get
    End Property

    ''' <summary>
    ''' Uses only the first Personal row: FirstName "A" and LastName "B" give "A B", an empty first
    ''' name gives just "B" with no leading space, and no row gives "".
    ''' </summary>
    Public Shared ReadOnly Property LogbookUser() As String
        Get
            ' LoadData fills the shared LogDB.DBTable, which the lines below then read.
            LogDB.LoadData("SELECT FirstName, LastName FROM Personal", "Personal")
            If LogDB.DBTable.Rows.Count > 0 Then
                Dim temp As String = ToNormalString(LogDB.DBTable.Rows(0).Item("FirstName"))
                If temp <> "" Then
                    temp &= " "
                End If
                temp &= ToNormalString(LogDB.DBTable.Rows(0).Item("LastName"))
                Return temp
            End If
            Return ""
        End Get
    End Property

End Class
End Namespace
