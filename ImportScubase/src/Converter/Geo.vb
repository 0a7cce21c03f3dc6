Namespace Converter

    Public Class Geo

        Public Enum eCoordinateType
            Latitude
            Longitude
        End Enum

        ''' <summary>
        ''' A coordinate in decimal degrees as the logbook writes it: hemisphere letter, whole
        ''' degrees, then decimal minutes. 47.5 as a latitude gives "N 47° 30.000'", -8.25 as a
        ''' longitude gives "W 8° 15.000'".
        ''' </summary>
        Public Shared Function DoubleToWGS84(ByVal Value As Object, ByVal CoordinateType As eCoordinateType) As String
            Dim Degrees As Double = CDbl(Value)
            Dim Hemisphere As String
            If CoordinateType = eCoordinateType.Latitude Then
                Hemisphere = If(Degrees < 0, "S", "N")
            Else
                Hemisphere = If(Degrees < 0, "W", "E")
            End If
            ' Rounded as whole minutes first, so that 59.9999 minutes carry into the next degree.
            Dim Minutes As Double = Math.Round(Math.Abs(Degrees) * 60, 3)
            Dim WholeDegrees As Double = Math.Floor(Minutes / 60)
            Minutes -= WholeDegrees * 60
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "{0} {1}° {2:0.000}'", Hemisphere, WholeDegrees, Minutes)
        End Function

    End Class

End Namespace
