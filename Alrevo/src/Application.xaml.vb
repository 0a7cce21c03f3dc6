' Hooks the application's Startup event so that CrashReporter.HandleExceptions is called as the
' application starts.
Imports System.Windows
Imports Alrevo.Logbook
Imports System.Data.SQLite
Imports Alrevo.Tools

Partial Public Class Application

    Private Sub Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup

        '### StartUp
        CrashReporter.HandleExceptions()

    End Sub

End Class
