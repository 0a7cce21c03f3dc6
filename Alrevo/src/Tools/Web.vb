' Shared web helpers with no shared state. OpenWebsite and OpenEmail hand an address to the shell
' through Process.Start and, if that throws, show a WPF error box containing the address so the
' user can type it in. WebDownload loads a whole response into memory, IsEmail checks an address's
' shape with a regular expression, GetLinks pulls href targets from anchor tags, and IsConnected
' takes a successful DNS lookup as proof of a network connection.
Imports System.Net.Mail
Imports System.Windows.MessageBox
Imports System.Text.RegularExpressions
Imports System.Net
Imports System.IO

Namespace Tools
Public Class Web

    Public Shared Sub OpenWebsite(ByVal URL As String)
        Try
            ' In VB, Nothing compares equal to "", so a null URL also returns here before ToLower
            ' is reached.
            If URL = "" Then Exit Sub
            If Not URL.ToLower.StartsWith("http://") AndAlso Not URL.ToLower.StartsWith("https://") Then URL = "http://" & URL
            Process.Start(URL)
        Catch ex As Exception
            Dim Text As String = "Your browser could not be started. Please open it manually and enter this address:" & vbCrLf & vbCrLf
            Text &= URL
            System.Windows.MessageBox.Show(Text, "Open Website", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
        End Try
    End Sub

    Public Shared Sub OpenEmail(ByVal Email As String)
        Try
            If Email = "" Then Exit Sub
            ' The mailto: prefix makes the shell open the default mail handler with the address
            ' filled in.
            Process.Start("mailto:" & Email)
        Catch ex As Exception
            Dim Text As String = "Your email application could not be started. Please open it manually and enter this address:" & vbCrLf & vbCrLf
            Text &= Email
            System.Windows.MessageBox.Show(Text, "Create Email", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The whole body is held in memory and the stream starts at position 0; errors from
    ''' DownloadData reach the caller.
    ''' </summary>
    Public Shared Function WebDownload(ByVal URL As String) As IO.Stream
        Dim stream As Byte()
        Using client As New WebClient
            stream = client.DownloadData(URL)
        End Using
        Return New IO.MemoryStream(stream)
    End Function

    Public Shared Function IsEmail(ByVal Email As String) As Boolean

        Dim strPattern As String = "^([a-zA-Z0-9_\-\.]+)@((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.)|(([a-zA-Z0-9\-]+\.)+))([a-zA-Z]{2,4}|[0-9]{1,3})(\]?)$"
        Dim ex As New Regex(strPattern)
        If ex.IsMatch(Email) = True Then
            Return True
        End If
        Return (False)

    End Function

    Public Shared Function GetLinks(ByVal HtmlSource As String, ByVal BaseUrl As String) As List(Of String)

        Dim Output As String
        Dim PatternAllLinks As String = "<a\b[^>]*>(.*?)</a>"
        Dim Matches As MatchCollection = Regex.Matches(HtmlSource, PatternAllLinks, RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.Singleline)
        Dim Links As New List(Of String)
        Dim PatternHref As String = "href\s*=\s*[""'].*?[""']"
        For Each m As Match In Matches
            ' An anchor without a quoted href gives an empty match, so Output becomes "" and the
            ' link added is BaseUrl alone.
            Dim Slink As Match = Regex.Match(m.Value, PatternHref, RegexOptions.IgnoreCase Or RegexOptions.Multiline)
            Output = Regex.Replace(Slink.Value, "href\s*=\s*[""']", "", RegexOptions.IgnoreCase Or RegexOptions.Multiline)
            Output = Regex.Replace(Output, "[""']", "")
            Dim sLower As String = Output.ToLower()
            If Not sLower.StartsWith("http://") AndAlso Not sLower.StartsWith("https://") AndAlso Not sLower.StartsWith("javascript:") Then Output = BaseUrl & Output
            Links.Add(Output)
        Next

        Return Links

    End Function

    Public Shared Function IsConnected() As Boolean
        Try
            ' Only name resolution is tested; any exception, including a DNS failure, yields
            ' False.
            Dns.GetHostEntry("www.google.com")
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
End Namespace
