''' <summary>
''' The touch app that starts this window with "dcdl:" and whose logbooks lie in its data folder.
''' </summary>
Public Class Touch
    Private Const AppName As String = "AlrevoTouch"

    ''' <summary>
    ''' The touch app's data folder, ending in a separator; "dcdl:" paths are relative to it.
    ''' </summary>
    Public Function GetDataPath() As String
        Return Common.AppDataPath & "Touch\"
    End Function

    ''' <summary>
    ''' Ends the running touch app, so that its logbook can be opened here.
    ''' </summary>
    Public Sub CloseApp()
        For Each App As Process In Process.GetProcessesByName(AppName)
            App.Kill()
            App.WaitForExit()
        Next
    End Sub

    ''' <summary>
    ''' Starts the touch app again, from this program's folder.
    ''' </summary>
    Public Sub LaunchApp()
        Process.Start(Common.AppPath & AppName & ".exe")
    End Sub
End Class
