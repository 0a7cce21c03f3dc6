Namespace Tools

Public Class Database

    ''' <summary>
    ''' Brings the open logbook up to Common.MinDBVersion: it gets the Tank table that the import
    ''' writes each further gas of a dive into, then the new version number. True when it succeeded.
    ''' </summary>
    Public Shared Function UpdateDB() As Boolean
        If Not LogDB.TableExists("Tank") Then
            If LogDB.SQLQuery("CREATE TABLE Tank (ID INTEGER PRIMARY KEY, LogID INTEGER, TankID INTEGER, SortOrd INTEGER, Tanktype INTEGER, Tanksize DOUBLE, PresS DOUBLE, PresE DOUBLE, PresW DOUBLE, O2 DOUBLE, He DOUBLE, MinPPO2 DOUBLE, MaxPPO2 DOUBLE, SupplyType INTEGER, UUID UNIQUEIDENTIFIER, Updated DATETIME)") = -1 Then Return False
        End If
        ' SQLScalar takes the version as a parameter and gives -1 when the statement fails.
        Return ToNumericInt(LogDB.SQLScalar("UPDATE DBInfo SET DBVersion = ?", Common.MinDBVersion.ToString)) <> -1
    End Function

End Class

End Namespace
