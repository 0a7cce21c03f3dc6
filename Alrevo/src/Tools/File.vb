' Wraps path, size, folder, process-launch, recursive-delete and gzip helpers as shared methods,
' so no instance state is kept between calls. The Windows and system folder lookups pass a
' preallocated buffer to the kernel32 functions, cut the result at the first NUL with
' StripTerminator, optionally expand it with GetLongPath, and drop any trailing backslash. Launch
' helpers check that the target exists first and swallow start errors. Compress and Decompress
' report failure through a False result rather than an exception.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.IO.Compression
Imports System.Diagnostics
Imports System.Windows

Namespace Tools
Public Class File
    ' Pfadangaben
    Private Declare Function GetWindowsDirectory Lib "kernel32" Alias "GetWindowsDirectoryA" (ByVal lpBuffer As String, ByVal nSize As Integer) As Integer
    ''' <summary>
    ''' ANSI entry points: each writes into the caller's space-filled String buffer and ends the
    ''' text with a NUL, which StripTerminator removes.
    ''' </summary>
    Private Declare Function GetLongPathName Lib "kernel32" Alias "GetLongPathNameA" (ByVal lpszShortPath As String, ByVal lpszLongPath As String, ByVal cchBuffer As Integer) As Integer
    Private Declare Function GetSystemDirectory Lib "kernel32" Alias "GetSystemDirectoryA" (ByVal lpBuffer As String, ByVal nSize As Integer) As Integer

    ''' <summary>
    ''' Gibt den Dateinamen zurück (ohne Pfad)
    ''' </summary>
    Public Shared Function FileOnly(strPath As String) As String
        Return File.FileOnly(strPath, False)
    End Function

    ''' <summary>
    ''' Gibt den Dateinamen zurück (ohne Pfad)
    ''' </summary>
    ''' <param name="WithoutExtension">True = ohne Dateiendung</param>
    Public Shared Function FileOnly(strPath As String, WithoutExtension As Boolean) As String
        ' Path.GetFileNameWithoutExtension drops only the last extension, so "dive.log.gz" gives
        ' "dive.log".
        If WithoutExtension = True Then
            Return Path.GetFileNameWithoutExtension(strPath)
        Else
            Return Path.GetFileName(strPath)
        End If
    End Function

    ''' <summary>
    ''' Liefert den Pfad (ohne Dateiname) zurück
    ''' </summary>
    Public Shared Function PathOnly(strPath As String) As String
        ' Returns Nothing for a root such as "C:\"; OpenFolder relies on this path trimming.
        Return Path.GetDirectoryName(strPath)
    End Function

    ''' <summary>
    ''' Filegröße umwandeln (Byte -> MB)
    ''' </summary>
    Public Shared Function FormatFileSize(Filesize As Double) As String
        ' Index i counts the divisions by 1024, so the unit is picked by how often the loop ran.
        Dim myBytes() As String = New String() {"B", "KB", "MB", "GB", "TB", "PB", "EB"}
        Dim i As Integer = 0
        ' Example: 1536 goes once through the loop to 1.5, giving "1.50 KB"; values below 1024,
        ' including negatives, stay in "B".
        While Filesize >= 1024
            Filesize /= 1024
            i += 1
        End While
        ' The decimal separator follows the current culture.
        Return CDbl(Math.Round(Filesize, 2)).ToString("0.00") & " " & myBytes(i)
    End Function

    ''' <summary>
    ''' Liest die Dateigröße aus
    ''' </summary>
    Public Shared Function GetFileSize(Filename As String) As Int64
        Dim info As New FileInfo(Filename)
        ' FileInfo.Length throws if the file does not exist, so callers must check first or catch.
        Return info.Length
    End Function

    ''' <summary>
    ''' Liest einen Systempfad aus
    ''' </summary>
    Public Shared Function GetSpecialFolder(mFolder As Environment.SpecialFolder) As String
        Return Environment.GetFolderPath(mFolder)
    End Function

    ''' <summary>
    ''' Gibt den Windowsordnerpfad zurück (ohne angehängtem Backslash)
    ''' </summary>
    Public Shared Function GetWindowsFolder(Optional LongPath As Boolean = False) As String
        Dim sBuffer As String
        sBuffer = New String(" "c, 200)
        ' The return value (path length or needed size) is ignored; the buffer is read up to its
        ' first NUL instead.
        GetWindowsDirectory(sBuffer, 200)
        If LongPath = True Then
            ' The long-name expansion runs before the backslash is removed, so a root like "C:\"
            ' still ends up as "C:".
            Return RemoveBackSlash(GetLongPath(StripTerminator(sBuffer)))
        Else
            Return RemoveBackSlash(StripTerminator(sBuffer))
        End If
    End Function

    ''' <summary>
    ''' Gibt den Systemordnerpfad zurück (ohne angehängtem Backslash)
    ''' </summary>
    Public Shared Function GetSystemFolder(Optional LongPath As Boolean = False) As String
        Dim sBuffer As String
        sBuffer = New String(" "c, 200)
        GetSystemDirectory(sBuffer, 200)
        If LongPath = True Then
            Return RemoveBackSlash(GetLongPath(StripTerminator(sBuffer)))
        Else
            Return RemoveBackSlash(StripTerminator(sBuffer))
        End If
    End Function

    ''' <summary>
    ''' Entfernt einen Backslash am Ende eines Pfads
    ''' </summary>
    Private Shared Function RemoveBackSlash(mPath As String) As String
        ' Removes only one trailing backslash: "C:\Windows\" becomes "C:\Windows".
        If mPath.EndsWith("\") Then
            Return mPath.Remove(mPath.Length - 1, 1)
        Else
            Return mPath
        End If
    End Function

    Private Shared Function StripTerminator(mString As String) As String
        ' Buffers are filled with spaces, so without a NUL the text is returned unchanged, padding
        ' included.
        Dim ZeroPos As Integer = mString.IndexOf(Chr(0))
        If ZeroPos > -1 Then
            Return mString.Remove(ZeroPos, mString.Length - ZeroPos)
        Else
            Return mString
        End If
    End Function

    Private Shared Function GetLongPath(ByVal sShortFilename As String) As String
        Dim sLongFileName As String
        sLongFileName = New String(" "c, 1024)
        ' A 1024-character buffer is passed with its full length as the limit; the result is read
        ' up to the first NUL.
        GetLongPathName(sShortFilename, sLongFileName, sLongFileName.Length)
        Return StripTerminator(sLongFileName)
    End Function

    ''' <summary>
    ''' Hängt einen Backslash an
    ''' </summary>
    Public Shared Function AddBackSlash(mPath As String) As String
        ' Adding only when missing makes repeated calls harmless: "C:\Data" and "C:\Data\" both
        ' give "C:\Data\".
        If mPath.EndsWith("\") Then
            Return mPath
        Else
            Return mPath & "\"
        End If
    End Function

    Public Shared Sub OpenFile(FileName As String)
        ' Null, empty and missing files end the call silently; the caller gets no signal either
        ' way.
        If String.IsNullOrEmpty(FileName) Then Exit Sub
        Dim info As New ProcessStartInfo()
        If System.IO.File.Exists(FileName) Then
            Try
                ' Shell execution opens the file with the program associated with its extension
                ' instead of running it as an executable.
                info.UseShellExecute = True
                info.FileName = FileName
                Process.Start(info)
            Catch ex As Exception
            End Try
        End If
    End Sub

    Public Shared Sub OpenFolder(PathName As String)
        If String.IsNullOrEmpty(PathName) Then Exit Sub
        Dim info As New ProcessStartInfo()
        ' Always takes the parent part, so a file path opens its folder, "C:\Data\" opens
        ' "C:\Data", but "C:\Data\Dives" opens "C:\Data".
        PathName = PathOnly(PathName)
        If Directory.Exists(PathName) Then
            Try
                info.UseShellExecute = True
                info.Arguments = PathName
                info.FileName = "Explorer.exe"
                Process.Start(info)
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Löscht Verzeichnis mit allen Dateien
    ''' </summary>
    Public Shared Function DeleteDirectory(TargetDir As String) As Boolean
        ' Both listings are taken before anything is deleted, so the loops work on fixed
        ' snapshots.
        Dim files As String() = Directory.GetFiles(TargetDir)
        Dim dirs As String() = Directory.GetDirectories(TargetDir)

        Dim strFile As String
        For Each strFile In files
            ' Resetting attributes to Normal clears read-only flags, which would otherwise make
            ' File.Delete fail.
            System.IO.File.SetAttributes(strFile, FileAttributes.Normal)
            System.IO.File.Delete(strFile)
        Next

        Dim dir As String
        For Each dir In dirs
            ' Depth-first recursion empties each subfolder first, so the non-recursive
            ' Directory.Delete below only ever meets empty folders.
            DeleteDirectory(dir)
        Next

        Directory.Delete(TargetDir, False)

        ' A failure throws, so the result is always True.
        Return True
    End Function

    ''' <summary>
    ''' Öffnet die Programmdatei des Alrevo-Viewers
    ''' </summary>
    Public Shared Sub OpenAlrevoViewer()
        ' -1 marks an omitted value in all overloads; the four-argument version builds the command
        ' line from the values that are not -1.
        OpenAlrevoViewer(-1, -1, -1)
    End Sub

    ''' <summary>
    ''' Öffnet die Programmdatei des Alrevo-Viewers
    ''' </summary>
    ''' <param name="Section">Rubrik</param>
    Public Shared Sub OpenAlrevoViewer(Section As Int32)
        OpenAlrevoViewer(Section, -1, -1)
    End Sub

    ''' <summary>
    ''' Öffnet die Programmdatei des Alrevo-Viewers
    ''' </summary>
    ''' <param name="Section">Rubrik</param>
    ''' <param name="DiveID">Tauchgangsnummer</param>
    Public Shared Sub OpenAlrevoViewer(Section As Int32, DiveID As Int32)
        OpenAlrevoViewer(Section, DiveID, -1)
    End Sub

    ''' <summary>
    ''' Öffnet die Programmdatei des Alrevo-Viewers
    ''' </summary>
    ''' <param name="Section">Rubrik</param>
    ''' <param name="DiveID">Tauchgangsnummer</param>
    ''' <param name="PhotoID">Bildnummer</param>
    Public Shared Sub OpenAlrevoViewer(Section As Int32, DiveID As Int32, PhotoID As Int32)
        ' Variablen deklarieren
        Dim strArguments(0 To 9) As String
        ' Only the first three slots are filled; unset slots are Nothing and add nothing to the
        ' joined string.
        Dim strFilename As String
        Dim intCount As Integer

        ' Process erzeugen
        Dim prog As New System.Diagnostics.Process

        ' Pfad der Programmdatei abrufen
        strFilename = Common.AppPath & "AlrevoViewer.exe"
        ' The file next to the application is preferred; the path stored in settings is only a
        ' fallback.
        If System.IO.File.Exists(strFilename) = False Then
            strFilename = Settings.GetString("WPFViewer", "ExePath", "")
        End If
        If System.IO.File.Exists(strFilename) Then
            'Arguments aufbauen
            If Section <> -1 Then strArguments(0) = Section.ToString
            ' Later values carry their own leading space. Example: Section 3, DiveID 12, PhotoID
            ' -1 gives "3 12"; Section -1, DiveID 12 gives " 12".
            If DiveID <> -1 Then strArguments(1) = " " & DiveID.ToString
            If PhotoID <> -1 Then strArguments(2) = " " & PhotoID.ToString

            Dim strAll As String = ""
            For intCount = 0 To UBound(strArguments)
                strAll = strAll & strArguments(intCount)
            Next intCount

            prog.StartInfo.FileName = strFilename
            prog.StartInfo.Arguments = strAll
            prog.StartInfo.WindowStyle = ProcessWindowStyle.Normal

            'Programm mit Argumenten im festgelegten Modus starten
            Try
                ' Start errors are swallowed, and Dispose below releases only the Process object,
                ' not the started program.
                prog.Start()
            Catch ex As Exception
            End Try
            prog.Dispose()
        Else
            ' Fehlermeldung anzeigen
            Dim strText As String
            strText = "Diving Log Viewer could not be found." & vbNewLine & vbNewLine
            strText = strText & "If you have downloaded it already, please start it one time manually" & vbNewLine & "from the Explorer." & vbNewLine & vbNewLine
            strText = strText & "Do you want to open the download website?"
            ' Yes is the default button, and choosing it opens the download page in the shell's
            ' default handler.
            If MessageBox.Show(strText, "Diving Log Viewer", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.Yes) = MessageBoxResult.Yes Then
                System.Diagnostics.Process.Start("http://www.viewer-download.example/redirect.php?ID=122")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Entpackt eine Datei
    ''' </summary>
    Public Shared Function Decompress(srcFile As String, dstFile As String) As Boolean
        Dim myFileStream As FileStream = Nothing
        Dim newFileStream As FileStream = Nothing
        Dim geZipstream As GZipStream = Nothing
        ' Data is copied in 4096-byte chunks, so memory use does not depend on file size.
        Dim bArr As Byte() = New Byte(4095) {}
        Dim nr As Integer = 0

        Decompress = False
        Try
            myFileStream = New FileStream(srcFile, FileMode.Open, FileAccess.Read, FileShare.Read)
            ' FileMode.Create truncates an existing target, so a failed run can leave a partial or
            ' empty destination file.
            newFileStream = New FileStream(dstFile, FileMode.Create, FileAccess.Write, FileShare.None)
            ' leaveOpen is True, so closing the gzip stream does not close the source stream; the
            ' Finally block closes it separately.
            geZipstream = New GZipStream(myFileStream, CompressionMode.Decompress, True)

            Do
                ' Read returns 0 only at the end of the compressed data, which ends the loop.
                nr = geZipstream.Read(bArr, 0, 4096)
                If nr <> 0 Then
                    newFileStream.Write(bArr, 0, nr)
                End If
            Loop While nr > 0

            Decompress = True
        Catch exp As Exception
            Decompress = False
        Finally
            ' The gzip stream is closed before the file streams it reads from.
            If geZipstream IsNot Nothing Then
                geZipstream.Close()
                geZipstream = Nothing
            End If

            If newFileStream IsNot Nothing Then
                newFileStream.Close()
                newFileStream = Nothing
            End If

            If myFileStream IsNot Nothing Then
                myFileStream.Close()
                myFileStream = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Komprimiert eine Datei
    ''' </summary>
    Public Shared Function Compress(srcFile As String, dstFile As String) As Boolean
        Try
            Dim myStream As FileStream = New FileStream(srcFile, FileMode.Open, FileAccess.Read, FileShare.Read)
            Dim newStream As FileStream = New FileStream(dstFile, FileMode.Create, FileAccess.Write, FileShare.None)
            Dim reader As BinaryReader = New BinaryReader(myStream, System.Text.Encoding.Default)
            Dim writer As GZipStream = New GZipStream(newStream, CompressionMode.Compress)

            ' The whole source is read into memory at once; CInt throws for files of 2 GB or more,
            ' which the Catch turns into False.
            writer.Write(reader.ReadBytes(CInt(myStream.Length)), 0, CInt(myStream.Length))

            ' Closing the gzip writer writes the gzip trailer and also closes newStream, so the
            ' later newStream.Close does nothing more.
            writer.Close()
            myStream.Close()
            newStream.Close()

            Return True
        Catch exp As Exception
            Return False
        End Try
    End Function
End Class
End Namespace
