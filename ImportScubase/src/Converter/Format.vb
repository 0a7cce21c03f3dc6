' Normalises loosely typed values, such as database fields, boxed nullables and text entered in
' either decimal-separator style, into strings, numbers, dates, booleans, Nothing or DBNull for
' import and display. Almost every method first calls IsNull, so an empty string is treated like a
' missing value, and then checks IsNumeric or IsDate before converting, so bad input falls back to
' a neutral result instead of throwing. Number and date text follows the current culture, and
' times follow the user's short-time pattern from the registry. The time-zone methods convert
' between "GMT±hh:mm" text, TimeSpans and second counts. The surface-interval methods convert
' between TimeSpans and "hh:mm" text.
Namespace Converter
Public Class Format
    ''' <summary>
    ''' Returns True for Nothing, DBNull, a Nullable without a value, or anything whose ToString is
    ''' empty. Whitespace such as " " is not null. When no branch matches, the function falls off
    ''' its end and returns the default False.
    ''' </summary>
    Public Shared Function IsNull(ByVal value As Object) As Boolean
        If value Is Nothing Then
            Return True
        End If
        If IsDBNull(value) Then
            Return True
        End If

        If TypeOf value Is System.Nullable(Of Integer) Then
            Return Not CType(value, System.Nullable(Of Integer)).HasValue
        End If
        If TypeOf value Is System.Nullable(Of Long) Then
            Return Not CType(value, System.Nullable(Of Long)).HasValue
        End If
        If TypeOf value Is System.Nullable(Of Double) Then
            Return Not CType(value, System.Nullable(Of Double)).HasValue
        End If
        If TypeOf value Is System.Nullable(Of Single) Then
            Return Not CType(value, System.Nullable(Of Single)).HasValue
        End If

        If value.ToString = "" Then
            Return True
        End If

    End Function

    Public Shared Function ToNormalString(ByVal Value As Object) As String
        If IsNull(Value) Then
            Return ""
        End If
        Return Value.ToString
    End Function

    ''' <summary>
    ''' CInt rounds half to even, so "2.5" gives 2 and "3.5" gives 4. Non-numeric text and missing
    ''' values both give index 0.
    ''' </summary>
    Public Shared Function ToListIndex(ByVal Value As Object) As Integer
        If IsNull(Value) Or Not IsNumeric(Value) Then
            Return 0
        End If
        Return CInt(Value)
    End Function

    ''' <summary>
    ''' Math.Round rounds half to even by default, so 2.5 gives "2". The digits are formatted in the
    ''' current culture.
    ''' </summary>
    Public Shared Function ToNumericString(ByVal Value As Object) As String
        If IsNull(Value) Or Not IsNumeric(Value) Then
            Return ""
        End If
        Return Math.Round(CDbl(Value), 0).ToString
    End Function

    Public Shared Function ToNumericString(ByVal Value As Object, ByVal Digits As Integer) As String
        If IsNull(Value) Or Not IsNumeric(Value) Then
            Return ""
        End If
        Return Math.Round(CDbl(Value), Digits).ToString
    End Function

    ''' <summary>
    ''' Unlike the other overloads, this one does not round. A numeric value keeps its own ToString
    ''' text, so the string "1.500" comes back unchanged.
    ''' </summary>
    Public Shared Function ToNumericString(ByVal Value As Object, ByVal NullString As String) As String
        If IsNull(Value) Or Not IsNumeric(Value) Then
            Return NullString
        End If
        Return Value.ToString
    End Function
    Public Shared Function ToNumericString(ByVal Value As Object, ByVal Digits As Integer, ByVal NullString As String) As String
        If IsNull(Value) Or Not IsNumeric(Value) Then
            Return NullString
        End If
        Return Math.Round(CDbl(Value), Digits).ToString
    End Function

    ''' <summary>
    ''' Example: 12.345 with Digits 1 and Unit "m" gives "12.3 m", using the culture's decimal
    ''' separator. A missing value gives NullString without a unit.
    ''' </summary>
    Public Shared Function ToNumericString(ByVal Value As Object, ByVal Digits As Integer, ByVal NullString As String, ByVal Unit As String) As String
        If IsNull(Value) Or Not IsNumeric(Value) Then
            Return NullString
        End If
        Return Math.Round(CDbl(Value), Digits).ToString + " " + Unit
    End Function

    ''' <summary>
    ''' CLng turns values such as 1.5E+3 into "1500", so no exponent appears. Fractions are rounded
    ''' half to even, so 2.5 gives "2".
    ''' </summary>
    Public Shared Function ToNonExponentialString(ByVal Value As Object) As String
        If IsNull(Value) Or Not IsNumeric(Value) Then
            Return ""
        End If
        Return CLng(Value).ToString
    End Function

    Public Shared Function ToNumericInt(ByVal Value As Object) As Integer
        If IsNull(Value) Or Not IsNumeric(Value) Then
            Return 0
        End If
        Return CInt(Value)
    End Function

    Public Shared Function ToNumericSng(ByVal Value As Object) As Single
        If IsNull(Value) Or Not IsNumeric(Value) Then
            Return 0
        End If
        Return CSng(Value)
    End Function

    Public Shared Function ToNumericDbl(ByVal Value As Object) As Double
        If IsNull(Value) Or Not IsNumeric(Value) Then
            Return 0
        End If
        Return CDbl(Value)
    End Function

    ''' <summary>
    ''' CLng rounds the value to a whole number. That whole number is then widened to Double for the
    ''' return value.
    ''' </summary>
    Public Shared Function ToNumericLng(ByVal Value As Object) As Double
        If IsNull(Value) Or Not IsNumeric(Value) Then
            Return 0
        End If
        Return CLng(Value)
    End Function

    Public Shared Function ToDateString(ByVal Value As Object) As String
        If IsNull(Value) Or Not IsDate(Value) Then
            Return ""
        End If
        Return CDate(Value).ToShortDateString
    End Function

    Public Shared Function ToTimeString(ByVal Value As Object) As String
        If IsNull(Value) Or Not IsDate(Value) Then
            Return ""
        End If
        Return Format.ToShortTimeString(CDate(Value))
    End Function

    ''' <summary>
    ''' The user's "sShortTime" registry value wins over the culture pattern, which is only the
    ''' fallback passed to GetValue. If the key itself is absent, GetValue yields Nothing and CStr
    ''' gives "", which DateTime.ToString treats as the general format.
    ''' </summary>
    Public Shared Function ToShortTimeString(ByVal Value As Date) As String
        Dim timeFormat As String = CStr(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Control Panel\International", "sShortTime", System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortTimePattern))
        Return Value.ToString(timeFormat)

    End Function

    ''' <summary>
    ''' Formatting as "HH:mm" and parsing the result back drops both the seconds and the original
    ''' day. A value of 14:35:50 on any day becomes 14:35 on the minimum date.
    ''' </summary>
    Public Shared Function ToEntrytime(ByVal Value As Object) As Nullable(Of Date)
        If IsNull(Value) Or Not IsDate(Value) Then
            Return New Date?
        Else
            Return New Date?(CDate(CDate(Value).ToString("HH:mm")))
        End If
    End Function

    Public Shared Function ToDateTimeString(ByVal Value As Object) As String
        If IsNull(Value) Or Not IsDate(Value) Then
            Return ""
        Else
            Return (CDate(Value)).ToString
        End If
    End Function

    ''' <summary>
    ''' Real Booleans pass through. Other values count as True only if their text is exactly "1" or
    ''' "True", so "true", -1 and "yes" all give False.
    ''' </summary>
    Public Shared Function ToBoolean(ByVal Value As Object) As Boolean
        If IsNull(Value) Then
            Return False
        End If
        If TypeOf Value Is Boolean Then
            Return CBool(Value)
        End If
        If Value.ToString = "1" OrElse Value.ToString = Boolean.TrueString Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' A plain string comparison. Because VB treats Nothing as equal to "", passing Nothing with an
    ''' empty TruePart returns True.
    ''' </summary>
    Public Shared Function ToBoolean(ByVal Value As String, ByVal TruePart As String) As Boolean
        If Value = TruePart Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Only a boxed Boolean True produces TruePart. The string "True" and the number 1 give "".
    ''' </summary>
    Public Shared Function ToBooleanString(ByVal Value As Object, ByVal TruePart As String) As String
        If IsNull(Value) Then
            Return ""
        End If
        If TypeOf Value Is Boolean Then
            If CBool(Value) Then
                Return TruePart
            End If
        End If
        Return ""
    End Function

    Public Shared Function ToBooleanString(ByVal Value As Object, ByVal TruePart As String, ByVal FalsePart As String) As String
        If IsNull(Value) Then
            Return FalsePart
        End If
        If TypeOf Value Is Boolean Then
            If CBool(Value) Then
                Return TruePart
            End If
        End If
        Return FalsePart
    End Function
    ''' <summary>
    ''' Convert.ToInt32 maps True to 1, unlike VB's CInt(True), which gives -1. Non-Boolean values
    ''' such as 1 or "True" give 0.
    ''' </summary>
    Public Shared Function ToBooleanInt(ByVal Value As Object) As Integer
        If IsNull(Value) Then
            Return 0
        End If
        If TypeOf Value Is Boolean Then
            Return Convert.ToInt32(CBool(Value))
        End If
        Return 0
    End Function

    Public Shared Function ToBooleanInt(ByVal Value As Object, ByVal TruePart As Integer, ByVal FalsePart As Integer) As Integer
        If IsNull(Value) Then
            Return FalsePart
        End If
        If TypeOf Value Is Boolean Then
            If CBool(Value) Then
                Return TruePart
            End If
        End If
        Return FalsePart
    End Function

    Public Shared Function ToNothing(ByVal Value As Object) As Object
        If IsNull(Value) Then
            Return Nothing
        End If
        Return Value
    End Function

    ''' <summary>
    ''' Formatting as a short date and parsing it back drops the time of day, leaving midnight of
    ''' the same day in the current culture.
    ''' </summary>
    Public Shared Function ToNothingOrDate(ByVal Value As Object) As Object
        If IsNull(Value) Or Not IsDate(Value) Then
            Return Nothing
        End If
        Return CDate(CDate(Value).ToShortDateString)
    End Function

    ''' <summary>
    ''' Round-trips through the user's short-time text, so any parts that format omits, such as
    ''' seconds, are lost, and the parsed result carries no date of its own.
    ''' </summary>
    Public Shared Function ToNothingOrTime(ByVal Value As Object) As Object
        If IsNull(Value) Or Not IsDate(Value) Then
            Return Nothing
        End If
        Return CDate(Format.ToShortTimeString(CDate(Value)))
    End Function

    Public Shared Function ToNothingOrInteger(ByVal Value As Object) As Object
        If IsNull(Value) Or Not IsNumeric(Value) Then
            Return Nothing
        End If
        Return CInt(Value)
    End Function

    Public Shared Function ToNothingOrSingle(ByVal Value As Object) As Object
        If IsNull(Value) Or Not IsNumeric(Value) Then
            Return Nothing
        End If
        Return CSng(Value)
    End Function

    Public Shared Function ToNothingOrDouble(ByVal Value As Object) As Object
        If IsNull(Value) Or Not IsNumeric(Value) Then
            Return Nothing
        End If
        Return CDbl(Value)
    End Function

    ''' <summary>
    ''' Empty strings also become DBNull, because IsNull treats them as missing.
    ''' </summary>
    Public Shared Function ToDBNull(ByVal Value As Object) As Object
        If IsNull(Value) Then
            Return DBNull.Value
        End If
        Return Value
    End Function

    Public Shared Function ToDBNullOrDate(ByVal Value As Object) As Object
        If IsNull(Value) Or Not IsDate(Value) Then
            Return DBNull.Value
        End If
        Return CDate(CDate(Value).ToShortDateString)
    End Function

    Public Shared Function ToDBNullOrTime(ByVal Value As Object) As Object
        If IsNull(Value) Or Not IsDate(Value) Then
            Return DBNull.Value
        End If
        Return CDate(Format.ToShortTimeString(CDate(Value)))
    End Function

    Public Shared Function ToDBNullOrInteger(ByVal Value As Object) As Object
        If IsNull(Value) Or Not IsNumeric(Value) Then
            Return DBNull.Value
        End If
        Return CInt(Value)
    End Function

    Public Shared Function ToDBNullOrSingle(ByVal Value As Object) As Object
        If IsNull(Value) Or Not IsNumeric(Value) Then
            Return DBNull.Value
        End If
        Return CSng(Value)
    End Function

    Public Shared Function ToDBNullOrDouble(ByVal Value As Object) As Object
        If IsNull(Value) Or Not IsNumeric(Value) Then
            Return DBNull.Value
        End If
        Return CDbl(Value)
    End Function

    ''' <summary>
    ''' Builds literal text in which missing or non-numeric values become the word NULL. With
    ''' ToPeriod set, the value is rounded to four places and given a period separator, so in a
    ''' comma culture 3.14159 becomes "3.1416". Without ToPeriod, the raw ToString is returned.
    ''' </summary>
    Public Shared Function ToNULLStringOrValue(ByVal Value As Object, ByVal ToPeriod As Boolean) As String
        If IsNull(Value) Or Not IsNumeric(Value) Then
            Return "NULL"
        End If
        If ToPeriod Then
            Return CommaToPeriod(Math.Round(CDbl(Value), 4))
        Else
            Return Value.ToString
        End If
    End Function

    ''' <summary>
    ''' Hours come from TotalHours, so intervals over a day are not wrapped. One day, 2 hours and 5
    ''' minutes gives "26:05". A zero span gives "" rather than "00:00".
    ''' </summary>
    Public Shared Function ToSurfaceInterval(ByVal TimeSp As TimeSpan) As String
        If TimeSp.Ticks = 0 Then
            Return ""
        End If
        Return Math.Floor(TimeSp.TotalHours).ToString("00") + ":" + TimeSp.Minutes.ToString("00")
    End Function

    ''' <summary>
    ''' Comparing with Nothing tests for the default DateTime. Midnight on any other day still gives
    ''' "00:00".
    ''' </summary>
    Public Shared Function ToSurfaceInterval(ByVal d As DateTime) As String
        If d = Nothing Then
            Return ""
        End If
        Return d.Hour.ToString("00") + ":" + d.Minute.ToString("00")
    End Function

    ''' <summary>
    ''' If TryParse fails, the result is a zero span, which the TimeSpan overload turns back into
    ''' "". "2:30" gives 2 h 30 min, but an hour field above 23, such as "26:05", is not accepted in
    ''' this h:m form.
    ''' </summary>
    Public Shared Function ToSurfaceInterval(ByVal SurfInt As String) As TimeSpan
        Dim TS As TimeSpan
        If TimeSpan.TryParse(SurfInt, TS) Then
            Return TS
        End If
        Return New TimeSpan
    End Function

    Public Shared Function ToComma(ByVal Value As Object) As Double
        Return ToComma(Value, 0)
    End Function

    ''' <summary>
    ''' Both ',' and '.' are replaced with the culture's decimal separator, so "1,5" and "1.5" both
    ''' give 1.5. Text with a grouping separator, such as "1,234.5", ends up with two separators,
    ''' fails IsNumeric and returns ErrorValue.
    ''' </summary>
    Public Shared Function ToComma(ByVal Value As Object, ByVal ErrorValue As Double) As Double
        Dim nfi As Globalization.NumberFormatInfo = Globalization.NumberFormatInfo.CurrentInfo
        If IsNull(Value) Then
            Return ErrorValue
        Else
            Dim sValue As String
            sValue = Value.ToString.Replace(",", nfi.NumberDecimalSeparator)
            sValue = sValue.Replace(".", nfi.NumberDecimalSeparator)
            If IsNumeric(sValue) Then
                Return CDbl(sValue)
            Else
                Return ErrorValue
            End If
        End If
    End Function

    ''' <summary>
    ''' Same separator normalisation as ToComma, but with no numeric check, so any text is returned
    ''' with its separators swapped.
    ''' </summary>
    Public Shared Function ToCommaString(ByVal Value As Object) As String
        Dim nfi As Globalization.NumberFormatInfo = Globalization.NumberFormatInfo.CurrentInfo
        If IsNull(Value) Then
            Return ""
        Else
            Dim sValue As String
            sValue = Value.ToString.Replace(",", nfi.NumberDecimalSeparator)
            sValue = sValue.Replace(".", nfi.NumberDecimalSeparator)
            Return sValue
        End If
    End Function
    ''' <summary>
    ''' Moves from the culture separator to '.', the reverse of ToComma. In a culture whose
    ''' separator is already '.', the text is unchanged.
    ''' </summary>
    Public Shared Function CommaToPeriod(ByVal Value As Double) As String
        Dim nfi As Globalization.NumberFormatInfo = Globalization.NumberFormatInfo.CurrentInfo
        Return Value.ToString.Replace(nfi.NumberDecimalSeparator, ".")
    End Function
    Public Shared Function CommaToPeriod(ByVal Value As String) As String
        Dim nfi As Globalization.NumberFormatInfo = Globalization.NumberFormatInfo.CurrentInfo
        Return Value.Replace(nfi.NumberDecimalSeparator, ".")
    End Function

    ''' <summary>
    ''' Lowercases the text, then capitalises the first character and every character that follows a
    ''' space. "hELLO wORLD" gives "Hello World". Empty text makes Substring(0, 1) throw, and
    ''' Nothing makes ToLower throw, so both land in the Catch and return "".
    ''' </summary>
    Public Shared Function FormatText(ByVal TextStr As String) As String
        Dim i As Integer
        Try
            TextStr = TextStr.ToLower
            TextStr = TextStr.Substring(0, 1).ToUpper + TextStr.Substring(1)
            For i = 1 To TextStr.Length - 1
                If TextStr.Substring(i - 1, 1) = " " Then
                    TextStr = TextStr.Substring(0, i) + TextStr.Substring(i, 1).ToUpper + TextStr.Substring(i + 1)
                End If
            Next
            Return TextStr
        Catch
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Keeps the day of Divedate and replaces its time with the entry time, truncated to minutes. A
    ''' dive day at 09:00 with an entry time of 14:35:20 gives that day at 14:35. The user's
    ''' short-time text is only tried if the "HH:mm" text fails to parse. If there is no usable
    ''' entry time, Divedate is returned with its own time intact.
    ''' </summary>
    Public Shared Function CombineDateTime(ByVal Divedate As Date, ByVal Entrytime As Object) As Date
        If IsNull(Entrytime) OrElse Not IsDate(Entrytime) Then
            Return Divedate
        End If
        Dim ETime As TimeSpan
        If Not TimeSpan.TryParse(CDate(Entrytime).ToString("HH:mm"), ETime) Then
            If Not TimeSpan.TryParse(Format.ToShortTimeString(CDate(Entrytime)), ETime) Then
                Return Divedate
            End If
        End If
        Return Divedate.Date.Add(ETime)
    End Function
    ''' <summary>
    ''' ToNormalString yields a String, so this forwards to the String overload. Null dates
    ''' therefore reach the Now fallback there.
    ''' </summary>
    Public Shared Function CombineDateTime(ByVal Divedate As Object, ByVal Entrytime As Object) As Date
        Return CombineDateTime(ToNormalString(Divedate), Entrytime)
    End Function
    ''' <summary>
    ''' An unparseable date falls back to today. If the entry time is also unusable, the result is
    ''' Now, including the current time of day, because the Date overload returns Divedate unchanged
    ''' in that case.
    ''' </summary>
    Public Shared Function CombineDateTime(ByVal Divedate As String, ByVal Entrytime As Object) As Date
        Dim DDate As Date
        If Not Date.TryParse(Divedate, DDate) Then
            Return CombineDateTime(Now, Entrytime)
        End If
        Return CombineDateTime(DDate, Entrytime)
    End Function

    ''' <summary>
    ''' The unit is appended only when there is a value, so an empty reading stays "" instead of
    ''' becoming just the unit.
    ''' </summary>
    Public Shared Function CombineStrings(ByVal s1 As String, ByVal sUnit As String) As String
        Dim str As String = s1
        If Not String.IsNullOrEmpty(s1) Then
            str += sUnit
        End If
        Return str
    End Function
    Public Shared Function CombineStrings(ByVal s1 As String, ByVal sep1 As String, ByVal s2 As String) As String
        Return CombineStrings(s1, sep1, s2, "")
    End Function
    ''' <summary>
    ''' Both separators are added only when both parts are non-empty, and s2 is always appended.
    ''' ("A", ", ", "B", ";") gives "A, B;", while ("", ", ", "B", ";") gives "B".
    ''' </summary>
    Public Shared Function CombineStrings(ByVal s1 As String, ByVal sep1 As String, ByVal s2 As String, ByVal sep2 As String) As String
        Dim str As String = s1
        If Not String.IsNullOrEmpty(s1) AndAlso Not String.IsNullOrEmpty(s2) Then
            str += sep1
        End If
        str += s2
        If Not String.IsNullOrEmpty(s1) AndAlso Not String.IsNullOrEmpty(s2) Then
            str += sep2
        End If
        Return str
    End Function

    ''' <summary>
    ''' The sign is inverted: a negative span gives "GMT+" and a positive one "GMT-", so -2 h gives
    ''' "GMT+02:00". Only the Hours and Minutes components are printed, so whole days are dropped.
    ''' </summary>
    Public Shared Function ToTimeZoneString(ByVal TimeSp As TimeSpan) As String
        Dim str As String
        If TimeSp.Ticks = 0 Then
            str = "GMT"
        Else
            str = "GMT"
            If TimeSp.Ticks < 0 Then
                'Lat-Timezone is negative
                TimeSp = TimeSp.Negate()
                str = String.Concat(str, "+", TimeSp.Hours.ToString("00"), ":", TimeSp.Minutes.ToString("00"))
            ElseIf TimeSp.Ticks > 0 Then
                str = String.Concat(str, "-", TimeSp.Hours.ToString("00"), ":", TimeSp.Minutes.ToString("00"))
            End If
        End If
        Return str
    End Function

    ''' <summary>
    ''' Text such as "GMT+02:00" has its leading G, M, T and '+' characters trimmed, leaving
    ''' "02:00". That is parsed and negated, so the TimeSpan overload prints "GMT+02:00" again.
    ''' "GMT-01:30" keeps its '-' after trimming and round-trips the same way. A number with a
    ''' magnitude above 15 is read as seconds, anything else as hours. Both 7200 and 2 therefore
    ''' give "GMT+02:00".
    ''' </summary>
    Public Shared Function ToTimeZoneString(ByVal Value As Object) As String
        If IsNull(Value) Then
            Return ""
        ElseIf Value.ToString = "GMT" Then
            Return Value.ToString
        ElseIf Value.ToString.StartsWith("GMT") Then
            Dim Str As String
            Str = Value.ToString.TrimStart("GMT+".ToCharArray)
            Try
                Str = ToTimeZoneString(TimeSpan.Parse(Str).Negate)
            Catch ex As Exception
                Str = ""
            End Try
            Return Str
        ElseIf IsNumeric(Value) Then
            Dim Dbl As Double
            Try
                Dbl = CDbl(Value)
                If Math.Abs(Dbl) > 15 Then
                    Return ToTimeZoneString(TimeSpan.FromSeconds(Dbl).Negate)
                Else
                    Return ToTimeZoneString(TimeSpan.FromHours(Dbl).Negate)
                End If
            Catch ex As Exception
                Return ""
            End Try
        Else
            Return ""
        End If

    End Function
    ''' <summary>
    ''' The inverse of the numeric path above, with no negation. "GMT+02:00" gives 7200.0 seconds,
    ''' "GMT-01:30" gives -5400.0, and plain "GMT" gives the Integer 0. Any text not starting with
    ''' "GMT", including plain numbers and missing values, gives DBNull.
    ''' </summary>
    Public Shared Function ToDBNullOrTimeZone(ByVal Value As Object) As Object
        Dim Tzone As String = ToNormalString(Value)
        If Tzone = "GMT" Then
            Return 0
        ElseIf Tzone.StartsWith("GMT") Then
            Tzone = Tzone.TrimStart("GMT+".ToCharArray)
            Try
                Return System.TimeSpan.Parse(Tzone).TotalSeconds()
            Catch ex As Exception
                Return DBNull.Value
            End Try
        Else
            Return DBNull.Value
        End If
    End Function
    Public Shared Function ToDateOrNow(ByVal Value As Object) As Date
        If IsNull(Value) Or Not IsDate(Value) Then
            Return Now
        Else
            Return CDate(Value)
        End If
    End Function

    Public Shared Function ToDateOrUtcNow(ByVal Value As Object) As Date
        If IsNull(Value) Or Not IsDate(Value) Then
            Return Date.UtcNow
        Else
            Return CDate(Value)
        End If
    End Function
    ''' <summary>
    ''' Falls back to the default Date, which is midnight on the minimum date.
    ''' </summary>
    Public Shared Function ToDateOrEmptyDate(ByVal Value As Object) As Date
        If IsNull(Value) Or Not IsDate(Value) Then
            Return New Date
        Else
            Return CDate(Value)
        End If
    End Function

    ''' <summary>
    ''' Empty strings are replaced by DefaultValue too, following IsNull.
    ''' </summary>
    Public Shared Function ToValueOrDefault(ByVal Value As Object, ByVal DefaultValue As Object) As Object
        If IsNull(Value) Then
            Return DefaultValue
        End If

        Return Value
    End Function

    ''' <summary>
    ''' The unit goes in front of the last colon, so "Depth:" with "m" gives "Depth [m]:", and
    ''' "Depth" gives "Depth [m]". An empty or Nothing unit leaves the label unchanged.
    ''' </summary>
    Public Shared Function AddUnitString(ByVal Label As String, ByVal UnitString As String) As String
        If UnitString = "" Then
            Return Label
        Else
            If Label.Contains(":") Then
                Return Label.Insert(Label.LastIndexOf(":"), " [" + UnitString + "]")
            Else
                Return Label + " [" + UnitString + "]"
            End If
        End If
    End Function
End Class
End Namespace
