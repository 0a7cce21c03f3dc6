Imports Xunit

Public Class LanguageTests

    <Fact>
    Public Sub LoadTextFillsArgumentsAndMarksMissingTexts()
        Dim lng As New Language(Language.eLanguages.English)
        ' "%1" and "%2" are replaced by 5 and 7. RemoveColon strips the colon from ID 4547. ID 1
        ' has no text, so it gives the marker.
        Assert.Equal("5 of 7 dives imported", lng.LoadText(20008, "5", "7"))
        Assert.Equal("Manufacturer", lng.LoadText(4547, True))
        Assert.Equal("### error loading text 1 ###", lng.LoadText(1))
        ' The "/n" in the resource text came back as vbCrLf.
        Assert.Contains("logbook." & vbCrLf & "Please register", lng.LoadText(18140))
        Dim range = lng.LoadText(6002, 6003)
        ' The range is inclusive, so 6002 to 6003 gives two texts.
        Assert.Equal({"Unregistered version", "Not registered"}, range.ToArray())
    End Sub

End Class
