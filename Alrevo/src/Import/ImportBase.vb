Namespace Import

Public MustInherit Class ImportBase

    Implements Alrevo.Import.IImport

    Public MustOverride Sub CreatePreview() Implements Alrevo.Import.IImport.CreatePreview


    Public MustOverride Sub Import() Implements Alrevo.Import.IImport.Import

    ''' <summary>
    ''' Name and ID pair for a logbook found in an import source. ToString returns only the name, so
    ''' anything that renders the object as text shows the logbook name. The parameterless
    ''' constructor gives an empty name and ID -1.
    ''' </summary>
    Public Class ImportLogbook

        Private m_LogbookName As String
        Private m_ID As Integer

        Public Property LogbookName As String
            Get
                Return m_LogbookName
            End Get
            Set(value As String)
                m_LogbookName = value
            End Set
        End Property
        Public Property ID As Integer
            Get
                Return m_ID
            End Get
            Set(value As Integer)
                m_ID = value
            End Set
        End Property

        Public Sub New()
            With Me
                .m_LogbookName = ""
                .m_ID = -1
            End With
        End Sub

        Public Sub New(ByVal pLogbookName As String, ByVal pID As Integer)
            With Me
                .m_LogbookName = pLogbookName
                .m_ID = pID
            End With
        End Sub

        Public Overrides Function ToString() As String
            Return m_LogbookName
        End Function

    End Class

    ''' <summary>
    ''' Chooses which single location field AssignLocation fills when the location string is not
    ''' split into several parts.
    ''' </summary>
    Public Enum eLocationAssignment
        LocationToCountry
        LocationToCity
        LocationToPlace
    End Enum

    Protected m_ImportFile As String
    Protected m_ImportFiles As String()

    Protected m_DBPassword As String

    Protected m_ImportAll As Boolean

    Protected m_AddToList As Boolean
    Protected m_AddToTable As Boolean
    Protected m_UpdateDives As Boolean
    Protected m_UpdateIDs As New List(Of Integer)
    ''' <summary>
    ''' Setting the DiveTable property recomputes m_LastDiveNumber, but assigning this field
    ''' directly does not.
    ''' </summary>
    Protected m_DiveTable As DataTable
    ''' <summary>
    ''' Holds the Number of the table's last row, or 0 when there is no table or it is empty. It is
    ''' refreshed by SetLastDiveNumber.
    ''' </summary>
    Protected m_LastDiveNumber As Integer

    Protected m_PreviewListSel As New ArrayList
    Protected m_PreviewList As New ArrayList

    Protected m_LogbookList As New List(Of ImportLogbook)

    Protected m_DiveList As New List(Of Alrevo.Logbook.Dive)

    Protected m_KeepDiveNumbers As Boolean
    Protected m_SplitLocation As Boolean
    Protected m_SplitSeperator As String
    Protected m_LocationAssignment As eLocationAssignment
    Protected m_ImperialUnits As Boolean
    Protected m_DefaultPath As String

    ''' <summary>
    ''' Shared by all importer instances. AddDiveToTable and AddDiveToSQLiteTable use it as the
    ''' primary-key value of each new row and increment it only after a new row is actually
    ''' appended. As a Long field it starts at 0 until it is assigned.
    ''' </summary>
    Public Shared NextID As Long

    ''' <summary>
    ''' Defaults: adding to the list and to the table is on, location splitting is off with ", " as
    ''' separator, unsplit locations go to Country, and imperial units are off. m_ImportFiles,
    ''' m_DiveTable and m_UpdateDives keep their type defaults.
    ''' </summary>
    Public Sub New()
        With Me
            .m_ImportFile = ""
            .m_DBPassword = ""
            .m_ImportAll = False
            .m_AddToList = True
            .m_AddToTable = True
            .m_LastDiveNumber = 0
            .m_KeepDiveNumbers = False
            .m_SplitLocation = False
            .m_SplitSeperator = ", "
            .m_LocationAssignment = eLocationAssignment.LocationToCountry
            .m_ImperialUnits = False
            .m_DefaultPath = ""
        End With
    End Sub

    ''' <summary>
    ''' The setter stores the path first and then calls FileOpened, so an overriding class can read
    ''' the file as soon as it is assigned.
    ''' </summary>
    Public Property ImportFile As String Implements IImport.ImportFile
        Get
            Return m_ImportFile
        End Get
        Set(ByVal value As String)
            m_ImportFile = value
            FileOpened()
        End Set
    End Property

    ''' <summary>
    ''' Calls the same FileOpened hook as ImportFile, so the hook cannot tell which of the two
    ''' properties changed.
    ''' </summary>
    Public Property ImportFiles As String() Implements IImport.ImportFiles
        Get
            Return m_ImportFiles
        End Get
        Set(value As String())
            m_ImportFiles = value
            FileOpened()
        End Set
    End Property

    Public Property DBPassword As String Implements IImport.DBPassword
        Get
            Return m_DBPassword
        End Get
        Set(value As String)
            m_DBPassword = value
        End Set
    End Property

    Public Property ImportAll As Boolean Implements Alrevo.Import.IImport.ImportAll
        Get
            Return m_ImportAll
        End Get
        Set(ByVal value As Boolean)
            m_ImportAll = value
        End Set
    End Property

    Public Property AddToList As Boolean Implements Alrevo.Import.IImport.AddToList
        Get
            Return m_AddToList
        End Get
        Set(ByVal value As Boolean)
            m_AddToList = value
        End Set
    End Property

    Public Property AddToTable As Boolean Implements Alrevo.Import.IImport.AddToTable
        Get
            Return m_AddToTable
        End Get
        Set(ByVal value As Boolean)
            m_AddToTable = value
        End Set
    End Property

    Public Property UpdateDives As Boolean Implements Alrevo.Import.IImport.UpdateDives
        Get
            Return m_UpdateDives
        End Get
        Set(ByVal value As Boolean)
            m_UpdateDives = value
        End Set
    End Property

    Public Property UpdateIDs As List(Of Integer) Implements Alrevo.Import.IImport.UpdateIDs
        Get
            Return m_UpdateIDs
        End Get
        Set(ByVal value As List(Of Integer))
            m_UpdateIDs = value
        End Set
    End Property

    ''' <summary>
    ''' The setter reruns SetLastDiveNumber, so LastDiveNumber reflects the new table at once. A
    ''' later LastDiveNumber assignment overrides that value until the table is set again.
    ''' </summary>
    Public Property DiveTable As DataTable Implements Alrevo.Import.IImport.DiveTable
        Get
            Return m_DiveTable
        End Get
        Set(ByVal value As DataTable)
            m_DiveTable = value
            SetLastDiveNumber()
        End Set
    End Property

    Public Property LastDiveNumber As Integer Implements Alrevo.Import.IImport.LastDiveNumber
        Get
            Return m_LastDiveNumber
        End Get
        Set(ByVal value As Integer)
            m_LastDiveNumber = value
        End Set
    End Property

    Public Property PreviewListSel As ArrayList Implements Alrevo.Import.IImport.PreviewListSel
        Get
            Return m_PreviewListSel
        End Get
        Set(ByVal value As ArrayList)
            m_PreviewListSel = value
        End Set
    End Property

    ''' <summary>
    ''' Only the reference is read-only; callers can still add to or clear the list's contents.
    ''' </summary>
    Public ReadOnly Property PreviewList As ArrayList Implements Alrevo.Import.IImport.PreviewList
        Get
            Return m_PreviewList
        End Get
    End Property

    Public ReadOnly Property LogbookList As List(Of ImportLogbook) Implements Alrevo.Import.IImport.LogbookList
        Get
            Return m_LogbookList
        End Get
    End Property

    Public ReadOnly Property DiveList As List(Of Logbook.Dive) Implements IImport.DiveList
        Get
            Return m_DiveList
        End Get
    End Property

    Public ReadOnly Property CountPreview As Integer Implements Alrevo.Import.IImport.CountPreview
        Get
            If IsNothing(m_PreviewList) Then Return 0
            Return m_PreviewList.Count
        End Get
    End Property

    Public ReadOnly Property CountDivelist As Integer Implements IImport.CountDivelist
        Get
            If IsNothing(m_DiveList) Then Return 0
            Return m_DiveList.Count
        End Get
    End Property

    Public ReadOnly Property DefaultPath As String Implements IImport.DefaultPath
        Get
            Return m_DefaultPath
        End Get
    End Property

    ''' <summary>
    ''' The interface form also clears the logbook list. Call the Boolean overload with False to
    ''' keep the detected logbooks while rebuilding the preview.
    ''' </summary>
    Public Sub ClearPreview() Implements Alrevo.Import.IImport.ClearPreview
        ClearPreview(True)
    End Sub

    Public Sub ClearPreview(ByVal ClearLogbookList As Boolean)
        m_PreviewList.Clear()
        m_PreviewListSel.Clear()
        If ClearLogbookList Then m_LogbookList.Clear()
    End Sub

    Public Sub ClearDives() Implements IImport.ClearDives
        m_DiveList.Clear()
    End Sub

    ''' <summary>
    ''' Unlike ClearPreview(), this leaves m_LogbookList intact.
    ''' </summary>
    Public Sub ClearAll() Implements IImport.ClearAll
        m_PreviewList.Clear()
        m_PreviewListSel.Clear()
        m_DiveList.Clear()
    End Sub

    Public Property KeepDiveNumbers As Boolean Implements IImport.KeepDiveNumbers
        Get
            Return m_KeepDiveNumbers
        End Get
        Set(value As Boolean)
            m_KeepDiveNumbers = value
        End Set
    End Property

    Public Property SplitLocation As Boolean Implements IImport.SplitLocation
        Get
            Return m_SplitLocation
        End Get
        Set(value As Boolean)
            m_SplitLocation = value
        End Set
    End Property

    ''' <summary>
    ''' Read only by AssignLocation when SplitLocation is True. An empty separator turns splitting
    ''' off there.
    ''' </summary>
    Public Property SplitSeperator As String Implements IImport.SplitSeperator
        Get
            Return m_SplitSeperator
        End Get
        Set(value As String)
            m_SplitSeperator = value
        End Set
    End Property

    Public Property LocationAssignment As eLocationAssignment
        Get
            Return m_LocationAssignment
        End Get
        Set(value As eLocationAssignment)
            m_LocationAssignment = value
        End Set
    End Property

    ''' <summary>
    ''' Fills Country, City and Place of TempDive from one location string. With splitting on and a
    ''' non-empty separator, parts map in order to Country, City and Place. For example, "Egypt,
    ''' Hurghada, Reef" sets all three, "Egypt, Hurghada" leaves Place untouched, and "A, B, C, D"
    ''' drops D. A single part, or splitting switched off, puts the whole string into the field
    ''' chosen by LocationAssignment. Fields that are not written keep their previous values.
    ''' </summary>
    Protected Sub AssignLocation(ByRef TempDive As Alrevo.Logbook.Dive, ByVal Location As String)
        If m_SplitLocation And m_SplitSeperator.Length > 0 Then
            Dim LocationArray() As String = SplitString(Location, m_SplitSeperator)
            If LocationArray.Length > 2 Then
                TempDive.Country = LocationArray(0)
                TempDive.City = LocationArray(1)
                TempDive.Place = LocationArray(2)
            ElseIf LocationArray.Length = 2 Then
                TempDive.Country = LocationArray(0)
                TempDive.City = LocationArray(1)
            Else
                ' SplitString returns the whole input as one element when the separator is absent,
                ' so a location without a separator lands here.
                If LocationArray.Length = 1 Then
                    Select Case m_LocationAssignment
                        Case eLocationAssignment.LocationToCountry
                            TempDive.Country = LocationArray(0)
                        Case eLocationAssignment.LocationToCity
                            TempDive.City = LocationArray(0)
                        Case eLocationAssignment.LocationToPlace
                            TempDive.Place = LocationArray(0)
                    End Select
                Else
                    Select Case m_LocationAssignment
                        Case eLocationAssignment.LocationToCountry
                            TempDive.Country = Location
                        Case eLocationAssignment.LocationToCity
                            TempDive.City = Location
                        Case eLocationAssignment.LocationToPlace
                            TempDive.Place = Location
                    End Select
                End If
            End If
        Else
            Select Case m_LocationAssignment
                Case eLocationAssignment.LocationToCountry
                    TempDive.Country = Location
                Case eLocationAssignment.LocationToCity
                    TempDive.City = Location
                Case eLocationAssignment.LocationToPlace
                    TempDive.Place = Location
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Returns the input as a one-element array when SepString does not occur. Otherwise it splits
    ''' on the whole separator string, not its single characters, and keeps empty parts: "a, , b"
    ''' split on ", " gives {"a", "", "b"}. Nothing input is treated as "" and gives {""}.
    ''' </summary>
    Protected Function SplitString(ByVal InputString As String, ByVal SepString As String) As String()
        Dim Index As Integer
        Dim OutputArray() As String
        If InputString Is Nothing Then InputString = ""
        Index = InputString.IndexOf(SepString)
        If Index > -1 Then
            OutputArray = InputString.Split({SepString}, StringSplitOptions.None)
        Else
            ReDim OutputArray(0)
            OutputArray(0) = InputString
        End If
        Return OutputArray
    End Function

    Property ImperialUnits As Boolean
        Get
            Return m_ImperialUnits
        End Get
        Set(value As Boolean)
            m_ImperialUnits = value
        End Set
    End Property

    ''' <summary>
    ''' Takes the Number of the last row in table order, not the highest number: rows numbered 5, 7,
    ''' 6 give 6. The cell is converted with Converter.Format.ToNumericInt. A missing or empty table
    ''' gives 0.
    ''' </summary>
    Protected Sub SetLastDiveNumber()
        If IsNothing(m_DiveTable) = False Then
            If m_DiveTable.Rows.Count > 0 Then
                m_LastDiveNumber = Converter.Format.ToNumericInt(m_DiveTable.Rows(m_DiveTable.Rows.Count - 1)("Number"))
            Else
                m_LastDiveNumber = 0
            End If
        Else
            m_LastDiveNumber = 0
        End If
    End Sub

    ''' <summary>
    ''' Recomputes from m_DiveTable before returning, which discards any value set through
    ''' LastDiveNumber.
    ''' </summary>
    Protected Function GetLastDiveNumber() As Integer
        SetLastDiveNumber()
        Return m_LastDiveNumber
    End Function

    ''' <summary>
    ''' Applies the same rule as SetLastDiveNumber to any table, without touching instance state.
    ''' </summary>
    Public Shared Function GetLastDiveNumber(ByVal DiveTable As DataTable) As Integer
        If IsNothing(DiveTable) = False Then
            If DiveTable.Rows.Count > 0 Then
                Return Converter.Format.ToNumericInt(DiveTable.Rows(DiveTable.Rows.Count - 1)("Number"))
            Else
                Return 0
            End If
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Empty hook called by the ImportFile and ImportFiles setters after they store the new value.
    ''' Overriding classes react to a newly assigned file here.
    ''' </summary>
    Protected Overridable Sub FileOpened()
    End Sub

    ''' <summary>
    ''' These overloads default UpdateRowID to -1, which always creates a new row, and Overwrite to
    ''' False.
    ''' </summary>
    Public Shared Function AddDiveToTable(ByVal NewDive As Alrevo.Logbook.Dive, ByRef DiveTable As DataTable) As Integer
        Return AddDiveToTable(NewDive, DiveTable, -1, False)
    End Function

    Public Shared Function AddDiveToTable(ByVal NewDive As Alrevo.Logbook.Dive, ByRef DiveTable As DataTable, ByVal UpdateRowID As Integer) As Integer
        Return AddDiveToTable(NewDive, DiveTable, UpdateRowID, False)
    End Function

    ''' <summary>
    ''' Copies NewDive into a row of DiveTable by matching each column name to a public property of
    ''' NewDive through reflection. UpdateRowID -1 creates a new row. Any other value updates the
    ''' row with that primary key, or falls back to a new row when none is found.
    ''' DataRowCollection.Find requires the table to have a primary key. The tanks are inserted into
    ''' the database before a new row is added to the table. Returns the row's Number.
    ''' </summary>
    Public Shared Function AddDiveToTable(ByVal NewDive As Alrevo.Logbook.Dive, ByRef DiveTable As DataTable, ByVal UpdateRowID As Integer, ByVal Overwrite As Boolean) As Integer
        Dim _column As DataColumn
        Dim _row As DataRow
        Dim _update As Boolean
        ' These columns are copied even when Overwrite is False and the row already holds a value.
        Dim DiveTypeFieldArray() As String = {"Divedate", "Entrytime", "Divetime", "Depth", "ProfileInt"}
        Dim DiveTypeFieldList As List(Of String) = New List(Of String)(DiveTypeFieldArray)
        If IsNothing(DiveTable) = True Then
            Return 0
        End If
        ' Key columns receive NextID on new rows and are never changed on updates.
        Dim PrimaryFields As List(Of DataColumn) = New List(Of DataColumn)(DiveTable.PrimaryKey)

        If UpdateRowID = -1 Then
            _row = DiveTable.NewRow
            _update = False
        Else
            _row = DiveTable.Rows.Find(UpdateRowID)
            _update = True
            If _row Is Nothing Then
                _row = DiveTable.NewRow
                _update = False
            End If
        End If

        For Each _column In DiveTable.Columns
            Dim newvalue As Object
            Try
                ' A column with no matching property makes GetProperty return Nothing, so GetValue
                ' throws and the Catch handles that column.
                newvalue = NewDive.GetType.GetProperty(_column.ColumnName).GetValue(NewDive, Nothing)
                If PrimaryFields.Contains(_column) Then
                    If Not _update Then
                        _row(_column.ColumnName) = NextID
                    End If
                Else
                    ' Without Overwrite, a column is written only if its current value is null or
                    ' it is one of DiveTypeFieldList. A stored non-null value in any other column
                    ' is kept, while Depth, for example, is always replaced.
                    If Overwrite = False Then
                        If Overwrite = False AndAlso Converter.Format.IsNull(_row(_column.ColumnName)) Then
                        ElseIf Not DiveTypeFieldList.Contains(_column.ColumnName) Then
                            Continue For
                        End If
                    End If
                    ' A Nothing property value is stored as DBNull.
                    If IsNothing(newvalue) Then
                        _row(_column.ColumnName) = System.DBNull.Value
                    Else
                        _row(_column.ColumnName) = newvalue
                    End If
                End If
            Catch ex As Exception
                ' On any failure, such as a missing property or a value the column rejects, the
                ' column becomes DBNull when overwriting or when it was already null. Otherwise
                ' the existing value stays.
                If Overwrite = True OrElse (Overwrite = False AndAlso Converter.Format.IsNull(_row(_column.ColumnName))) Then
                    _row(_column.ColumnName) = System.DBNull.Value
                End If
            End Try
        Next
        ' A fresh Guid is generated only when neither NewDive nor the existing row supplied a
        ' UUID.
        If _row("UUID") Is System.DBNull.Value Then
            _row("UUID") = System.Guid.NewGuid
        End If
        ' Stamped after the loop, so it replaces any Updated value copied from NewDive.
        _row("Updated") = Date.UtcNow
        If NewDive.TankList.Count > 0 Then
            ' Reads the row's ID column, which must exist and convert to Integer. Each tank in
            ' NewDive.TankList is then inserted with that ID.
            AddTankToTable(CInt(_row("ID")), NewDive.TankList)
        End If
        ' NextID advances only for rows that are actually appended, so updates do not use up keys.
        If _update = False Then
            DiveTable.Rows.Add(_row)
            NextID += 1
        End If
        Return Converter.Format.ToNumericInt(_row("Number"))
    End Function

    Public Shared Function AddDiveToSQLiteTable(ByVal NewDive As Logbook.Dive, ByRef DiveTable As DataTable) As Integer
        Return AddDiveToSQLiteTable(NewDive, DiveTable, -1, False)
    End Function

    Public Shared Function AddDiveToSQLiteTable(ByVal NewDive As Alrevo.Logbook.Dive, ByRef DiveTable As DataTable, ByVal UpdateRowID As Integer) As Integer
        Return AddDiveToSQLiteTable(NewDive, DiveTable, UpdateRowID, False)
    End Function

    ''' <summary>
    ''' Follows the same flow as AddDiveToTable, but stores dates, times, the update stamp and the
    ''' UUID as text. A Divedate of 9 March 2014 becomes "2014-03-09", an entry time of 14:37:52
    ''' becomes "14:37", and UUIDs become uppercase hyphenated text without braces. Values that
    ''' Date.Parse or the Guid constructor cannot read fall into the Catch and are handled as
    ''' described there.
    ''' </summary>
    Public Shared Function AddDiveToSQLiteTable(ByVal NewDive As Alrevo.Logbook.Dive, ByRef DiveTable As DataTable, ByVal UpdateRowID As Integer, ByVal Overwrite As Boolean) As Integer
        Dim _column As DataColumn
        Dim _row As DataRow
        Dim _update As Boolean
        Dim DiveTypeFieldArray() As String = {"Divedate", "Entrytime", "Divetime", "Depth", "ProfileInt"}
        Dim DiveTypeFieldList As List(Of String) = New List(Of String)(DiveTypeFieldArray)
        If IsNothing(DiveTable) = True Then
            Return 0
        End If
        Dim PrimaryFields As List(Of DataColumn) = New List(Of DataColumn)(DiveTable.PrimaryKey)

        If UpdateRowID = -1 Then
            _row = DiveTable.NewRow
            _update = False
        Else
            _row = DiveTable.Rows.Find(UpdateRowID)
            _update = True
            If _row Is Nothing Then
                _row = DiveTable.NewRow
                _update = False
            End If
        End If

        For Each _column In DiveTable.Columns
            Dim newvalue As Object
            Try
                newvalue = NewDive.GetType.GetProperty(_column.ColumnName).GetValue(NewDive, Nothing)
                If PrimaryFields.Contains(_column) Then
                    If Not _update Then
                        _row(_column.ColumnName) = NextID
                    End If
                Else
                    If Overwrite = False Then
                        If Overwrite = False AndAlso Converter.Format.IsNull(_row(_column.ColumnName)) Then
                        ElseIf Not DiveTypeFieldList.Contains(_column.ColumnName) Then
                            Continue For
                        End If
                    End If
                    If IsNothing(newvalue) Then
                        _row(_column.ColumnName) = System.DBNull.Value
                    Else
                        Select Case _column.ColumnName
                            Case "Divedate"
                                _row(_column.ColumnName) = Date.Parse(CStr(newvalue)).ToString("yyyy-MM-dd")
                            Case "Entrytime"
                                _row(_column.ColumnName) = Date.Parse(CStr(newvalue)).ToString("HH:mm")
                            Case "Updated"
                                _row(_column.ColumnName) = Date.Parse(CStr(newvalue)).ToString("yyyy-MM-ddTHH:mm:ss")
                            Case "UUID"
                                _row(_column.ColumnName) = New Guid(newvalue.ToString).ToString("D").ToUpper
                            Case Else
                                _row(_column.ColumnName) = newvalue
                        End Select
                    End If
                End If
            Catch ex As Exception
                If Overwrite = True OrElse (Overwrite = False AndAlso Converter.Format.IsNull(_row(_column.ColumnName))) Then
                    _row(_column.ColumnName) = System.DBNull.Value
                End If
            End Try
        Next
        ' The generated UUID uses the same uppercase "D" text form as the loop.
        If _row("UUID") Is System.DBNull.Value Then
            _row("UUID") = System.Guid.NewGuid.ToString("D").ToUpper
        End If
        ' Replaces the Updated text set in the loop with the current UTC time in the same format,
        ' for example "2014-03-09T14:37:52".
        _row("Updated") = Date.UtcNow.ToString("yyyy-MM-ddTHH:mm:ss")
        If NewDive.TankList.Count > 0 Then
            AddTankToTable(CInt(_row("ID")), NewDive.TankList)
        End If
        If _update = False Then
            DiveTable.Rows.Add(_row)
            NextID += 1
        End If
        Return Converter.Format.ToNumericInt(_row("Number"))
    End Function

    ''' <summary>
    ''' Inserts one tank for the dive straight into the Tank table through Common.LogDB. The row key
    ''' comes from GetNextID("Tank") and the position from Tank.GetNextSortOrd, while t.ID goes into
    ''' the TankID column. Values are spliced into the SQL text as the Converter helpers format
    ''' them, and only UUID and Updated are quoted. Updated uses UTC with a space separator rather
    ''' than the "T" used in AddDiveToSQLiteTable.
    ''' </summary>
    Public Shared Sub AddTankToTable(ByVal DiveID As Integer, ByVal t As Alrevo.Logbook.Tank)
        Dim TankID As Integer
        TankID = CInt(Common.LogDB.GetNextID("Tank"))
        Dim SortOrd As Integer = Alrevo.Logbook.Tank.GetNextSortOrd(DiveID)
        Dim _values() As Object = {TankID, DiveID, t.ID, SortOrd, Converter.Format.ToNULLStringOrValue(t.Tanktype, False), _
                                   Converter.Format.ToNULLStringOrValue(t.Tanksize, True), _
                                   Converter.Format.ToNULLStringOrValue(t.PresS, True), _
                                   Converter.Format.ToNULLStringOrValue(t.PresE, True), _
                                   Converter.Format.ToNULLStringOrValue(t.PresW, True), _
                                   Converter.Format.CommaToPeriod(t.O2), _
                                   Converter.Format.CommaToPeriod(t.He), _
                                   Converter.Format.ToNULLStringOrValue(t.MinPPO2, True), _
                                   Converter.Format.ToNULLStringOrValue(t.MaxPPO2, True), _
                                   Converter.Format.ToBooleanString(t.Rebreather, CStr(Logbook.SupplyType.Rebreather), CStr(Logbook.SupplyType.SingleTank)), _
                                   Guid.NewGuid, _
                                   Date.UtcNow.ToString("yyyy-MM-dd HH:mm:ss") _
                                  }
        Dim _cmd As String = String.Format("INSERT INTO Tank (ID, LogID, TankID, SortOrd, Tanktype, Tanksize, PresS, PresE, PresW, O2, He, MinPPO2, MaxPPO2, SupplyType, UUID, Updated) VALUES ({0}, {1}, {2}, {3}, {4}, {5}, {6}, {7}, {8}, {9}, {10}, {11}, {12}, {13}, '{14}', '{15}')", _values)
        Common.LogDB.SQLQuery(_cmd)
    End Sub

    ''' <summary>
    ''' Inserts the tanks in list order, issuing one INSERT statement per tank.
    ''' </summary>
    Public Shared Sub AddTankToTable(ByVal DiveID As Integer, ByVal TankList As List(Of Alrevo.Logbook.Tank))
        For Each _tank As Alrevo.Logbook.Tank In TankList
            AddTankToTable(DiveID, _tank)
        Next
    End Sub


    ''' <summary>
    ''' Compares Updated with the stamp of the Logbook row that has this UUID, written in braced
    ''' form. Returns True when the query does not return exactly one row (no match, or duplicates)
    ''' or when Updated is strictly later. Returns False when Updated is equal or earlier, or when
    ''' the stored stamp is null.
    ''' </summary>
    Public Shared Function DiveIsNew(ByVal Updated As Date, ByVal UUID As Guid) As Boolean
        Common.LogDB.LoadData(String.Format("SELECT Updated FROM Logbook WHERE UUID = {0}", UUID.ToString("B")), "Logbook")
        If Common.LogDB.DBTable.Rows.Count = 1 Then
            Dim _row As DataRow = Common.LogDB.DBTable.Rows(0)
            If Converter.Format.IsNull(_row("Updated")) = False Then
                Dim ComparedDate As Date = CDate(_row("Updated"))
                If Updated.Subtract(ComparedDate).Ticks > 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Applies the same rule as the UUID overload, but looks the row up by ID.
    ''' </summary>
    Public Shared Function DiveIsNew(ByVal Updated As Date, ByVal ID As Integer) As Boolean
        Common.LogDB.LoadData(String.Format("SELECT Updated FROM Logbook WHERE ID = {0}", ID.ToString), "Logbook")
        If Common.LogDB.DBTable.Rows.Count = 1 Then
            Dim _row As DataRow = Common.LogDB.DBTable.Rows(0)
            If Converter.Format.IsNull(_row("Updated")) = False Then
                Dim ComparedDate As Date = CDate(_row("Updated"))
                If Updated.Subtract(ComparedDate).Ticks > 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns False as soon as any Logbook row has the same date and the same entry time to the
    ''' minute, because seconds are dropped. For 9 March 2014 14:37:52 the query uses #3/9/2014# and
    ''' #14:37:00#. The escaped slashes keep "/" as the separator whatever the culture.
    ''' </summary>
    Public Shared Function DiveIsNew(ByVal Divedate As Date) As Boolean
        Common.LogDB.LoadData(String.Format("SELECT Divedate, Entrytime FROM Logbook WHERE Divedate = #{0}# AND FORMAT([Logbook].[Entrytime], 'hh:mm:ss') = #{1}#", _
                    Divedate.ToString("M\/d\/yyyy"), Divedate.ToString("HH:mm:00")), "Logbook")
        If Common.LogDB.DBTable.Rows.Count >= 1 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Defaults Rebreather to False.
    ''' </summary>
    Public Shared Function GetTankID(ByRef TempDive As Logbook.Dive, ByVal O2 As Single, ByVal He As Single) As Integer
        Return GetTankID(TempDive, O2, He, False)
    End Function

    ''' <summary>
    ''' Finds which tank of TempDive supplies the O2/He mix. Returns 0 when the mix and supply type
    ''' match the dive's own gas, or when the dive has no O2 yet, in which case this mix becomes the
    ''' dive's own gas. Otherwise it returns the ID of the first TankList entry with the same O2, He
    ''' and Rebreather, or appends a tank numbered Count + 1. For example, with two listed tanks an
    ''' unmatched mix adds and returns tank 3. Gas values use exact Single equality.
    ''' </summary>
    Public Shared Function GetTankID(ByRef TempDive As Logbook.Dive, ByVal O2 As Single, ByVal He As Single, ByVal Rebreather As Boolean) As Integer
        Dim _tank As New Logbook.Tank(TempDive.TankList.Count + 1, "", O2, He)
        Dim _tankfound As Boolean
        _tank.Rebreather = Rebreather
        _tankfound = False
        If Converter.Format.ToNumericSng(TempDive.O2) = _tank.O2 AndAlso Converter.Format.ToNumericSng(TempDive.He) = _tank.He AndAlso Converter.Format.ToBoolean(CType(TempDive.SupplyType, Logbook.SupplyType), Logbook.SupplyType.Rebreather) = Rebreather Then
            'Single Tank Dive
            TempDive.SupplyType = Converter.Format.ToBooleanInt(Rebreather, Logbook.SupplyType.Rebreather, Logbook.SupplyType.SingleTank)
            _tankfound = True
            GetTankID = 0
        End If
        If Not _tankfound Then
            'Multi Tank Dive
            For Each _dtank As Logbook.Tank In TempDive.TankList
                If _dtank.O2 = _tank.O2 AndAlso _dtank.He = _tank.He AndAlso _dtank.Rebreather = Rebreather Then
                    _tankfound = True
                    GetTankID = _dtank.ID
                    Exit For
                End If
            Next
        End If
        If _tankfound = False Then
            ' Reached only when neither the dive's own gas nor any listed tank matched.
            If IsNothing(TempDive.O2) = True Then
                'Single Tank Dive (No Gasmix)
                TempDive.O2 = _tank.O2
                TempDive.He = _tank.He
                TempDive.SupplyType = Converter.Format.ToBooleanInt(Rebreather, Logbook.SupplyType.Rebreather, Logbook.SupplyType.SingleTank)
                GetTankID = 0
            Else
                'Multi Tank Dive
                TempDive.TankList.Add(_tank)
                GetTankID = _tank.ID
            End If
        End If
    End Function

End Class

End Namespace
