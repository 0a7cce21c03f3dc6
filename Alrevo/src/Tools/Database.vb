Namespace Tools

Public Class Database

    ''' <summary>
    ''' Brings the open logbook up to Common.MinDBVersion: it gets the Tank table that the import
    ''' writes each further gas of a dive into, then the new version number. True when it succeeded.
    ''' </summary>
    Public Shared Function UpdateDB() As Boolean
        ' The statement's row count says nothing about a CREATE, so the table itself is checked.
        If Not LogDB.TableExists("Tank") Then LogDB.SQLQuery("CREATE TABLE Tank (ID INTEGER PRIMARY KEY, LogID INTEGER, TankID INTEGER, SortOrd INTEGER, Tanktype INTEGER, Tanksize DOUBLE, PresS DOUBLE, PresE DOUBLE, PresW DOUBLE, O2 DOUBLE, He DOUBLE, MinPPO2 DOUBLE, MaxPPO2 DOUBLE, SupplyType INTEGER, UUID UNIQUEIDENTIFIER, Updated DATETIME)")
        If Not LogDB.TableExists("Tank") Then Return False
        ' SQLScalar takes the version as a parameter and gives -1 when the statement fails.
        Return ToNumericInt(LogDB.SQLScalar("UPDATE DBInfo SET DBVersion = ?", Common.MinDBVersion.ToString)) <> -1
    End Function

End Class

End Namespace
