Imports Alrevo.Calculations
Imports Alrevo.Logbook
Imports Xunit

Public Class ProfileTests

    <Fact>
    Public Sub ProfileEndsAtTheSurfaceAndFillsMissingStartValues()
        Dim Profile As New ProfileBuilder
        Profile.Clear()
        Profile.Interval = 30
        ' Samples every 30 s. Depths 5, 12, 8; temperatures 0, 18.5, 20; pressures 0, 190, 150.
        For Each Sample In {({5.0F, 0.0F, 0.0F}), ({12.0F, 18.5F, 190.0F}), ({8.0F, 20.0F, 150.0F})}
            Profile.Append1(Sample(0), "00000")
            Profile.Append2(Sample(1), Sample(2), 0, 0)
        Next
        Profile.EnsureZeroDepthEnd()
        Profile.FixZeroValuesAtStart()
        Profile.CalcValues()

        ' EnsureZeroDepthEnd added a fourth point at depth 0. DiveTime for these four points at 30
        ' s is 2.0 minutes.
        Assert.Equal(4, Profile.ProfilePoints(1))
        Assert.Equal(0.0F, Profile.GetDepth(3))
        Assert.Equal(2.0F, Profile.DiveTime)
        Assert.Equal(12.0F, Profile.MaxDepth)
        ' FixZeroValuesAtStart replaced the leading 0 temperature with 18.5, the first non-zero
        ' one.
        Assert.Equal(18.5F, Profile.GetTemperature(0))
        Assert.Equal(190.0F, Profile.MaxPress1(True))
        Assert.Equal(150.0F, Profile.MinPress1(True))
        Assert.Equal(18.5F, Profile.MinTemp(True))
        Assert.Equal(20.0F, Profile.MaxTemp(True))
        ' Index 2 reports data and index 3 reports none.
        Assert.False(Profile.IsEmptyProfile(2))
        Assert.True(Profile.IsEmptyProfile(3))
    End Sub

    <Fact>
    Public Sub EmptyTracksGiveZeroStatistics()
        Dim Profile As New ProfileBuilder
        Profile.Clear()
        Profile.Interval = 60
        ' Shallower than the SAC depth threshold, and with no temperature track.
        Profile.Append1(0.2F, "00000")
        Profile.CalcValues()
        ' A single shallow point with no temperature gives averages of 0 rather than an error.
        Assert.Equal(0.0F, Profile.AvgDepth(True))
        Assert.Equal(0.0F, Profile.AvgTemp(True))
    End Sub

    <Fact>
    Public Sub SacOfATankCountsTwinSetsAndWorkingPressure()
        Dim Single12 As New Tank(1, "", 21, 0)
        Single12.Tanksize = 12
        Single12.PresS = 200
        Single12.PresE = 50
        Single12.Divetime = 50
        Single12.DepthAvg = 20
        ' 12 L × (200 - 50) bar = 1800 L over 50 min is 36 L/min. At 20 m the pressure is 3 bar,
        ' so 36 / 3 = 12 L/min.
        Assert.Equal(12.0F, SAC.GetSAC(Single12, SAC.SACUnit.LiterPerMin), 3)

        ' DblTank doubles the volume to 24 L/min. 0.035335689 turns litres into cubic feet.
        Single12.DblTank = True
        Assert.Equal(24.0F, SAC.GetSAC(Single12, SAC.SACUnit.LiterPerMin), 3)
        Assert.Equal(24 * 0.035335689F, SAC.GetSAC(Single12, SAC.SACUnit.CuFtPerMin), 3)

        ' An end pressure above the start pressure gives 0, not a negative value.
        Single12.PresE = 250
        Assert.Equal(0.0F, SAC.GetSAC(Single12, SAC.SACUnit.LiterPerMin))

        ' Imperial without a working pressure: 3000 to 1000 psi from an 80 cu ft tank in 50
        ' minutes at 10 m.
        Assert.Equal(0.557F, SAC.GetSAC(3000.0F, 1000.0F, 0.0F, 80.0F, 50.0F, 10.0F, False), 3)

        Dim Tanks As New Dictionary(Of Integer, Tank)
        Tanks.Add(1, New Tank(1, "", 21, 0) With {.Divetime = 10, .SAC = 14})
        Tanks.Add(2, New Tank(2, "", 50, 0) With {.Divetime = 5, .SAC = 18})
        Tanks.Add(3, New Tank(3, "", 21, 0) With {.Divetime = 20, .SAC = 99, .Rebreather = True})
        ' The rebreather tank's 99 is left out. 16 matches the plain mean of 14 and 18, not the
        ' time-weighted 15.33.
        Assert.Equal(16.0, SAC.GetMultipleTankSAC(Tanks))
    End Sub

End Class
