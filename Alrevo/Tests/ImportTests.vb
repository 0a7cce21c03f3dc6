Imports System.IO
Imports Alrevo.Import
Imports Xunit

Public Class ImportTests

    ''' <summary>
    ''' Entrytime equals Divedate. The depth of 18.5 is read back from the table row in the
    ''' AddDiveToTable test.
    ''' </summary>
    Private Shared Function NewDive(ByVal Number As Integer, ByVal Divedate As Date) As Logbook.Dive
        Dim Dive As New Logbook.Dive
        Dive.Number = Number
        Dive.Divedate = Divedate
        Dive.Entrytime = Divedate
        Dive.Depth = 18.5
        Return Dive
    End Function

    ''' <summary>
    ''' The import format that the tests play: it reads locations as an importer does.
    ''' </summary>
    Private Class LocationImport
        Inherits ImportBase

        ''' <summary>
        ''' These empty overrides let the class be created. Only ReadLocation is used.
        ''' </summary>
        Public Overrides Sub CreatePreview()
        End Sub

        Public Overrides Sub Import()
        End Sub

        ''' <summary>
        ''' Passes a new dive through AssignLocation, so the test can see how a location text is
        ''' spread over the dive's fields.
        ''' </summary>
        Public Function ReadLocation(ByVal Location As String) As Logbook.Dive
            Dim Dive As New Logbook.Dive
            AssignLocation(Dive, Location)
            Return Dive
        End Function
    End Class

    <Fact>
    Public Sub ImportSplitsLocationsAndNumbersAfterTheLastDive()
        Dim Import As New LocationImport
        Import.SplitLocation = True
        ' With SplitLocation set, the comma-separated parts fill Country, City and Place in that
        ' order.
        Dim Dive As Logbook.Dive = Import.ReadLocation("Egypt, Hurghada, Careless Reef")
        Assert.Equal({"Egypt", "Hurghada", "Careless Reef"}, {Dive.Country, Dive.City, Dive.Place})

        Dim Table As New DataTable
        Table.Columns.Add("Number", GetType(Integer))
        Table.Rows.Add(7)
        Table.Rows.Add(DBNull.Value)
        Import.DiveTable = Table
        ' The result is 0 because the last row's Number is DBNull, even though an earlier row
        ' holds 7. Only the last row counts, not the largest number.
        Assert.Equal(0, Import.LastDiveNumber)
    End Sub

    <Fact>
    Public Sub GetLastDiveNumberReadsTheLastRow()
        Dim Table As New DataTable
        Table.Columns.Add("Number", GetType(Integer))
        ' Both Nothing and a table without rows give 0. Otherwise the last row's Number is used,
        ' here 12.
        Assert.Equal(0, ImportBase.GetLastDiveNumber(Nothing))
        Assert.Equal(0, ImportBase.GetLastDiveNumber(Table))
        Table.Rows.Add(7)
        Table.Rows.Add(12)
        Assert.Equal(12, ImportBase.GetLastDiveNumber(Table))
    End Sub

    <Fact>
    Public Sub GetTankIDKeepsOneGasOnTheDiveAndListsFurtherGases()
        Dim Dive As New Logbook.Dive
        ' The first gas on a dive goes onto the dive itself (O2 21, SupplyType 0) with ID 0.
        ' Asking again for that mix returns 0 and adds nothing to TankList.
        Assert.Equal(0, ImportBase.GetTankID(Dive, 21, 0))
        Assert.Equal(21.0, Dive.O2)
        Assert.Equal(0, Dive.SupplyType)
        Assert.Equal(0, ImportBase.GetTankID(Dive, 21, 0))
        Assert.Empty(Dive.TankList)

        ' Each further mix gets the next ID in order of first appearance, and a known mix returns
        ' its old ID. TankList holds ID n at index n-1: ID 2 is TankList(1) with He 45, and ID 3
        ' is TankList(2).
        Assert.Equal(1, ImportBase.GetTankID(Dive, 32, 0))
        Assert.Equal(2, ImportBase.GetTankID(Dive, 18, 45))
        Assert.Equal(1, ImportBase.GetTankID(Dive, 32, 0))
        ' The same mix breathed from a rebreather is another supply.
        Assert.Equal(3, ImportBase.GetTankID(Dive, 21, 0, True))
        Assert.True(Dive.TankList(2).Rebreather)
        Assert.Equal({32.0F, 18.0F, 21.0F}, Dive.TankList.Select(Function(t) t.O2))
        Assert.Equal(45.0F, Dive.TankList(1).He)
    End Sub

    <Fact>
    Public Sub AddDiveToTableNumbersAndStampsTheNewRow()
        Dim Table As New DataTable("Logbook")
        Table.Columns.Add("ID", GetType(Integer))
        Table.PrimaryKey = {Table.Columns("ID")}
        Table.Columns.Add("Number", GetType(Integer))
        Table.Columns.Add("Divedate", GetType(Date))
        Table.Columns.Add("Depth", GetType(Double))
        Table.Columns.Add("Buddy", GetType(String))
        Table.Columns.Add("UUID", GetType(Guid))
        Table.Columns.Add("Updated", GetType(Date))
        ' NextID is shared state. AddDiveToTable takes the row ID from it and raises it by one, so
        ' 41 becomes 42.
        ImportBase.NextID = 41

        ' The return value is the dive number, 3, not the row ID.
        Assert.Equal(3, ImportBase.AddDiveToTable(NewDive(3, New Date(2024, 5, 1)), Table))
        Dim Row As DataRow = Table.Rows(0)
        Assert.Equal(41, Row("ID"))
        Assert.Equal(42L, ImportBase.NextID)
        Assert.Equal(New Date(2024, 5, 1), Row("Divedate"))
        Assert.Equal(18.5, Row("Depth"))
        ' A field never set on the dive comes out as DBNull, and UUID gets a fresh non-empty Guid.
        Assert.Equal(DBNull.Value, Row("Buddy"))
        Assert.NotEqual(Guid.Empty, Row("UUID"))
    End Sub

    <Fact>
    Public Sub DiveWithSeveralGasesGoesIntoASQLiteLogbook()
        Dim LogFile As String = Path.GetTempFileName
        ' Common.LogDB is shared state. Tank.GetNextSortOrd below reads from it, and the UpdateDB
        ' test replaces it.
        Common.LogDB = New DBConn(DBConn.DBTypes.SQLiteDB)
        With Common.LogDB
            .DBFile = LogFile
            .NewDB()
            Assert.True(.OpenDB())
            Assert.True(.IsOpen)
            .SQLQuery("CREATE TABLE Logbook (ID INTEGER PRIMARY KEY, Number INTEGER, Divedate TEXT, Entrytime TEXT, Depth REAL, O2 REAL, UUID TEXT, Updated TEXT)")
            .SQLQuery("CREATE TABLE Tank (ID INTEGER PRIMARY KEY, LogID INTEGER, TankID INTEGER, SortOrd INTEGER, Tanktype INTEGER, Tanksize REAL, PresS REAL, PresE REAL, PresW REAL, O2 REAL, He REAL, MinPPO2 REAL, MaxPPO2 REAL, SupplyType INTEGER, UUID TEXT, Updated TEXT)")
            Assert.True(.TableExists("Tank"))
            Assert.True(.ColumnExists("SortOrd", "Tank"))
            Assert.False(.ColumnExists("SortOrd", "Logbook"))
            ' On an empty table the next ID is 1.
            Assert.Equal(1L, .GetNextID("Logbook"))
            ' These rows only check IDExists and are deleted again, so the dive below goes into an
            ' empty Logbook.
            .SQLQuery("INSERT INTO Logbook (ID, Number) VALUES (1, 1), (2, 2)")
            Assert.True(.IDExists("Logbook", 2))
            .SQLQuery("DELETE FROM Logbook")

            Dim Table As New DataTable("Logbook")
            ' The connection string is made by putting "Data Source=" before the file path.
            ' AddWithKey brings the primary key into the DataTable.
            Dim Adapter As New System.Data.SQLite.SQLiteDataAdapter("SELECT * FROM Logbook", LogFile.Insert(0, "Data Source="))
            Adapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
            Adapter.Fill(Table)
            ImportBase.NextID = .GetNextID("Logbook")
            Dim Dive As Logbook.Dive = NewDive(1, New Date(2024, 5, 2, 9, 5, 0))
            ' The 21% mix stays on the dive. The 50% and 100% mixes become TankList(0) and
            ' TankList(1), so the tank size of 11.1 belongs to the 50% tank.
            ImportBase.GetTankID(Dive, 21, 0)
            ImportBase.GetTankID(Dive, 50, 0)
            ImportBase.GetTankID(Dive, 100, 0)
            Dive.TankList(0).Tanksize = 11.1
            Assert.Equal(1, ImportBase.AddDiveToSQLiteTable(Dive, Table))

            Dim Row As DataRow = Table.Rows(0)
            ' The date is stored as year-month-day text and the entry time as hours:minutes text.
            Assert.Equal("2024-05-02", Row("Divedate"))
            Assert.Equal("09:05", Row("Entrytime"))
            Assert.Equal(21.0, Row("O2"))
            ' Only the two listed tanks become Tank rows, with SortOrd 1 and 2. The dive's own 21%
            ' gas is kept in the Logbook row's O2.
            Assert.Equal(2L, .SQLScalar("SELECT Count(*) FROM Tank WHERE LogID = 1"))
            Assert.Equal(50.0, .SQLScalar("SELECT O2 FROM Tank WHERE SortOrd = 1"))
            Assert.Equal(11.1, .SQLScalar("SELECT Tanksize FROM Tank WHERE SortOrd = 1"))
            Assert.Equal(100.0, .SQLScalar("SELECT O2 FROM Tank WHERE SortOrd = 2"))
            ' After sort orders 1 and 2, the next one for LogID 1 is 3. A log with no tanks starts
            ' at 1.
            Assert.Equal(3, Logbook.Tank.GetNextSortOrd(1))
            Assert.Equal(1, Logbook.Tank.GetNextSortOrd(2))
            ' A query that fails returns -1 instead of throwing.
            Assert.Equal(-1, .SQLScalar("SELECT Nothing FROM Nowhere"))
            .CloseDB()
            Assert.False(.IsOpen)
        End With
    End Sub

    <Fact>
    Public Sub UpdateDBBringsAnOlderLogbookUpToTheLeastVersion()
        Common.LogDB = New DBConn(DBConn.DBTypes.SQLiteDB)
        Common.LogDB.DBFile = Path.GetTempFileName
        Common.LogDB.OpenDB()
        Common.LogDB.SQLQuery("CREATE TABLE DBInfo (DBVersion TEXT, UUID TEXT)")
        Common.LogDB.SQLQuery("INSERT INTO DBInfo VALUES ('4.0.0.5', 'x')")
        ' UpdateDB returns True, creates the Tank table and sets DBVersion to Common.MinDBVersion.
        Assert.True(Tools.Database.UpdateDB())
        Assert.True(Common.LogDB.TableExists("Tank"))
        Assert.Equal(Common.MinDBVersion, New Version(CStr(Common.LogDB.SQLScalar("SELECT DBVersion FROM DBInfo"))))
        Common.LogDB.CloseDB()
    End Sub

End Class
