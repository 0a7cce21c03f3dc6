Imports System.Windows
Imports System.Windows.Threading

Namespace Tools

Public Class CrashReporter

    ''' <summary>
    ''' From now on an unhandled exception shows frmError with its text: Close ends the program,
    ''' Continue carries on.
    ''' </summary>
    Public Shared Sub HandleExceptions()
        AddHandler Application.Current.DispatcherUnhandledException, AddressOf ShowError
    End Sub

    Private Shared Sub ShowError(ByVal sender As Object, ByVal e As DispatcherUnhandledExceptionEventArgs)
        e.Handled = True
        If New frmError(e.Exception.ToString).ShowDialog() = True Then
            Application.Current.Shutdown()
        End If
    End Sub

End Class

End Namespace
