Imports System.Globalization
Imports System.Threading
Imports ImportScubase.Converter
Imports Xunit

Public Class ImportRulesTests

    <Fact>
    Public Sub FormatReadsLooselyTypedValues()
        Assert.True(Format.IsNull(DBNull.Value))
        ' An empty Nullable boxes to Nothing when it is passed as Object, so the first Nothing
        ' check already returns True.
        Assert.True(Format.IsNull(New Nullable(Of Double)))
        Assert.False(Format.IsNull(0))
        Assert.Equal("", Format.ToNumericString("abc"))
        ' Math.Round rounds the half to even, so 2.5 gives "2", not "3".
        Assert.Equal("2", Format.ToNumericString(2.5))
        Assert.True(Format.ToBoolean("1"))
        ' Only "1" or Boolean.TrueString count as true text, so "yes" gives False.
        Assert.False(Format.ToBoolean("yes"))
        Assert.Equal("1", Format.ToBooleanString(True, "1", "0"))
        ' ToBooleanString gives TruePart only for a real Boolean, so the text "True" yields
        ' FalsePart.
        Assert.Equal("0", Format.ToBooleanString("True", "1", "0"))
        Assert.Equal("North Reef", Format.FormatText("NORTH reef"))
        Assert.Equal("Reef, Wall", Format.CombineStrings("Reef", ", ", "Wall"))
        Assert.Equal("Wall", Format.CombineStrings("", ", ", "Wall"))
        Assert.Equal("Depth [m]:", Format.AddUnitString("Depth:", "m"))
        Assert.Equal("NULL", Format.ToNULLStringOrValue(DBNull.Value, True))
    End Sub

    <Fact>
    Public Sub FormatConvertsDecimalsTimesAndTimeZones()
        Dim Culture As CultureInfo = Thread.CurrentThread.CurrentCulture
        ' Under de-DE the decimal separator is a comma, so ToComma must turn both the period and
        ' the comma into it. The Finally block restores the thread's culture for the assertions
        ' that follow.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Try
            Assert.Equal(1.5, Format.ToComma("1.5"))
            Assert.Equal(1.5, Format.ToComma("1,5"))
            Assert.Equal(-1.0, Format.ToComma("x", -1))
            ' 12.34567 rounds to 12.3457, prints as 12,3457 under this culture, and CommaToPeriod
            ' turns the comma back into a period.
            Assert.Equal("12.3457", Format.ToNULLStringOrValue(12.34567, True))
        Finally
            Thread.CurrentThread.CurrentCulture = Culture
        End Try
        ' The 08:00 on the dive date is dropped, and only 14:30 of the entry time is added, so its
        ' own date and its 45 seconds are lost.
        Assert.Equal(New Date(2024, 5, 1, 14, 30, 0), Format.CombineDateTime(New Date(2024, 5, 1, 8, 0, 0), New Date(1899, 12, 30, 14, 30, 45)))
        Assert.Equal(New Date(2024, 5, 1), Format.CombineDateTime(New Date(2024, 5, 1), DBNull.Value))
        Assert.Equal("25:10", Format.ToSurfaceInterval(New TimeSpan(1, 1, 10, 0)))
        Assert.Equal("GMT+02:00", Format.ToTimeZoneString(TimeSpan.FromHours(-2)))
        Assert.Equal("GMT+02:00", Format.ToTimeZoneString(CObj("GMT+02:00")))
        ' -3600 exceeds 15 in magnitude, so it is read as seconds. Negated to +1 h, it prints with
        ' the inverted sign as GMT-01:00.
        Assert.Equal("GMT-01:00", Format.ToTimeZoneString(CObj(-3600)))
        ' The prefix is trimmed to 02:00, which parses to 2 hours and keeps its positive sign as
        ' 7200 seconds.
        Assert.Equal(7200.0, Format.ToDBNullOrTimeZone("GMT+02:00"))
    End Sub

    <Fact>
    Public Sub RtfCommentsBecomePlainText()
        Assert.Equal("Nice reef", RTF.ToText("{\rtf1\ansi Nice reef}").Trim)
        Assert.Equal("plain", RTF.ToText("plain"))
        Assert.True(RTF.IsRTF("{\RTF1 x}"))
        Assert.Equal("a b", RTF.ReplaceLineFeed("a" & vbCrLf & "b"))
    End Sub

    <Fact>
    Public Sub NullCheckGivesParsableNumbers()
        ' DBNull and non-numeric text both come back as "0". A number comes back as text that
        ' Double.Parse reads under the current culture.
        Assert.Equal("0", NullCheck(DBNull.Value, FTyp.Zahl))
        Assert.Equal("0", NullCheck("heavy", FTyp.Zahl))
        Assert.Equal(4.5, Double.Parse(NullCheck(4.5, FTyp.Zahl)))
    End Sub

    <Fact>
    Public Sub GeoWritesDegreesAndDecimalMinutes()
        Assert.Equal("N 47° 30.000'", Geo.DoubleToWGS84(47.5, Geo.eCoordinateType.Latitude))
        ' The minutes are the fraction times 60, so 0.855 gives 51.300, and a negative latitude
        ' takes S.
        Assert.Equal("S 33° 51.300'", Geo.DoubleToWGS84(-33.855, Geo.eCoordinateType.Latitude))
        Assert.Equal("W 8° 15.000'", Geo.DoubleToWGS84("-8.25", Geo.eCoordinateType.Longitude))
        ' The fraction here amounts to 59.999994 minutes, and the expected text shows it as 10°
        ' 0.000' rather than 9° 60.000'.
        Assert.Equal("E 10° 0.000'", Geo.DoubleToWGS84(9.9999999, Geo.eCoordinateType.Longitude))
    End Sub

    <Fact>
    Public Sub ProfileIsBuiltAsTheImportBuildsIt()
        Dim Profile As New Logbook.ProfileBuilder
        Profile.Clear()
        For Each Depth As Single In {0.0F, 5.25F, 12.34F, 0.0F}
            Profile.Append1(Depth)
        Next
        Profile.CalcValues()
        Assert.Equal(4, Profile.ProfilePoints(1))
        ' Each depth sample becomes a 12-character field in Profile(1), so 5.25 appears as
        ' 005250000000.
        Assert.Equal("000000000000" & "005250000000" & "012340000000" & "000000000000", Profile(1))
        ' Append2 is called once per depth sample, so Profile(2) holds one 11-character field for
        ' each of the four samples.
        For i As Integer = 1 To Profile.ProfilePoints(1)
            Profile.Append2(21.5F, 200, 0, 0)
        Next
        Assert.Equal(String.Concat(Enumerable.Repeat("21520000000", 4)), Profile(2))
        ' Each of the three numbers is written as three digits.
        Profile.Append4(3, 2, 6)
        Assert.Equal("003002006", Profile(4))
    End Sub

    <Fact>
    Public Sub ProfileTanksAreSetAndTheirSwitchesFound()
        Dim Profile As New Logbook.ProfileBuilder
        Profile.Clear()
        For Each Depth As Single In {3.0F, 10.0F, 4.0F}
            Profile.Append1(Depth)
        Next
        Profile.CalcValues()
        ' Without a tank profile, SetTankID builds one on the depth samples.
        Profile.SetTankID(2)
        Assert.Equal({2, 2, 2}, Enumerable.Range(0, 3).Select(Function(i) Profile.GetTankID(i)))

        ' Samples appended without a recount: the last sample is the nearest switch point.
        Dim Tanks As New Logbook.ProfileBuilder
        Tanks.Clear()
        For Each Tank As Integer In {1, 0, 0, 0}
            Tanks.Append2(20, 200, Tank, 0)
        Next
        Assert.Equal(3L, Tanks.GetGasSwitchNear(3))
    End Sub

End Class
