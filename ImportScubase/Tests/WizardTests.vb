Imports Microsoft.Win32
Imports Xunit

Public Class WizardTests

    <Fact>
    Public Sub WizardStartsWithTheServerAndDatabaseOfTheRegistry()
        ' Form1 is expected to read its server and database from this key. Registry.SetValue
        ' creates the key when it is missing, and the values remain after the test.
        Const ScubaseKey As String = "HKEY_CURRENT_USER\Software\VB and VBA Program Settings\Scubase\General"
        Registry.SetValue(ScubaseKey, "Server", "DIVESERVER\SQLEXPRESS")
        Registry.SetValue(ScubaseKey, "Database", "Scubase")
        Using Wizard As New Form1
            Wizard.Show()
            Assert.Equal("DIVESERVER\SQLEXPRESS", Wizard.cmbServer.Text)
            Assert.Equal("Scubase", Wizard.cmbDatabase.Text)
            ' The test host's arguments carry no launch key, so the logbook can still be chosen.
            Assert.True(Wizard.txtAlreVo.Visible)
            Assert.False(Wizard.btnNext.Enabled)

            Wizard.ListBox1.Items.AddRange({"1 - 01.05.2024", "2 - 02.05.2024"})
            ' btnSelAll selects every item in the list, and Label7 reports the selected count
            ' against the total.
            Wizard.btnSelAll.PerformClick()
            Assert.Equal(2, Wizard.ListBox1.SelectedItems.Count)
            Assert.Equal("2 of 2 Dive(s) Selected.", Wizard.Label7.Text)
            Wizard.btnSelNone.PerformClick()
            Assert.Empty(Wizard.ListBox1.SelectedItems)

            ' btnClose only has to hide the form here. The Using block disposes it afterwards.
            Wizard.btnClose.PerformClick()
            Assert.False(Wizard.Visible)
        End Using
    End Sub

End Class
