' Converts diving measurements between metric and imperial units: depth, pressure, weight,
' temperature, tank volume and distance, plus Kelvin and Celsius. The scalar To* functions do the
' arithmetic. impConvert picks one of them by eConvType and rounds the result. The two DataTable
' methods rewrite known columns of each eligible row in place by calling the same functions. The
' Get*String helpers return the unit label for a metric or imperial flag, so display text can
' match the direction the values were converted.
Namespace Calculations

    Public Class Units
        ''' <summary>
        ''' Each member names a source-to-target pair that impConvert maps onto one scalar function;
        ''' the Kelvin conversions have no member here.
        ''' </summary>
        Public Enum eConvType
            MeterToFeet
            FeetToMeter
            BarToPsi
            PsiToBar
            KgToLbs
            LbsToKg
            CelsiusToFahrenh
            FahrenhToCelsius
            LiterToCuft
            CuftToLiter
            KilometerToMiles
            MilesToKilometer
        End Enum

#Region "Units"
        ''' <summary>
        ''' 10 m gives about 32.808 ft; the factor is close to 1 / 0.3048, so ToMeter undoes it up
        ''' to Single rounding.
        ''' </summary>
        Public Shared Function ToFeet(ByVal Meter As Single) As Single
            Return Meter * 3.2808399 'Meter to Feet
        End Function
        Public Shared Function ToMeter(ByVal Feet As Single) As Single
            Return Feet * 0.3048 'Feet to Meter
        End Function
        Public Shared Function ToPSI(ByVal Bar As Single) As Single
            Return Bar * 14.503774 'Bar to PSI
        End Function
        Public Shared Function ToBar(ByVal PSI As Single) As Single
            Return PSI * 0.068947573 'PSI to BAR
        End Function
        Public Shared Function ToLbs(ByVal Kg As Single) As Single
            Return Kg * 2.2046226 'Kg to lbs
        End Function
        Public Shared Function ToKg(ByVal Lbs As Single) As Single
            Return Lbs * 0.45359237 'Lbs to Kg
        End Function
        Public Shared Function ToFahrenheit(ByVal Celsius As Single) As Single
            ' 9 / 5 is floating division in VB, giving 1.8 rather than integer 1; 20 °C gives 20 ×
            ' 1.8 + 32 = 68 °F.
            Return Celsius * (9 / 5) + 32 'Celsius to Fahrenheit
        End Function
        Public Shared Function ToCelsius(ByVal Fahrenheit As Single) As Single
            ' 98.6 °F gives (98.6 − 32) × 5 / 9 = 37 °C, the inverse of ToFahrenheit.
            Return (Fahrenheit - 32) * (5 / 9) 'Fahrenheit to Celsius
        End Function
        Public Shared Function ToCuFt(ByVal Liter As Single) As Single
            ' Fixed factor with no pressure input; 10 gives 70, and the one-argument ToLiter turns
            ' 70 back into 10.
            Return Liter * 7 'Liter to Cu Ft
        End Function
        Public Shared Function ToCuFt(ByVal Liter As Single, ByVal PresW As Single) As Single
            ' A zero or negative PresW falls back to the fixed factor instead of scaling by it.
            If PresW <= 0 Then Return Liter * 7
            ' With a positive PresW the result grows linearly with it: 10 with PresW 200 gives 10
            ' × 0.035335689046 × 200 ≈ 70.67.
            Return CSng(Liter * 0.035335689046 * PresW) 'Liter to Cu Ft
        End Function
        Public Shared Function ToLiter(ByVal CuFt As Single) As Single
            Return CuFt / 7 'Cuft to Liter
        End Function
        Public Shared Function ToLiter(ByVal CuFt As Single, ByVal PresW As Single) As Single
            ' Same fallback as ToCuFt, so a missing pressure keeps the fixed-factor pair
            ' consistent.
            If PresW <= 0 Then Return CuFt / 7
            ' 70.67 with PresW 200 gives 70.67 × 28.3 / 200 ≈ 10.0, roughly undoing the
            ' two-argument ToCuFt.
            Return CSng(CuFt * 28.3 / PresW) 'Cuft to Liter
        End Function
        Public Shared Function ToMiles(ByVal Kilometer As Single) As Single
            Return Kilometer * 0.621371192237 'Kilometer to Miles
        End Function
        Public Shared Function ToKilometer(ByVal Miles As Single) As Single
            Return Miles * 1.609344 'Miles to Kilometer
        End Function
        Public Shared Function KelvinToCelsius(ByVal Kelvin As Single) As Single
            ' 300 K gives 26.85 °C; inputs below absolute zero are not checked.
            Return Kelvin - 273.15
        End Function
        Public Shared Function CelsiusToKelvin(ByVal Celsius As Single) As Single
            Return Celsius + 273.15
        End Function

        'older and slower version!!
        <Obsolete()>
        Public Shared Function impConvert(ByVal Value As Object, ByVal ConvType As eConvType, ByVal rndDigits As Integer, Optional ByVal GetNothing As Boolean = False, Optional ByVal GetNull As Boolean = False) As Object
            ' Stays 0 when Value is not numeric, so non-numeric input returns 0 rather than the
            ' original value.
            Dim fValue As Single

            Try
                ' Null input returns Nothing if GetNothing is set (it takes precedence over
                ' GetNull), DBNull if only GetNull is set, and otherwise an empty string.
                If Converter.Format.IsNull(Value) Then
                    If GetNothing Then
                        Return Nothing
                    ElseIf GetNull Then
                        Return DBNull.Value
                    Else
                        Return ""
                    End If
                End If
                If IsNumeric(Value) Then
                    fValue = CSng(Value)
                    Select Case ConvType
                        Case eConvType.MeterToFeet
                            ' The Single is widened for Math.Round, which rounds half to even;
                            ' "10" with rndDigits 2 gives 32.81.
                            fValue = CSng(Math.Round(ToFeet(fValue), rndDigits))
                        Case eConvType.FeetToMeter
                            fValue = CSng(Math.Round(ToMeter(fValue), rndDigits))
                        Case eConvType.BarToPsi
                            fValue = CSng(Math.Round(ToPSI(fValue), rndDigits))
                        Case eConvType.PsiToBar
                            fValue = CSng(Math.Round(ToBar(fValue), rndDigits))
                        Case eConvType.KgToLbs
                            fValue = CSng(Math.Round(ToLbs(fValue), rndDigits))
                        Case eConvType.LbsToKg
                            fValue = CSng(Math.Round(ToKg(fValue), rndDigits))
                        Case eConvType.CelsiusToFahrenh
                            fValue = CSng(Math.Round(ToFahrenheit(fValue), rndDigits))
                        Case eConvType.FahrenhToCelsius
                            fValue = CSng(Math.Round(ToCelsius(fValue), rndDigits))
                        Case eConvType.LiterToCuft
                            ' Volume cases use the pressure-free overloads, so the fixed factor
                            ' applies here.
                            fValue = CSng(Math.Round(ToCuFt(fValue), rndDigits))
                        Case eConvType.CuftToLiter
                            fValue = CSng(Math.Round(ToLiter(fValue), rndDigits))
                        Case eConvType.KilometerToMiles
                            fValue = CSng(Math.Round(ToMiles(fValue), rndDigits))
                        Case eConvType.MilesToKilometer
                            fValue = CSng(Math.Round(ToKilometer(fValue), rndDigits))
                        Case Else
                            ' Reached only for integer values outside the defined members; the
                            ' input passes through unconverted.
                            fValue = CSng(Value)
                    End Select
                End If
                Return fValue
            Catch
                ' Any failure ends here, such as rndDigits outside 0 to 15 or a value too large
                ' for Single. GetNull is ignored on this path, so the caller gets Nothing or an
                ' empty string but never DBNull.
                If GetNothing Then Return Nothing Else Return ""
            End Try
        End Function

        ''' <summary>
        ''' Each label helper returns the imperial symbol when its flag is True and the metric one
        ''' otherwise.
        ''' </summary>
        Public Shared Function GetDepthString(ByVal Unitfeet As Boolean) As String
            If Unitfeet Then Return "ft"
            Return "m"
        End Function
        Public Shared Function GetPressureString(ByVal UnitPsi As Boolean) As String
            If UnitPsi Then Return "psi"
            Return "bar"
        End Function
        Public Shared Function GetWeightString(ByVal UnitLbs As Boolean) As String
            If UnitLbs Then Return "lbs"
            Return "kg"
        End Function
        Public Shared Function GetTemperatureString(ByVal UnitFahrenh As Boolean) As String
            If UnitFahrenh Then Return "°F"
            Return "°C"
        End Function
        Public Shared Function GetVolumeString(ByVal UnitCuft As Boolean) As String
            If UnitCuft Then Return "cuft"
            Return "L"
        End Function
        Public Shared Function GetSACString(ByVal UnitCuft As Boolean) As String
            If UnitCuft Then Return "ft³/min"
            Return "l/min"
        End Function

        ''' <summary>
        ''' Converts in place and returns the same table instance, so the result is SourceTable
        ''' itself; running it twice on the same rows converts their values twice.
        ''' </summary>
        Public Shared Function DataTableToImperial(ByVal SourceTable As DataTable, Optional ByVal OnlyRowS As DataRowState = Nothing) As DataTable

            For Each row As DataRow In SourceTable.Rows
                ' OnlyRowS defaults to Nothing, which is 0 and matches no DataRowState member, so
                ' by default every non-deleted row is converted. Otherwise a row qualifies only
                ' when its state equals OnlyRowS exactly, so combined flags such as Added Or
                ' Modified match nothing. Deleted rows are skipped because reading their current
                ' values throws.
                If Not row.RowState = DataRowState.Deleted AndAlso ((row.RowState = OnlyRowS) Or OnlyRowS = Nothing) Then
                    For Each column As DataColumn In SourceTable.Columns
                        ' Null cells are left as they are; assigning a value marks an Unchanged
                        ' row as Modified.
                        If Not Converter.Format.IsNull(row(column)) Then
                            ' Only these column names are converted; every other column keeps its
                            ' value.
                            Select Case column.ColumnName
                                Case "Depth"
                                    row.Item(column) = ToFeet(CSng(row.Item(column)))
                                Case "Tanksize"
                                    ' Uses the fixed-factor overload, so tank size is converted
                                    ' without any pressure.
                                    row.Item(column) = ToCuFt(CSng(row.Item(column)))
                                Case "PresS", "PresE"
                                    row.Item(column) = ToPSI(CSng(row.Item(column)))
                                Case "Airtemp", "Watertemp"
                                    row.Item(column) = ToFahrenheit(CSng(row.Item(column)))
                                Case "Weight"
                                    row.Item(column) = ToLbs(CSng(row.Item(column)))
                            End Select
                        End If
                    Next
                End If
            Next
            Return SourceTable
        End Function

        ''' <summary>
        ''' Mirrors DataTableToImperial with the inverse functions, the same row-state filter and
        ''' the same in-place behaviour; running it after DataTableToImperial restores values up to
        ''' Single rounding.
        ''' </summary>
        Public Shared Function DataTableToMetric(ByVal SourceTable As DataTable, Optional ByVal OnlyRowS As DataRowState = Nothing) As DataTable

            For Each row As DataRow In SourceTable.Rows
                If Not row.RowState = DataRowState.Deleted AndAlso ((row.RowState = OnlyRowS) Or OnlyRowS = Nothing) Then
                    For Each column As DataColumn In SourceTable.Columns
                        If Not Converter.Format.IsNull(row(column)) Then
                            Select Case column.ColumnName
                                Case "Depth"
                                    row.Item(column) = ToMeter(CSng(row.Item(column)))
                                Case "Tanksize"
                                    row.Item(column) = ToLiter(CSng(row.Item(column)))
                                Case "PresS", "PresE"
                                    row.Item(column) = ToBar(CSng(row.Item(column)))
                                Case "Airtemp", "Watertemp"
                                    row.Item(column) = ToCelsius(CSng(row.Item(column)))
                                Case "Weight"
                                    row.Item(column) = ToKg(CSng(row.Item(column)))
                            End Select
                        End If
                    Next
                End If
            Next
            Return SourceTable
        End Function
#End Region

    End Class

End Namespace
