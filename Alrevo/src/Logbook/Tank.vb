Namespace Logbook
''' <summary>
''' One gas supply of a dive: its mix, cylinder and pressures. Divetime and DepthAvg are filled by
''' the SAC calculation for the part of the dive breathed from this tank.
''' </summary>
Public Class Tank

    Public Sub New(ByVal pID As Integer, ByVal pName As String, ByVal pO2 As Single, ByVal pHe As Single)
        ID = pID
        Name = pName
        O2 = pO2
        He = pHe
    End Sub

    Public Property ID As Integer
    Public Property Name As String
    Public Property O2 As Single
    Public Property He As Single
    Public Property Tanksize As Nullable(Of Double)
    Public Property DblTank As Boolean
    Public Property Tanktype As Nullable(Of Integer)
    Public Property Rebreather As Boolean
    Public Property PresS As Nullable(Of Double)
    Public Property PresE As Nullable(Of Double)
    Public Property PresW As Nullable(Of Double)
    Public Property MinPPO2 As Nullable(Of Double)
    Public Property MaxPPO2 As Nullable(Of Double)
    Public Property Divetime As Double
    Public Property DepthAvg As Double
    Public Property SAC As Double

    ''' <summary>
    ''' The gas volume of the cylinder: a twin set holds twice the size of one cylinder.
    ''' </summary>
    Public Shared Function GetTanksize(ByVal Tanksize As Object, ByVal DblTank As Object) As Single
        If Converter.Format.ToBoolean(DblTank) Then Return Converter.Format.ToNumericSng(Tanksize) * 2
        Return Converter.Format.ToNumericSng(Tanksize)
    End Function

    ''' <summary>
    ''' The SortOrd that follows the dive's rows in the Tank table, 1 for a dive without any.
    ''' </summary>
    Public Shared Function GetNextSortOrd(ByVal DiveID As Integer) As Integer
        Return Converter.Format.ToNumericInt(Common.LogDB.SQLScalar("SELECT Max(SortOrd) FROM Tank WHERE LogID = ?", DiveID)) + 1
    End Function

End Class
End Namespace
