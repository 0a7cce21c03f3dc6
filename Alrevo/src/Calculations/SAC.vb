' Computes gas consumption per minute, normalized to surface pressure, from tank pressures, tank
' size, dive time and average depth. The GetSAC overloads lead into two core formulas. One is
' liter-based and can be rescaled to cubic feet; the other uses working pressure and rated
' cubic-foot capacity. Overloads that take a ProfileBuilder call CalcValues first, then take dive
' time and average depth from it. GetMetricSAC and GetImperialSAC read a Logbook row, passed in or
' loaded by dive ID through LogDB, and prefer a stored profile over stored averages.
' GetMultipleTankSAC splits a profile by tank and averages the per-tank results.
Imports Alrevo.Logbook
Imports Alrevo.Common
Imports Alrevo.Converter

Namespace Calculations
    Public Class Interpolate
        ''' <summary>
        ''' Linear interpolation finds the value at l2 on the line through (l1, r1) and (l3, r3).
        ''' For example, l1=0, l2=5, l3=10, r1=2 and r3=4 give 0.5*2+2=3.
        ''' </summary>
        Public Shared Function SixValues(l1 As Double, l2 As Double, l3 As Double, _
                                         r1 As Double, r3 As Double) As Double
            ' Equal l1 and l3 would divide by zero, so the start value r1 is returned instead.
            If (l3 - l1) = 0 Then Return r1
            Return (l2 - l1) / (l3 - l1) * (r3 - r1) + r1
        End Function

        ''' <summary>
        ''' Scales proportionally as r1*l2/l1; for example, l1=2, l2=3 and r1=10 give 15. A zero l1
        ''' falls back to r1*l2 instead of dividing by zero.
        ''' </summary>
        Public Shared Function FourValues(l1 As Double, l2 As Double, r1 As Double) As Double
            If l1 = 0 Then Return r1 * l2
            Return r1 * l2 / l1
        End Function
    End Class

    Public Class SAC
        ''' <summary>
        ''' Selects the unit of the returned rate; the liter-based formula is rescaled only for
        ''' CuFtPerMin.
        ''' </summary>
        Enum SACUnit
            LiterPerMin = 0
            CuFtPerMin = 1
        End Enum

        ''' <summary>
        ''' GetMultipleTankSAC leaves profile samples shallower than this depth out of per-tank
        ''' depth and time. The field is shared and writable, so a change affects every later call.
        ''' </summary>
        Public Shared DepthThreshold As Double = 0.5

#Region "GetSAC"

        ''' <summary>
        ''' Start/end pressure form that delegates with the pressure drop.
        ''' </summary>
        Shared Function GetSAC(ByVal PresS As Single, PresE As Single, Tanksize As Single,
                               Divetime As Single, AvgDepth As Single, Unit As SACUnit) As Single
            Return GetSAC(PresS - PresE, Tanksize, Divetime, AvgDepth, Unit)
        End Function

        Shared Function GetSAC(ByVal PresDiff As Single, Tanksize As Single,
                               Divetime As Single, AvgDepth As Single, Unit As SACUnit) As Single
            ' Divides the gas used by the minutes and by ambient pressure; depth/10+1 counts each
            ' 10 units of depth as one extra bar. For example, a 150 bar drop in a 12 L tank over
            ' 50 min at 20 m gives 1800/(50*3)=12 L/min. Divetime must be nonzero.
            Dim SAC As Single = PresDiff * Tanksize / (Divetime * (AvgDepth / 10 + 1))
            If Unit = SACUnit.CuFtPerMin Then
                ' Rescales the liter result for cubic feet, so 12 L/min becomes about 0.42.
                SAC *= 0.035335689046
            End If
            Return SAC
        End Function

        ''' <summary>
        ''' CalcValues must run before DiveTimeSAC and AvgDepth are read, which is why each profile
        ''' overload calls it first.
        ''' </summary>
        Shared Function GetSAC(ByVal PresS As Single, PresE As Single, Tanksize As Single, _
                               ProfileB As ProfileBuilder, Unit As SACUnit) As Single
            ProfileB.CalcValues()
            Return GetSAC(PresS, PresE, Tanksize, ProfileB.DiveTimeSAC, ProfileB.AvgDepth(True), Unit)
        End Function

        Shared Function GetSAC(ByVal PresDiff As Single, Tanksize As Single, _
                               ProfileB As ProfileBuilder, Unit As SACUnit) As Single
            ProfileB.CalcValues()
            Return GetSAC(PresDiff, Tanksize, ProfileB.DiveTimeSAC, ProfileB.AvgDepth(True), Unit)
        End Function

        Shared Function GetSAC(ByVal Tanksize As Single, _
                               ProfileB As ProfileBuilder, Unit As SACUnit) As Single
            ProfileB.CalcValues()
            ' Takes the pressure drop from the profile's own MaxPress1 and MinPress1 instead of
            ' from caller values.
            Return GetSAC(ProfileB.MaxPress1 - ProfileB.MinPress1, Tanksize, ProfileB.DiveTimeSAC, ProfileB.AvgDepth(True), Unit)
        End Function

        ''' <summary>
        ''' Imperial form. With a working pressure, the used fraction of that pressure times the
        ''' rated capacity gives the gas volume. Without one, pressures and size are converted to
        ''' bar and liters and run through the liter formula with cubic-feet output.
        ''' </summary>
        Shared Function GetSAC(ByVal PresS As Single, PresE As Single, PresW As Single, _
                               TanksizeCuFt As Single, Divetime As Single, AvgDepth As Single, DepthInFeet As Boolean) As Single
            If DepthInFeet Then
                ' Depth is converted to meters so that the /10+1 ambient-pressure term applies.
                AvgDepth = Units.ToMeter(AvgDepth)
            End If
            If PresW <= 0 Then
                PresS = Units.ToBar(PresS)
                PresE = Units.ToBar(PresE)
                TanksizeCuFt = Units.ToLiter(TanksizeCuFt)
                Return GetSAC(PresS, PresE, TanksizeCuFt, Divetime, CInt(AvgDepth), SACUnit.CuFtPerMin)
            Else
                ' For example, going from 3000 to 1000 psi on an 80 cu ft tank rated at 3000 uses
                ' 2000/3000*80=53.3 cu ft. Over 40 min at 10 m, that gives 53.3/(40*2), about 0.67
                ' cu ft/min.
                Return (PresS - PresE) / PresW * TanksizeCuFt / (Divetime * (AvgDepth / 10 + 1))
            End If
        End Function

        Shared Function GetSAC(ByVal PresDiff As Single, PresW As Single, _
                               TanksizeCuFt As Single, Divetime As Single, _
                               AvgDepth As Single, DepthInFeet As Boolean) As Single
            If DepthInFeet Then
                AvgDepth = Units.ToMeter(AvgDepth)
            End If
            ' Uses the same rated-capacity formula as above, with a precomputed pressure drop;
            ' PresW must be nonzero.
            Return (PresDiff / PresW) * TanksizeCuFt / (Divetime * (AvgDepth / 10 + 1))
        End Function

        Shared Function GetSAC(ByVal PresS As Single, PresE As Single, PresW As Single, _
                               TanksizeCuFt As Single, ProfileB As ProfileBuilder, Unit As SACUnit) As Single
            ProfileB.CalcValues()
            ' Passing False means the profile's average depth is used without feet conversion.
            Return GetSAC(PresS, PresE, PresW, TanksizeCuFt, ProfileB.DiveTimeSAC, ProfileB.AvgDepth(True), False)
        End Function

        ''' <summary>
        ''' Works from a Tank's stored fields. It returns 0 unless the start pressure is positive,
        ''' the end pressure is not negative, start is above end and tank size is positive.
        ''' </summary>
        Shared Function GetSAC(ByVal t As Tank, Unit As SACUnit) As Single
            Dim SAC As Single = 0.0
            If ToNumericSng(t.PresS) > 0.0 And ToNumericSng(t.PresE) >= 0.0 Then
                If ToNumericSng(t.PresS) > ToNumericSng(t.PresE) And ToNumericSng(t.Tanksize) > 0.0 Then
                    If Unit = SACUnit.LiterPerMin Then 'Metric
                        ' On the metric path, Tank.GetTanksize folds in the double-tank flag
                        ' before the liter formula is applied.
                        SAC = GetSAC(ToNumericSng(t.PresS), ToNumericSng(t.PresE),
                           Tank.GetTanksize(ToNumericSng(t.Tanksize), t.DblTank), ToNumericSng(t.Divetime),
                           ToNumericSng(t.DepthAvg), Unit)
                    Else
                        If ToNumericSng(t.PresW) > 0.0 Then
                            ' When a working pressure is set, the liter size is turned into rated
                            ' cubic feet at that pressure for the rated-capacity formula.
                            SAC = GetSAC(ToNumericSng(t.PresS), ToNumericSng(t.PresE), t.PresW,
                               Units.ToCuFt(Tank.GetTanksize(ToNumericSng(t.Tanksize), t.DblTank), ToNumericSng(t.PresW)),
                               ToNumericSng(t.Divetime), ToNumericSng(t.DepthAvg), False)
                        Else
                            ' Without a working pressure, the liter formula is used with
                            ' cubic-feet output.
                            SAC = GetSAC(ToNumericSng(t.PresS), ToNumericSng(t.PresE),
                               Tank.GetTanksize(ToNumericSng(t.Tanksize), t.DblTank), ToNumericSng(t.Divetime),
                               ToNumericSng(t.DepthAvg), SACUnit.CuFtPerMin)
                        End If
                    End If
                End If
            End If
            Return SAC
        End Function

        ''' <summary>
        ''' Applies the same pressure and size checks and also requires SupplyType 0. If these fail,
        ''' or if neither a profile nor the averages are usable, the result is 0.
        ''' </summary>
        Shared Function GetMetricSAC(ByVal DBRow As DataRow) As Single
            Dim SAC As Single = 0.0
            If ToNumericSng(DBRow("PresS")) > 0.0 And ToNumericSng(DBRow("PresE")) >= 0.0 And
                ToNumericSng(DBRow("PresS")) > ToNumericSng(DBRow("PresE")) And
                ToNumericSng(DBRow("Tanksize")) > 0.0 And ToNumericInt(DBRow("SupplyType")) = 0 Then
                'Primary: Profile
                If Converter.Format.ToNormalString(DBRow("Profile")).Length > 0 And
                    ToNumericInt(DBRow("ProfileInt")) > 0 Then
                    Dim ProfileB As ProfileBuilder
                    ' A stored profile is tried first, so time and average depth come from the
                    ' profile's samples.
                    ProfileB = New ProfileBuilder(ToNumericInt(DBRow("ProfileInt")),
                                                  ToNormalString(DBRow("Profile")))
                    SAC = GetSAC(ToNumericSng(DBRow("PresS")), ToNumericSng(DBRow("PresE")),
                                 Tank.GetTanksize(DBRow("Tanksize"), DBRow("DblTank")), ProfileB, SACUnit.LiterPerMin)
                    'Secondary: Average Depth
                ElseIf ToNumericSng(DBRow("DepthAvg")) > 0.0 And
                    ToNumericInt(DBRow("Divetime")) > 0 Then
                    ' Falls back to the logged average depth and dive time, but only when both are
                    ' positive.
                    SAC = GetSAC(ToNumericSng(DBRow("PresS")), ToNumericSng(DBRow("PresE")),
                                 Tank.GetTanksize(DBRow("Tanksize"), DBRow("DblTank")),
                                 ToNumericSng(DBRow("Divetime")), ToNumericSng(DBRow("DepthAvg")), SACUnit.LiterPerMin)
                End If
            End If
            Return SAC
        End Function

        Shared Function GetMetricSAC(ByVal DiveID As Integer) As Single
            ' Loads exactly the columns the row overload reads, then takes the first row of
            ' LogDB.DBTable. Returns 0 when no dive has that ID.
            LogDB.LoadData("SELECT ID, Divetime, PresS, PresE, PresW, Tanksize, DblTank, SupplyType, DepthAvg, ProfileInt, Profile FROM Logbook WHERE ID = " &
                           DiveID.ToString, "SAC")
            If LogDB.DBTable.Rows.Count > 0 Then
                Return GetMetricSAC(LogDB.DBTable.Rows(0))
            Else
                Return 0
            End If
        End Function

        ''' <summary>
        ''' Uses the same checks and profile-first order as GetMetricSAC. Each branch picks the
        ''' rated-capacity formula when PresW is positive and the liter formula with cubic-feet
        ''' output otherwise.
        ''' </summary>
        Shared Function GetImperialSAC(ByVal DBRow As DataRow) As Single
            Dim SAC As Single = 0.0
            If ToNumericSng(DBRow("PresS")) > 0.0 And ToNumericSng(DBRow("PresE")) >= 0.0 And
                ToNumericSng(DBRow("PresS")) > ToNumericSng(DBRow("PresE")) And
                ToNumericSng(DBRow("Tanksize")) > 0.0 And ToNumericInt(DBRow("SupplyType")) = 0 Then
                'Primary: Profile
                If Converter.Format.ToNormalString(DBRow("Profile")).Length > 0 And
                    ToNumericInt(DBRow("ProfileInt")) > 0 Then
                    Dim ProfileB As ProfileBuilder
                    ProfileB = New ProfileBuilder(ToNumericInt(DBRow("ProfileInt")),
                                                  ToNormalString(DBRow("Profile")))
                    If ToNumericSng(DBRow("PresW")) > 0.0 Then
                        SAC = GetSAC(ToNumericSng(DBRow("PresS")), ToNumericSng(DBRow("PresE")),
                                     ToNumericSng(DBRow("PresW")),
                                     Units.ToCuFt(Tank.GetTanksize(DBRow("Tanksize"), DBRow("DblTank")),
                                                  ToNumericSng(DBRow("PresW"))),
                                     ProfileB, SACUnit.CuFtPerMin)
                    Else
                        SAC = GetSAC(ToNumericSng(DBRow("PresS")), ToNumericSng(DBRow("PresE")),
                                     Tank.GetTanksize(DBRow("Tanksize"), DBRow("DblTank")), ProfileB, SACUnit.CuFtPerMin)
                    End If
                    'Secondary: Average Depth
                ElseIf ToNumericSng(DBRow("DepthAvg")) > 0.0 And
                    ToNumericInt(DBRow("Divetime")) > 0 Then
                    If ToNumericSng(DBRow("PresW")) > 0.0 Then
                        SAC = GetSAC(ToNumericSng(DBRow("PresS")), ToNumericSng(DBRow("PresE")),
                                     ToNumericSng(DBRow("PresW")),
                                     Units.ToCuFt(Tank.GetTanksize(DBRow("Tanksize"), DBRow("DblTank")),
                                                  ToNumericSng(DBRow("PresW"))),
                                     ToNumericSng(DBRow("Divetime")), ToNumericSng(DBRow("DepthAvg")), False)
                    Else
                        SAC = GetSAC(ToNumericSng(DBRow("PresS")), ToNumericSng(DBRow("PresE")),
                                     Tank.GetTanksize(DBRow("Tanksize"), DBRow("DblTank")),
                                     ToNumericInt(DBRow("Divetime")), ToNumericSng(DBRow("DepthAvg")), SACUnit.CuFtPerMin)
                    End If
                End If
            End If
            Return SAC
        End Function

        Shared Function GetImperialSAC(ByVal DiveID As Integer) As Single
            LogDB.LoadData("SELECT ID, Divetime, PresS, PresE, PresW, Tanksize, DblTank, SupplyType, DepthAvg, ProfileInt, Profile FROM Logbook WHERE ID = " &
                           DiveID.ToString, "SAC")
            If LogDB.DBTable.Rows.Count > 0 Then
                Return GetImperialSAC(LogDB.DBTable.Rows(0))
            Else
                Return 0
            End If
        End Function

        ''' <summary>
        ''' Returns one Tank per ID listed for the dive, each filled from the profile samples
        ''' credited to it. The dictionary stays empty when the dive has no row or an empty Profile.
        ''' </summary>
        Shared Function GetMultipleTankSAC(ByVal DiveID As Integer, ByVal Metric As Boolean) As Dictionary(Of Integer, Tank)
            Dim TankList As New Dictionary(Of Integer, Tank)

            Dim Unit As SACUnit
            If Not Metric Then
                Unit = SACUnit.CuFtPerMin
            Else
                Unit = SACUnit.LiterPerMin
            End If

            'Holen aller Tankdaten
            LogDB.LoadData("SELECT ProfileInt, Profile, Profile2 FROM Logbook WHERE ID = " & DiveID.ToString, "SAC")
            If LogDB.DBTable.Rows.Count > 0 Then
                With LogDB.DBTable.Rows(0)
                    Dim ProfileBuilder As Logbook.ProfileBuilder
                    If Not ToNormalString(.Item("Profile")) = "" Then
                        ' CalcProfilePoints must run before ProfilePoints, GetTankID and GetDepth
                        ' are used below.
                        ProfileBuilder = New Logbook.ProfileBuilder(ToNumericInt(.Item("ProfileInt")),
                                                                    ToNormalString(.Item("Profile")),
                                                                    ToNormalString(.Item("Profile2")))
                        ProfileBuilder.CalcProfilePoints()

                        'Liste mit Tanks erzeugen
                        For Each Tank As Tank In Logbook.Collections.GetTankList(DiveID)
                            ' Only the first tank with a given ID is kept.
                            If Not TankList.ContainsKey(Tank.ID) Then
                                TankList.Add(Tank.ID, Tank)
                            End If
                        Next

                        'Mittlere Tiefen und Werte für die Tauchgänge mit den in der Liste
                        Dim Depth As Double
                        Dim I, TankID As Integer
                        Dim T As Logbook.Tank
                        ' ProfilePoints(1) serves as the sample count. Each sample goes to the
                        ' tank GetTankID reports for it, and samples whose tank ID is not in the
                        ' list are skipped.
                        For I = 0 To (ProfileBuilder.ProfilePoints(1) - 1)
                            TankID = ProfileBuilder.GetTankID(I)
                            If TankList.ContainsKey(TankID) Then
                                T = TankList.Item(TankID)

                                Depth = ProfileBuilder.GetDepth(I, True)
                                ' DepthAvg and Divetime act as running sums here, holding the
                                ' summed depth and the count of samples at or deeper than the
                                ' threshold.
                                If Depth >= DepthThreshold Then
                                    T.DepthAvg += Depth
                                    T.Divetime += 1
                                End If
                            End If
                        Next

                        'Alles in einen gemittelten Tiefen- bzw. in einen Tauchzeitwert umwandeln
                        For Each Entry In TankList
                            T = Entry.Value
                            If T.Divetime > 0 And Not T.Rebreather Then
                                ' Turns the sums into a mean depth and a time; for example, 600
                                ' samples with Interval 10 give 100. Rebreather tanks and tanks
                                ' with no counted samples keep their sums and get no SAC here.
                                T.DepthAvg = T.DepthAvg / T.Divetime
                                T.Divetime = (T.Divetime * ProfileBuilder.Interval / 60)
                                T.SAC = GetSAC(T, Unit)
                            End If
                        Next

                    End If
                End With
            End If

            Return TankList
        End Function

        ''' <summary>
        ''' Averages SAC over tanks that have dive time and are not rebreathers; for example, 15 and
        ''' 13 give 14. Returns 0 when no tank qualifies.
        ''' </summary>
        Shared Function GetMultipleTankSAC(TankList As Dictionary(Of Integer, Tank)) As Double
            Dim SAC As Double = 0.0
            Dim I As Integer = 0
            For Each Entry In TankList
                If Entry.Value.Divetime > 0 And Not Entry.Value.Rebreather Then
                    SAC += Entry.Value.SAC
                    I = I + 1
                End If
            Next
            If I > 0 Then Return SAC / I
            Return 0.0
        End Function

#End Region

    End Class
End Namespace
