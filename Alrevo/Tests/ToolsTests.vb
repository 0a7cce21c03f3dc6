Imports Alrevo.Converter
Imports Xunit

Public Class ToolsTests

    <Fact>
    Public Sub BinToDezReadsTwosComplement()
        Assert.Equal(7L, Binary.BinToDez("0111"))
        ' The text is read as signed in its own width: a leading 1 in 16 bits gives -32768, and
        ' "0111" gives 7.
        Assert.Equal(-32768L, Binary.BinToDez("1000000000000000"))
    End Sub

    <Fact>
    Public Sub GetLinksFindsAnchorsOverSeveralLines()
        Dim Html As String = "<p><a href=""dives.html"">Dives</a></p>" & vbLf &
                             "<a href='https://example.org/sites.html'>" & vbLf & "Sites</a>"
        ' The relative href is joined to the base URL. A single-quoted href on an anchor that runs
        ' over lines is found too, and links come back in document order.
        Assert.Equal({"http://host/dives.html", "https://example.org/sites.html"}, Tools.Web.GetLinks(Html, "http://host/"))
    End Sub

End Class
