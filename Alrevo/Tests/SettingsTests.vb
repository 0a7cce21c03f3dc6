Imports Microsoft.Win32
Imports Xunit

Public Class SettingsTests

    Private Const InstallGuid As String = "080daff2-2732-4b84-9be9-acae94b4099c"

    <Fact>
    Public Sub SettingsAreKeptAndTakenOverFromVersion40Once()
        ' Deletes the current user's whole Software\Alrevo key, so the test starts without
        ' settings and GetString returns the default.
        Registry.CurrentUser.DeleteSubKeyTree("Software\Alrevo", False)
        Assert.Equal("0", Settings.GetString("Download", "COM", "0"))
        Registry.SetValue("HKEY_CURRENT_USER\Software\Alrevo\Alrevo40\Start", "UnitFeet", "1")
        ' The DWORD 2 is read back as the string "2".
        Registry.SetValue("HKEY_CURRENT_USER\Software\Alrevo\Alrevo40\Download", "COM", 2)

        Settings.CopySettings40()
        Assert.Equal("1", Settings.GetString("Start", "UnitFeet", "0"))
        Assert.Equal("2", Settings.GetString("Download", "COM", "0"))

        Settings.SaveString("Download", "COM", "3")
        Registry.SetValue("HKEY_CURRENT_USER\Software\Alrevo\Alrevo40\Start", "UnitFeet", "0")
        ' The second copy changes nothing. COM keeps 3 and UnitFeet keeps 1, although the old
        ' value is now 0.
        Settings.CopySettings40()
        Assert.Equal("3", Settings.GetString("Download", "COM", "0"))
        Assert.Equal("1", Settings.GetString("Start", "UnitFeet", "0"))
        ' ImportScubase reads the logbook where the settings keep it.
        Settings.SaveString("Start", "LogFile", "/logs/my.mdb")
        ' Settings are stored under Software\Alrevo\Alrevo50.
        Assert.Equal("/logs/my.mdb", Registry.GetValue("HKEY_CURRENT_USER\Software\Alrevo\Alrevo50\Start", "LogFile", ""))
    End Sub

    <Fact>
    Public Sub CheckRegistrationLeavesTheProgramUnregistered()
        Settings.SaveString("Start", "InstallGuid", "")
        Settings.SaveString("Start", "Name", "Jane Diver")
        Settings.SaveString("Start", "Code", "DL5.0-123-4567890")
        ' Without an InstallGuid the code is not accepted and Common.IsRegistered stays False, but
        ' the code is kept.
        Assert.False(Tools.Reg.CheckRegistration())
        Assert.False(Common.IsRegistered)
        Assert.Equal("DL5.0-123-4567890", Tools.Reg.GetRegCode)

        ' A blacklisted code is cleared.
        Settings.SaveString("Start", "Code", "DL5.0-485-1745400250")
        Assert.False(Tools.Reg.CheckRegistration())
        Assert.Equal("", Tools.Reg.GetRegCode)

        ' A code left from another installation is cleared as stale.
        Settings.SaveString("Start", "InstallGuid", InstallGuid)
        Settings.SaveString("Start", "RegGuid", "")
        Settings.SaveString("Start", "Code", "DL5.0-123-4567890")
        Assert.False(Tools.Reg.CheckRegistration())
        Assert.Equal("", Tools.Reg.GetRegCode)

        ' A wrong code is refused and not stored.
        Assert.False(Tools.Reg.SetRegistration("Jane Diver", "DL5.0-123-4567890"))
        Assert.Equal("", Tools.Reg.GetRegCode)
        ' This is the same text as language ID 6002 in the English resources.
        Assert.Equal("Unregistered version", Tools.Reg.GetUnregisteredName)
    End Sub

End Class
