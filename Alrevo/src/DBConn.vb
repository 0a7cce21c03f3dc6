' Wraps six database back ends (Access and SQL Server CE through OLE DB, MySQL through ODBC, SQL
' Server through SqlClient, and SQLite) behind one class, and picks the provider-specific
' connection, adapter and command by m_DBType on every call. Setting DBType or SQLVersion rebuilds
' a connection-string template whose %NAME% placeholders OpenDB fills from the file, server, name,
' user, password and driver-version fields when it connects. LoadData fills a fresh DataSet
' through a new adapter and keeps that adapter, so UpdateData can later write changes back with a
' command builder made from the same SELECT. The usual order is: set the type and fields, OpenDB,
' then LoadData or the query helpers, then UpdateData, then CloseDB.
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.IO
Imports System.Windows
Imports Microsoft.Win32

Public Class DBConn

#Region "Declarations"

    Public Enum DBTypes As Integer
        AccessDB
        SqlServerFile
        SqlServerDB
        MySqlDB
        SQLiteDB
        SqlServerCE
    End Enum

    ''' <summary>
    ''' The SQL Server that serves a database file (SqlServerFile): the SQLEXPRESS user instance
    ''' of SQL Server 2005 and 2008, or the LocalDB of SQL Server 2012.
    ''' </summary>
    Public Enum eSQLVersion
        Ver2008
        Ver2012
    End Enum

    ''' <summary>
    ''' Defaults to Access, and the parameterless constructor builds the Access template, so an
    ''' object used without setting a type connects through the Jet OLE DB provider.
    ''' </summary>
    Private m_DBType As DBTypes = DBTypes.AccessDB
    Private m_SQLVersion As eSQLVersion = eSQLVersion.Ver2008
    Private m_DBFile As String = ""
    Private m_DBServer As String = ""
    Private m_DBName As String = ""
    Private m_DBUser As String = ""
    Private m_DBPassword As String = ""
    ''' <summary>
    ''' Substituted into %VERSION% only by the SQL Server CE and MySQL templates; the Access, SQL
    ''' Server and SQLite paths never read it.
    ''' </summary>
    Private m_DBDriverVersion As String = "3.51"

    ''' <summary>
    ''' Connection-string templates containing %DBFILE%, %DBSERVER%, %DBNAME%, %DBUSER%,
    ''' %DBPASSWORD% and %VERSION% placeholders. SetConnString writes them and OpenDB copies and
    ''' fills them, so the stored templates stay unfilled and can be reused on a later open.
    ''' </summary>
    Private m_ConnStrOle As String
    Private m_ConnStrMySql As String
    Private m_ConnStrSql As String
    Private m_ConnStrSqlite As String

    ''' <summary>
    ''' One connection per provider family. Access and SQL Server CE share the OLE DB connection,
    ''' and both SQL Server types share the SqlClient one. Only the field that matches m_DBType is
    ''' ever opened.
    ''' </summary>
    Private m_ConnOle As System.Data.OleDb.OleDbConnection
    Private m_ConnMySql As System.Data.Odbc.OdbcConnection
    Private m_ConnSql As System.Data.SqlClient.SqlConnection
    Private m_ConnSqlite As System.Data.SQLite.SQLiteConnection

    ''' <summary>
    ''' Set by LoadData and reused by UpdateData, whose command builders derive INSERT, UPDATE and
    ''' DELETE statements from the SELECT each adapter was created with.
    ''' </summary>
    Private m_DataAdapterOle As System.Data.OleDb.OleDbDataAdapter
    Private m_DataAdapterMySql As System.Data.Odbc.OdbcDataAdapter
    Private m_DataAdapterSql As System.Data.SqlClient.SqlDataAdapter
    Private m_DataAdapterSqlite As System.Data.SQLite.SQLiteDataAdapter

    Private m_CommandOle As System.Data.OleDb.OleDbCommand
    Private m_CommandMySql As System.Data.Odbc.OdbcCommand
    Private m_CommandSql As System.Data.SqlClient.SqlCommand
    Private m_CommandSqlite As System.Data.SQLite.SQLiteCommand

    Private m_DBDataSet As DataSet
    Private m_DBDataView As DataView
    Private m_DBTable As DataTable
    ''' <summary>
    ''' Kept only so callers can read or change them through DBIdentifier and DBWildcard; no method
    ''' in this class reads them.
    ''' </summary>
    Private m_DBIdentifier As String = "[]"
    Private m_DBWildcard As String = "%"
    ''' <summary>
    ''' Copied into each new DataSet before it is filled, so it must be set before LoadData to take
    ''' effect.
    ''' </summary>
    Private m_EnforceConstraints As Boolean = True

    ''' <summary>
    ''' Holds the last auto-number read by HandleRowUpdated after an OLE DB insert, or -1 after any
    ''' other statement or a failed row.
    ''' </summary>
    Private m_AutoIncValue As Integer
    Private cmdGetIdentity As System.Data.OleDb.OleDbCommand

#End Region

#Region "Properties"

    Public Property DBType() As DBTypes
        Get
            Return m_DBType
        End Get
        Set(ByVal Value As DBTypes)
            m_DBType = Value
            ' The template depends on the type, so changing the type replaces it, including any
            ' string stored earlier by OpenDB(ConnectionString).
            SetConnString()
        End Set
    End Property

    Public Property SQLVersion() As eSQLVersion
        Get
            Return m_SQLVersion
        End Get
        Set(ByVal Value As eSQLVersion)
            m_SQLVersion = Value
            ' Only the SqlServerFile template reads the version, but the template is rebuilt for
            ' whatever type is current.
            SetConnString()
        End Set
    End Property

    Public Property DBFile() As String
        Get
            Return m_DBFile
        End Get
        Set(ByVal Value As String)
            ' Not followed by SetConnString, because the file, server, name, user and password are
            ' placed into the template only when OpenDB runs.
            m_DBFile = Value
        End Set
    End Property

    Public Property DBName() As String
        Get
            Return m_DBName
        End Get
        Set(ByVal Value As String)
            m_DBName = Value
        End Set
    End Property

    Public Property DBServer() As String
        Get
            Return m_DBServer
        End Get
        Set(ByVal Value As String)
            m_DBServer = Value
        End Set
    End Property

    Public Property DBUser() As String
        Get
            Return m_DBUser
        End Get
        Set(ByVal Value As String)
            m_DBUser = Value
        End Set
    End Property

    Public Property DBPassword() As String
        Get
            Return m_DBPassword
        End Get
        Set(ByVal Value As String)
            m_DBPassword = Value
        End Set
    End Property

    Public Property DBDriverVersion() As String
        Get
            Return m_DBDriverVersion
        End Get
        Set(ByVal Value As String)
            m_DBDriverVersion = Value
        End Set
    End Property

    Public Property DBDataAdapterOle() As System.Data.OleDb.OleDbDataAdapter
        Get
            Return m_DataAdapterOle
        End Get
        Set(ByVal Value As System.Data.OleDb.OleDbDataAdapter)
            m_DataAdapterOle = Value
        End Set
    End Property

    Public Property DBDataAdapterMySql() As System.Data.Odbc.OdbcDataAdapter
        Get
            Return m_DataAdapterMySql
        End Get
        Set(ByVal Value As System.Data.Odbc.OdbcDataAdapter)
            m_DataAdapterMySql = Value
        End Set
    End Property

    Public Property DBDataAdapterSql() As System.Data.SqlClient.SqlDataAdapter
        Get
            Return m_DataAdapterSql
        End Get
        Set(ByVal Value As System.Data.SqlClient.SqlDataAdapter)
            m_DataAdapterSql = Value
        End Set
    End Property

    Public Property DBDataAdapterSqlite() As System.Data.SQLite.SQLiteDataAdapter
        Get
            Return m_DataAdapterSqlite
        End Get
        Set(ByVal Value As System.Data.SQLite.SQLiteDataAdapter)
            m_DataAdapterSqlite = Value
        End Set
    End Property

    Public Property DBDataSet() As DataSet
        Get
            Return m_DBDataSet
        End Get
        Set(ByVal Value As DataSet)
            m_DBDataSet = Value
        End Set
    End Property

    Public Property DBDataView() As DataView
        Get
            Return m_DBDataView
        End Get
        Set(ByVal Value As DataView)
            m_DBDataView = Value
        End Set
    End Property

    Public Property DBTable() As DataTable
        Get
            Return m_DBTable
        End Get
        Set(ByVal Value As DataTable)
            m_DBTable = Value
        End Set
    End Property

    Public Property DBIdentifier() As String
        Get
            Return m_DBIdentifier
        End Get
        Set(ByVal Value As String)
            m_DBIdentifier = Value
        End Set
    End Property

    Public Property DBWildcard() As String
        Get
            Return m_DBWildcard
        End Get
        Set(ByVal Value As String)
            m_DBWildcard = Value
        End Set
    End Property

    Public Property EnforceConstraints() As Boolean
        Get
            Return m_EnforceConstraints
        End Get
        Set(ByVal Value As Boolean)
            m_EnforceConstraints = Value
        End Set
    End Property

    Public ReadOnly Property AutoIncValue() As Integer
        Get
            ' Valid only after an OLE DB adapter from LoadData has run Update; other providers
            ' never change it.
            Return m_AutoIncValue
        End Get
    End Property

    Public ReadOnly Property IsOpen() As Boolean
        Get
            ' Checks only the connection that belongs to the current type. After the type changes,
            ' a connection opened under the old type reads as closed.
            If (m_DBType = DBTypes.AccessDB) OrElse (m_DBType = DBTypes.SqlServerCE) Then
                If (Not (IsNothing(m_ConnOle))) AndAlso (m_ConnOle.State = ConnectionState.Open) Then
                    Return True
                Else
                    Return False
                End If
            ElseIf (m_DBType = DBTypes.MySqlDB) Then
                If (Not (IsNothing(m_ConnMySql))) AndAlso (m_ConnMySql.State = ConnectionState.Open) Then
                    Return True
                Else
                    Return False
                End If
            ElseIf (m_DBType = DBTypes.SqlServerFile) Or (m_DBType = DBTypes.SqlServerDB) Then
                If (Not (IsNothing(m_ConnSql))) AndAlso (m_ConnSql.State = ConnectionState.Open) Then
                    Return True
                Else
                    Return False
                End If
            ElseIf (m_DBType = DBTypes.SQLiteDB) Then
                If (Not (IsNothing(m_ConnSqlite))) AndAlso (m_ConnSqlite.State = ConnectionState.Open) Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Get
    End Property

#End Region

#Region "Functions"

    Public Sub NewDB()
        ' Only SQLite gets a file created here; for every other type the call does nothing and the
        ' database must already exist.
        If (m_DBType = DBTypes.SQLiteDB) Then
            SQLiteConnection.CreateFile(m_DBFile)
        End If
    End Sub

    Public Function OpenDB() As Boolean
        ' Failures come back as False rather than as an exception.
        Return OpenDB(False)
    End Function

    Public Function OpenDB(ByVal ThrowException As Boolean) As Boolean

        Try
            ' Each branch copies the template into a local before filling placeholders, so the
            ' unfilled m_ConnStr fields stay reusable.
            If (m_DBType = DBTypes.AccessDB) Then
                Dim ConnStrOle As String = m_ConnStrOle
                ConnStrOle = ConnStrOle.Replace("%DBFILE%", m_DBFile)
                ConnStrOle = ConnStrOle.Replace("%DBPASSWORD%", m_DBPassword)
                m_ConnOle = New System.Data.OleDb.OleDbConnection(ConnStrOle)
                m_ConnOle.Open()
                Return True
            ElseIf (m_DBType = DBTypes.SqlServerCE) Then
                Dim ConnStrOle As String = m_ConnStrOle
                ConnStrOle = ConnStrOle.Replace("%DBFILE%", m_DBFile)
                ConnStrOle = ConnStrOle.Replace("%DBPASSWORD%", m_DBPassword)
                ' SQL Server CE also fills %VERSION%, because its OLE DB provider name ends with
                ' the driver version, for example Microsoft.SQLSERVER.CE.OLEDB.3.51 with the
                ' default field value.
                ConnStrOle = ConnStrOle.Replace("%VERSION%", m_DBDriverVersion)
                m_ConnOle = New System.Data.OleDb.OleDbConnection(ConnStrOle)
                m_ConnOle.Open()
                Return True
            ElseIf (m_DBType = DBTypes.MySqlDB) Then
                Dim ConnStrMySql As String = m_ConnStrMySql
                ConnStrMySql = ConnStrMySql.Replace("%DBSERVER%", m_DBServer)
                ConnStrMySql = ConnStrMySql.Replace("%DBNAME%", m_DBName)
                ConnStrMySql = ConnStrMySql.Replace("%DBUSER%", m_DBUser)
                ConnStrMySql = ConnStrMySql.Replace("%DBPASSWORD%", m_DBPassword)
                ConnStrMySql = ConnStrMySql.Replace("%VERSION%", m_DBDriverVersion)
                m_ConnMySql = New System.Data.Odbc.OdbcConnection(ConnStrMySql)
                m_ConnMySql.Open()
                Return True
            ElseIf (m_DBType = DBTypes.SqlServerFile) Then
                Dim ConnStrSql As String = m_ConnStrSql
                ConnStrSql = ConnStrSql.Replace("%DBFILE%", m_DBFile)
                m_ConnSql = New System.Data.SqlClient.SqlConnection(ConnStrSql)
                m_ConnSql.Open()
                Return True
            ElseIf (m_DBType = DBTypes.SqlServerDB) Then
                Dim builder As New System.Data.SqlClient.SqlConnectionStringBuilder()
                With builder
                    .DataSource = m_DBServer
                    ' With an empty name no catalog is set, and the server's default database for
                    ' the login is used.
                    If m_DBName.Length > 0 Then
                        .InitialCatalog = m_DBName
                    End If
                    .PersistSecurityInfo = False
                    ' SQL Server authentication is used only when both user and password are
                    ' non-empty; if either is empty, Windows integrated security is used instead.
                    ' For example, user "sa" with an empty password falls back to integrated
                    ' security.
                    If Not (m_DBUser = "") And Not (m_DBPassword = "") Then
                        .IntegratedSecurity = False
                        .UserID = m_DBUser
                        .Password = m_DBPassword
                    Else
                        .IntegratedSecurity = True
                    End If
                End With
                Dim ConnStrSql As String = builder.ConnectionString
                m_ConnSql = New System.Data.SqlClient.SqlConnection(ConnStrSql)
                m_ConnSql.Open()
                Return True
            ElseIf (m_DBType = DBTypes.SQLiteDB) Then
                Dim ConnStrSqlite As String = m_ConnStrSqlite
                ConnStrSqlite = ConnStrSqlite.Replace("%DBFILE%", m_DBFile)
                m_ConnSqlite = New System.Data.SQLite.SQLiteConnection(ConnStrSqlite)
                m_ConnSqlite.Open()
                Return True
            End If
        Catch ex As Exception
            ' With ThrowException the provider's error reaches the caller; otherwise any exception
            ' from building or opening the connection becomes False.
            If ThrowException Then
                Throw ex
            Else
                Return False
            End If
        End Try

        ' Reached only when m_DBType matches none of the branches above, so an unhandled type
        ' value reports success without opening anything.
        Return True

    End Function

    ''' <summary>
    ''' Stores a caller-supplied string as the template for the current type, then opens with the
    ''' same placeholder filling. A string without placeholders is used exactly as given.
    ''' </summary>
    Public Function OpenDB(ByVal ConnectionString As String) As Boolean
        If (m_DBType = DBTypes.AccessDB) OrElse (m_DBType = DBTypes.SqlServerCE) Then
            m_ConnStrOle = ConnectionString
        ElseIf (m_DBType = DBTypes.MySqlDB) Then
            m_ConnStrMySql = ConnectionString
        ElseIf (m_DBType = DBTypes.SqlServerFile) Then
            m_ConnStrSql = ConnectionString
        ElseIf (m_DBType = DBTypes.SQLiteDB) Then
            m_ConnStrSqlite = ConnectionString
        End If
        Return OpenDB()
    End Function

    ''' <summary>
    ''' Calls Close on the connection field of the current type, so it needs a prior OpenDB with the
    ''' same type; if that field is Nothing, Close throws.
    ''' </summary>
    Public Sub CloseDB()
        If (m_DBType = DBTypes.AccessDB) OrElse (m_DBType = DBTypes.SqlServerCE) Then
            m_ConnOle.Close()
        ElseIf (m_DBType = DBTypes.MySqlDB) Then
            m_ConnMySql.Close()
        ElseIf (m_DBType = DBTypes.SqlServerFile) Or (m_DBType = DBTypes.SqlServerDB) Then
            m_ConnSql.Close()
        ElseIf (m_DBType = DBTypes.SQLiteDB) Then
            m_ConnSqlite.Close()
        End If
        ' Only the DataSet is dropped; DBTable and DBDataView still point at the last loaded table
        ' and its rows.
        m_DBDataSet = Nothing
    End Sub

    ''' <summary>
    ''' Tabelle names the DataTable inside the new DataSet and is also the key used to read it back
    ''' for DBTable and DBDataView.
    ''' </summary>
    Public Function LoadData(ByVal SQLstr As String, ByVal Tabelle As String) As Boolean

        m_DBDataView = Nothing
        ' Each call discards the previous DataSet, so a table returned by an earlier load no
        ' longer belongs to DBDataSet.
        m_DBDataSet = Nothing

        m_DBDataSet = New DataSet
        m_DBDataSet.EnforceConstraints = m_EnforceConstraints

        Try
            ' If the matching connection is not open, no branch fills anything and the method
            ' still returns True, leaving DBDataView Nothing and DBTable unchanged.
            If (m_DBType = DBTypes.AccessDB) OrElse (m_DBType = DBTypes.SqlServerCE) Then
                If (m_ConnOle.State = ConnectionState.Open) Then
                    m_DataAdapterOle = New System.Data.OleDb.OleDbDataAdapter(SQLstr, m_ConnOle)
                    ' AddWithKey brings the primary key into the DataTable. The command builders
                    ' in UpdateData need that key to generate UPDATE and DELETE statements.
                    m_DataAdapterOle.MissingSchemaAction = MissingSchemaAction.AddWithKey
                    m_DataAdapterOle.Fill(m_DBDataSet, Tabelle)
                    m_DBDataView = New DataView(m_DBDataSet.Tables(Tabelle))
                    m_DBTable = m_DBDataSet.Tables(Tabelle)
                    cmdGetIdentity = New OleDb.OleDbCommand()
                    cmdGetIdentity.CommandText = "SELECT @@IDENTITY"
                    cmdGetIdentity.Connection = m_ConnOle
                    ' The handler is attached to this call's new adapter, so each OLE DB load gets
                    ' one handler on the adapter that UpdateData will later use.
                    AddHandler m_DataAdapterOle.RowUpdated, AddressOf HandleRowUpdated
                End If
            ElseIf (m_DBType = DBTypes.MySqlDB) Then
                If (m_ConnMySql.State = ConnectionState.Open) Then
                    m_DataAdapterMySql = New System.Data.Odbc.OdbcDataAdapter(SQLstr, m_ConnMySql)
                    m_DataAdapterMySql.MissingSchemaAction = MissingSchemaAction.AddWithKey
                    m_DataAdapterMySql.Fill(m_DBDataSet, Tabelle)
                    m_DBDataView = New DataView(m_DBDataSet.Tables(Tabelle))
                    m_DBTable = m_DBDataSet.Tables(Tabelle)
                End If
            ElseIf (m_DBType = DBTypes.SqlServerFile) Or (m_DBType = DBTypes.SqlServerDB) Then
                If (m_ConnSql.State = ConnectionState.Open) Then
                    m_DataAdapterSql = New System.Data.SqlClient.SqlDataAdapter(SQLstr, m_ConnSql)
                    m_DataAdapterSql.MissingSchemaAction = MissingSchemaAction.AddWithKey
                    m_DataAdapterSql.Fill(m_DBDataSet, Tabelle)
                    m_DBDataView = New DataView(m_DBDataSet.Tables(Tabelle))
                    m_DBTable = m_DBDataSet.Tables(Tabelle)
                End If
            ElseIf (m_DBType = DBTypes.SQLiteDB) Then
                If (m_ConnSqlite.State = ConnectionState.Open) Then
                    m_DataAdapterSqlite = New System.Data.SQLite.SQLiteDataAdapter(SQLstr, m_ConnSqlite)
                    m_DataAdapterSqlite.MissingSchemaAction = MissingSchemaAction.AddWithKey
                    m_DataAdapterSqlite.Fill(m_DBDataSet, Tabelle)
                    m_DBDataView = New DataView(m_DBDataSet.Tables(Tabelle))
                    m_DBTable = m_DBDataSet.Tables(Tabelle)
                End If
            End If
            Return True
        Catch ex As Exception
            ' Errors are reported with a WPF message box and returned as False; the caller never
            ' receives the exception.
            MessageBox.Show(ex.Message, "Error loading data", MessageBoxButton.OK, MessageBoxImage.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' OLE DB only. The caller owns the returned reader and must close it before running another
    ''' command on the connection.
    ''' </summary>
    Public Function GetReaderOle(ByVal SQLstr As String) As System.Data.OleDb.OleDbDataReader
        If (m_ConnOle.State = ConnectionState.Open) Then
            Dim oleCmd As New System.Data.OleDb.OleDbCommand(SQLstr, m_ConnOle)
            Return oleCmd.ExecuteReader
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Writes a changed table back through the adapter kept by the last LoadData, so LoadData must
    ''' have run with the same type and the table must come from that load.
    ''' </summary>
    Public Sub UpdateData(ByVal DBTable As DataTable)

        Select Case m_DBType

            Case DBTypes.AccessDB, DBTypes.SqlServerCE
                ' Building the command builder on the adapter is what supplies its insert, update
                ' and delete commands; without it Update would have no statements to run.
                Dim oleCMB As New System.Data.OleDb.OleDbCommandBuilder(m_DataAdapterOle)
                Try
                    oleCMB.QuotePrefix = "["
                    oleCMB.QuoteSuffix = "]"
                    ' setting of conflict resolution
                    oleCMB.ConflictOption = ConflictOption.OverwriteChanges
                    ' OverwriteChanges makes the generated WHERE clauses match on the primary key
                    ' alone, so a row changed by someone else since the load is overwritten
                    ' without a concurrency error.
                    m_DataAdapterOle.Update(DBTable)
                Catch ex As Exception
                    MessageBox.Show(ex.GetBaseException.Message)
                End Try

            Case DBTypes.MySqlDB
                Dim odbcCMB As New System.Data.Odbc.OdbcCommandBuilder(m_DataAdapterMySql)
                Try
                    ' Backticks quote MySQL identifiers, so table or column names with spaces or
                    ' reserved words still work; the other providers use square brackets.
                    odbcCMB.QuotePrefix = "`"
                    odbcCMB.QuoteSuffix = "`"
                    m_DataAdapterMySql.Update(DBTable)
                Catch ex As Exception
                    MessageBox.Show(ex.GetBaseException.Message)
                End Try

            Case DBTypes.SqlServerFile, DBTypes.SqlServerDB
                Dim sqlCMB As New System.Data.SqlClient.SqlCommandBuilder(m_DataAdapterSql)
                Try
                    sqlCMB.QuotePrefix = "["
                    sqlCMB.QuoteSuffix = "]"
                    m_DataAdapterSql.Update(DBTable)
                Catch ex As Exception
                    MessageBox.Show(ex.GetBaseException.Message)
                End Try

            Case DBTypes.SQLiteDB
                Dim sqliteCMB As New System.Data.SQLite.SQLiteCommandBuilder(m_DataAdapterSqlite)
                Try
                    ' All row changes run in one transaction. If Update throws, the Using block
                    ' disposes the transaction without Commit, so SQLite rolls back and no part of
                    ' the batch stays written.
                    Using tr As SQLiteTransaction = m_ConnSqlite.BeginTransaction
                        sqliteCMB.QuotePrefix = "["
                        sqliteCMB.QuoteSuffix = "]"
                        m_DataAdapterSqlite.Update(DBTable)
                        tr.Commit()
                    End Using
                Catch ex As Exception
                    MessageBox.Show(ex.GetBaseException.Message)
                End Try

        End Select

    End Sub

    ''' <summary>
    ''' The three-argument overloads let a caller supply its own adapter and DataSet instead of the
    ''' ones kept by LoadData. Overload resolution picks the provider by the adapter's type.
    ''' </summary>
    Public Sub UpdateData(ByVal NewDataSet As DataSet, ByVal Tabelle As String, ByVal AdapterOle As System.Data.OleDb.OleDbDataAdapter)
        Dim oleCMB As New System.Data.OleDb.OleDbCommandBuilder(AdapterOle)
        Try

            oleCMB.QuotePrefix = "["
            oleCMB.QuoteSuffix = "]"
            ' setting of conflict resolution
            oleCMB.ConflictOption = ConflictOption.OverwriteChanges
            AdapterOle.Update(NewDataSet, Tabelle)
        Catch ex As Exception
            MessageBox.Show(ex.GetBaseException.Message)
        End Try
    End Sub

    Public Sub UpdateData(ByVal NewDataSet As DataSet, ByVal Tabelle As String, ByVal AdapterMySql As System.Data.Odbc.OdbcDataAdapter)
        Dim odbcCMB As New System.Data.Odbc.OdbcCommandBuilder(AdapterMySql)
        Try
            odbcCMB.QuotePrefix = "`"
            odbcCMB.QuoteSuffix = "`"
            AdapterMySql.Update(NewDataSet, Tabelle)
        Catch ex As Exception
            MessageBox.Show(ex.GetBaseException.Message)
        End Try
    End Sub

    Public Sub UpdateData(ByVal NewDataSet As DataSet, ByVal Tabelle As String, ByVal AdapterSql As System.Data.SqlClient.SqlDataAdapter)
        Dim sqlCMB As New System.Data.SqlClient.SqlCommandBuilder(AdapterSql)
        Try
            sqlCMB.QuotePrefix = "["
            sqlCMB.QuoteSuffix = "]"
            AdapterSql.Update(NewDataSet, Tabelle)
        Catch ex As Exception
            MessageBox.Show(ex.GetBaseException.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Needs m_ConnSqlite to be open, since the transaction is begun on the class's own connection
    ''' rather than on the adapter's.
    ''' </summary>
    Public Sub UpdateData(ByVal NewDataSet As DataSet, ByVal Tabelle As String, ByVal AdapterSqlite As System.Data.SQLite.SQLiteDataAdapter)
        Dim sqliteCMB As New System.Data.SQLite.SQLiteCommandBuilder(AdapterSqlite)
        Try
            Using tr As SQLiteTransaction = m_ConnSqlite.BeginTransaction
                sqliteCMB.QuotePrefix = "["
                sqliteCMB.QuoteSuffix = "]"
                AdapterSqlite.Update(NewDataSet, Tabelle)
                tr.Commit()
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.GetBaseException.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Gives every newly added row with a null ID the next free ID from the database, in row order.
    ''' For example, if Max(ID) is 7 and two new rows lack an ID, they get 8 and 9; rows that are
    ''' unchanged, modified or already numbered are skipped.
    ''' </summary>
    Public Sub CheckPrimaryKeys(ByRef DBTable As DataTable)
        Dim NextID As Long = GetNextID(DBTable.TableName)
        Dim dr As DataRow
        For Each dr In DBTable.Rows
            If (dr.RowState = DataRowState.Added) AndAlso (dr("ID") Is System.DBNull.Value) Then
                dr("ID") = NextID
                NextID = NextID + 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns ExecuteNonQuery's affected-row count. A closed connection, an unknown type or any
    ''' execution error is swallowed and returned as -1. With SqlClient, -1 is also the normal
    ''' result of a statement that affects no rows, such as DDL.
    ''' </summary>
    Public Function SQLQuery(ByVal SQLstr As String) As Integer
        Dim intResult As Integer

        If (m_DBType = DBTypes.AccessDB) OrElse (m_DBType = DBTypes.SqlServerCE) Then
            If (m_ConnOle.State = ConnectionState.Open) Then
                m_CommandOle = New System.Data.OleDb.OleDbCommand(SQLstr, m_ConnOle)
                Try
                    intResult = m_CommandOle.ExecuteNonQuery
                Catch ex As Exception
                    intResult = -1
                End Try
            Else
                intResult = -1
            End If
        ElseIf (m_DBType = DBTypes.MySqlDB) Then
            If (m_ConnMySql.State = ConnectionState.Open) Then
                m_CommandMySql = New System.Data.Odbc.OdbcCommand(SQLstr, m_ConnMySql)
                Try
                    intResult = m_CommandMySql.ExecuteNonQuery
                Catch ex As Exception
                    intResult = -1
                End Try
            Else
                intResult = -1
            End If
        ElseIf (m_DBType = DBTypes.SqlServerFile) Or (m_DBType = DBTypes.SqlServerDB) Then
            If (m_ConnSql.State = ConnectionState.Open) Then
                m_CommandSql = New System.Data.SqlClient.SqlCommand(SQLstr, m_ConnSql)
                Try
                    intResult = m_CommandSql.ExecuteNonQuery
                Catch ex As Exception
                    intResult = -1
                End Try
            Else
                intResult = -1
            End If
        ElseIf (m_DBType = DBTypes.SQLiteDB) Then
            If (m_ConnSqlite.State = ConnectionState.Open) Then
                m_CommandSqlite = New System.Data.SQLite.SQLiteCommand(SQLstr, m_ConnSqlite)
                Try
                    intResult = m_CommandSqlite.ExecuteNonQuery
                Catch ex As Exception
                    intResult = -1
                End Try
            Else
                intResult = -1
            End If
        Else
            intResult = -1
        End If

        Return intResult

    End Function

    ''' <summary>
    ''' Returns the first column of the first row, which is Nothing when there are no rows and
    ''' DBNull when that value is null. A boxed -1 comes back on error, on a closed connection or
    ''' for an unknown type.
    ''' </summary>
    Public Function SQLScalar(ByVal SQLstr As String) As Object
        Dim objResult As Object

        If (m_DBType = DBTypes.AccessDB) OrElse (m_DBType = DBTypes.SqlServerCE) Then
            If (m_ConnOle.State = ConnectionState.Open) Then
                m_CommandOle = New System.Data.OleDb.OleDbCommand(SQLstr, m_ConnOle)
                Try
                    objResult = m_CommandOle.ExecuteScalar
                Catch
                    ' Callers that test with IsNumeric see this -1 as a real number, for example
                    ' GetNextID turns a failed query into -1 + 1 = 0.
                    objResult = -1
                End Try
            Else
                Return -1
            End If
        ElseIf (m_DBType = DBTypes.MySqlDB) Then
            If (m_ConnMySql.State = ConnectionState.Open) Then
                m_CommandMySql = New System.Data.Odbc.OdbcCommand(SQLstr, m_ConnMySql)
                Try
                    objResult = m_CommandMySql.ExecuteScalar
                Catch
                    objResult = -1
                End Try
            Else
                Return -1
            End If
        ElseIf (m_DBType = DBTypes.SqlServerFile) Or (m_DBType = DBTypes.SqlServerDB) Then
            If (m_ConnSql.State = ConnectionState.Open) Then
                m_CommandSql = New System.Data.SqlClient.SqlCommand(SQLstr, m_ConnSql)
                Try
                    objResult = m_CommandSql.ExecuteScalar
                Catch
                    objResult = -1
                End Try
            Else
                Return -1
            End If
        ElseIf (m_DBType = DBTypes.SQLiteDB) Then
            If (m_ConnSqlite.State = ConnectionState.Open) Then
                m_CommandSqlite = New System.Data.SQLite.SQLiteCommand(SQLstr, m_ConnSqlite)
                Try
                    objResult = m_CommandSqlite.ExecuteScalar
                Catch
                    objResult = -1
                End Try
            Else
                Return -1
            End If
        Else
            Return -1
        End If

        Return objResult
    End Function

    ''' <summary>
    ''' Like SQLScalar, with each value passed as a parameter for the next ? in SQLstr. Only the
    ''' logbook types, Access and SQLite, take it; the others give -1.
    ''' </summary>
    Public Function SQLScalar(ByVal SQLstr As String, ByVal ParamArray Values() As Object) As Object
        ' Parameters are added without names, so they bind by position to the ? placeholders in
        ' order. A call with no values resolves to the other SQLScalar overload, because VB
        ' prefers an exact match over ParamArray expansion.
        Dim Command As IDbCommand
        If (m_DBType = DBTypes.AccessDB) OrElse (m_DBType = DBTypes.SqlServerCE) Then
            Command = New System.Data.OleDb.OleDbCommand(SQLstr, m_ConnOle)
        ElseIf (m_DBType = DBTypes.SQLiteDB) Then
            Command = New System.Data.SQLite.SQLiteCommand(SQLstr, m_ConnSqlite)
        Else
            Return -1
        End If
        For Each Value As Object In Values
            Dim Parameter As IDbDataParameter = Command.CreateParameter
            Parameter.Value = Value
            Command.Parameters.Add(Parameter)
        Next
        Try
            ' Any failure, including a closed connection or a placeholder count that does not
            ' match Values, comes back as -1 instead of an exception.
            Return Command.ExecuteScalar
        Catch
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Runs after each row the OLE DB adapter updates. Only a successful insert reads back the
    ''' auto-number, so after a batch AutoIncValue reflects just the last row processed.
    ''' </summary>
    Private Sub HandleRowUpdated(ByVal sender As Object, ByVal e As System.Data.OleDb.OleDbRowUpdatedEventArgs)
        If e.Status = UpdateStatus.Continue AndAlso _
           e.StatementType = StatementType.Insert Then
            ' Get the Identity column value
            m_AutoIncValue = Integer.Parse(cmdGetIdentity.ExecuteScalar.ToString)
        Else
            m_AutoIncValue = -1
        End If
    End Sub

    Public Function GetSQLServers() As DataTable
        ' Enumerates SQL Server instances visible on the local network; the result depends on the
        ' SQL Browser service and network broadcast, and it may be incomplete.
        Dim sqlServerInstances As SqlDataSourceEnumerator = SqlDataSourceEnumerator.Instance
        Return sqlServerInstances.GetDataSources
    End Function

    Public Function GetSQLDatabases() As DataTable
        ' Reads the schema from the SqlClient connection regardless of m_DBType, so an open SQL
        ' Server connection is required.
        Return m_ConnSql.GetSchema("Databases")
    End Function

    Public Function GetTableNames() As DataTable
        ' Returns the provider's Tables schema collection. Its rows include views and system
        ' tables alongside user tables, so callers filter on TABLE_TYPE.
        If (m_DBType = DBTypes.AccessDB) OrElse (m_DBType = DBTypes.SqlServerCE) Then
            Return m_ConnOle.GetSchema("Tables")
        ElseIf (m_DBType = DBTypes.MySqlDB) Then
            Return m_ConnMySql.GetSchema("Tables")
        ElseIf (m_DBType = DBTypes.SqlServerFile) Or (m_DBType = DBTypes.SqlServerDB) Then
            Return m_ConnSql.GetSchema("Tables")
        ElseIf (m_DBType = DBTypes.SQLiteDB) Then
            Return m_ConnSqlite.GetSchema("Tables")
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Keeps only rows whose TABLE_TYPE is "table" in any letter case; views and system tables are
    ''' dropped.
    ''' </summary>
    Public Function GetTableNamesList() As List(Of String)
        Dim tblNamen As DataTable = GetTableNames()
        Dim result As New List(Of String)
        Dim dr As DataRow

        For Each dr In tblNamen.Rows
            If (dr("TABLE_TYPE").ToString.ToLower = "table") Then
                result.Add(dr("TABLE_NAME").ToString)
            End If
        Next

        Return result
    End Function

    Public Function GetColumnNames() As DataTable
        Return GetColumnNames("")
    End Function

    ''' <summary>
    ''' Rückgabe der Spaltennamen aus der Datenbank
    ''' </summary>
    '''<param name="TableName">Name der Tabelle, für die die Spaltennamen zurückgegeben werden sollen</param>
    Public Function GetColumnNames(ByVal TableName As String) As DataTable
        ' Rückgabe der Spaltennamen
        Dim colNamen As DataTable = Nothing
        ' Schema restrictions are positional (catalog, schema, table, column), so TableName goes
        ' in the third slot, and all Nothing returns the columns of every table.
        Dim colRestrictions As String()

        If (TableName <> "") Then
            colRestrictions = New String() {Nothing, Nothing, TableName, Nothing}
        Else
            colRestrictions = New String() {Nothing, Nothing, Nothing, Nothing}
        End If

        If (m_DBType = DBTypes.AccessDB) OrElse (m_DBType = DBTypes.SqlServerCE) Then
            colNamen = m_ConnOle.GetSchema("Columns", colRestrictions)
        ElseIf (m_DBType = DBTypes.MySqlDB) Then
            colNamen = m_ConnMySql.GetSchema("Columns", colRestrictions)
        ElseIf (m_DBType = DBTypes.SqlServerFile) Or (m_DBType = DBTypes.SqlServerDB) Then
            colNamen = m_ConnSql.GetSchema("Columns", colRestrictions)
        ElseIf (m_DBType = DBTypes.SQLiteDB) Then
            colNamen = m_ConnSqlite.GetSchema("Columns", colRestrictions)
        End If

        ' The sort applies only to DefaultView. Rows keeps the provider's order, which is the
        ' order GetColumnNamesList and ColumnExists read.
        colNamen.DefaultView.Sort = "ORDINAL_POSITION ASC"

        Return colNamen

    End Function

    Public Function GetColumnNamesList() As List(Of String)
        Return GetColumnNamesList("")
    End Function

    ''' <summary>
    ''' Without a table name, names from every table are returned, so the same column name can
    ''' appear more than once.
    ''' </summary>
    Public Function GetColumnNamesList(ByVal TableName As String) As List(Of String)
        Dim colNamen As DataTable = GetColumnNames(TableName)
        Dim result As New List(Of String)
        Dim dr As DataRow

        For Each dr In colNamen.Rows
            result.Add(dr("COLUMN_NAME").ToString)
        Next

        Return result
    End Function

    ''' <summary>
    ''' Checks that an OLE DB provider is installed by reading its CLSID under the ProgID key, then
    ''' the InprocServer32 DLL path for that CLSID, and returning whether that file exists.
    ''' </summary>
    Public Function CheckOLEDBProvider(ByVal ProviderID As String) As Boolean
        Dim clsid As String = CStr(Registry.GetValue("HKEY_CLASSES_ROOT\" & ProviderID & "\CLSID", "", ""))
        ' A missing key makes GetValue return Nothing, and CStr of Nothing compares equal to "" in
        ' VB, so missing keys and empty values both lead here.
        If clsid = "" Then
            Return False
        End If
        Dim dllpath As String = CStr(Registry.GetValue("HKEY_CLASSES_ROOT\CLSID\" & clsid & "\InprocServer32", "", ""))
        If File.Exists(dllpath) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The TABLE_NAME comparison is exact and case-sensitive, while the type check ignores case,
    ''' matching the filter in GetTableNamesList.
    ''' </summary>
    Public Function TableExists(ByVal TableName As String) As Boolean
        Dim tblList As DataTable = GetTableNames()

        For Each dr As DataRow In tblList.Rows
            If (dr("TABLE_TYPE").ToString.ToUpper = "TABLE") AndAlso _
                (dr("TABLE_NAME").ToString = TableName) Then
                Return True
            End If
        Next

        Return False
    End Function

    Public Function ColumnExists(ByVal ColumnName As String) As Boolean
        Return ColumnExists(ColumnName, "")
    End Function

    ''' <summary>
    ''' With an empty table name, a match in any table counts.
    ''' </summary>
    Public Function ColumnExists(ByVal ColumnName As String, ByVal TableName As String) As Boolean
        Dim colList As DataTable = GetColumnNames(TableName)

        For Each dr As DataRow In colList.Rows
            If (dr("COLUMN_NAME").ToString = ColumnName) Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Max(ID) on an empty table gives DBNull, which fails IsNumeric, so the result is 1. With
    ''' Max(ID) = 41 the result is 42. TableName is concatenated into the SQL unquoted.
    ''' </summary>
    Public Function GetNextID(ByVal TableName As String) As Long
        Dim objResult As Object = SQLScalar("SELECT Max(ID) AS NextID FROM " & TableName)
        If IsNumeric(objResult) Then
            Return (CLng(objResult) + 1)
        End If
        Return 1
    End Function

    ''' <summary>
    ''' Scans the in-memory rows instead of querying, so rows added but not yet saved count. For
    ''' example, IDs 3, 9 and 5 give 10, and an empty table gives 1.
    ''' </summary>
    Public Function GetNextID(ByVal Table As DataTable) As Long
        Dim lngResult As Long = 0

        For Each dr As DataRow In Table.Rows
            ' Compares late-bound against the Long, so every row's ID must hold a numeric value.
            If dr("ID") > lngResult Then ' do we have a greater ID?
                lngResult = CLng(dr("ID"))
            End If
        Next

        Return (lngResult + 1)
    End Function

    ''' <summary>
    ''' Same query and result rule as GetNextID(String).
    ''' </summary>
    Public Function GetNextSQLiteID(ByVal TableName As String) As Long
        Dim objResult As Object = SQLScalar("SELECT Max(ID) AS NextID FROM " & TableName)
        If IsNumeric(objResult) Then
            Return (CLng(objResult) + 1)
        End If
        Return 1
    End Function

    Public Function IDExists(ByVal TableName As String, ByVal ID As Long) As Boolean
        Dim cmdText As String
        Dim objResult As Object

        ' The ID is formatted straight into the SQL, which is safe for a Long; TableName is
        ' inserted unquoted.
        cmdText = String.Format("SELECT Count(ID) AS IDCount FROM {0} WHERE ID={1}", TableName, ID)
        objResult = SQLScalar(cmdText)
        ' A failed query returns -1, which gives False here.
        Return (CLng(objResult) > 0)
    End Function

    ''' <summary>
    ''' Checks only rows loaded in memory, including added ones not yet saved.
    ''' </summary>
    Public Function IDExists(ByVal Table As DataTable, ByVal ID As Long) As Boolean
        For Each dr As DataRow In Table.Rows
            If (dr("ID") = ID) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' True only when the database holds nothing beyond its default entries: exactly one DBInfo
    ''' row, one Personal row and 18 Divetype rows, with zero rows in every other table.
    ''' </summary>
    Public Function IsEmptyDB() As Boolean
        Dim lngDBInfo As Integer
        Dim lngDivetype As Integer
        Dim lngUserData As Integer = 0
        Dim lngPersonal As Integer
        Dim strTable As String
        Dim lngResult As Integer

        For Each strTable In GetTableNamesList()
            ' Every table is counted by its UUID column. A table without one makes SQLScalar
            ' return -1, which is added to the user-data total, and the total then no longer
            ' equals zero.
            lngResult = CInt(SQLScalar("SELECT Count(UUID) AS Anz FROM " & strTable))
            Select Case strTable
                Case "DBInfo"
                    lngDBInfo = lngResult
                Case "Divetype"
                    lngDivetype = lngResult
                Case "Personal"
                    lngPersonal = lngResult
                Case Else
                    lngUserData = lngUserData + lngResult
            End Select
        Next

        If (lngUserData = 0) AndAlso _
           (lngDBInfo = 1) AndAlso _
           (lngDivetype = 18) AndAlso _
           (lngPersonal = 1) Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' SQLite only, and needs m_ConnSqlite open. The caller owns the transaction and must commit or
    ''' dispose it.
    ''' </summary>
    Public Function BeginTransaction() As SQLiteTransaction
        Return m_ConnSqlite.BeginTransaction
    End Function

    Public Sub GetAccessVersion()
        Dim Header As String
        Dim AccVersion As String

        ' GetVersionInfo needs the file to exist and throws otherwise, so this line also fails
        ' early for a missing file.
        Dim myVersion As FileVersionInfo = FileVersionInfo.GetVersionInfo(m_DBFile)

        Dim MyFile1 As FileStream
        Dim MyReader As BinaryReader

        MyFile1 = New FileStream(m_DBFile, FileMode.Open, FileAccess.Read)
        MyReader = New BinaryReader(MyFile1)

        ' Reads the first 24 characters of the file. The branches below look only at character 1
        ' and character 21 (Mid positions are 1-based) to choose a label.
        Header = New String(MyReader.ReadChars(24))

        MyReader.Close()
        MyFile1.Close()

        If "" & Chr(1) = Mid(Header, 1, 1) Then
            AccVersion = "Access 2"
        ElseIf "" & Chr(0) = Mid(Header, 21, 1) Then
            AccVersion = "Access 97"
        ElseIf "" & Chr(1) = Mid(Header, 21, 1) Then
            AccVersion = "Access 2000/2002"
        Else
            AccVersion = "Don't Know"
        End If

    End Sub

    ''' <summary>
    ''' Empties the two tables that IsEmptyDB expects to hold default rows, so a database that
    ''' passed IsEmptyDB before this call fails it afterwards.
    ''' </summary>
    Public Sub ClearDefaultEntries()
        SQLQuery("DELETE FROM Divetype")
        SQLQuery("DELETE FROM Personal")
    End Sub

    ''' <summary>
    ''' Writes only the template for the current type; templates for other types keep whatever they
    ''' held before.
    ''' </summary>
    Private Sub SetConnString()
        Select Case m_DBType
            Case DBTypes.AccessDB
                m_ConnStrOle = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=%DBFILE%;Jet OLEDB:Database Password=%DBPASSWORD%"
            Case DBTypes.SqlServerFile
                ' SqlServerFile defaults to a SQLEXPRESS user instance and switches to LocalDB
                ' only when SQLVersion is Ver2012.
                m_ConnStrSql = "Data Source=.\SQLEXPRESS;AttachDbFilename=%DBFILE%;Integrated Security=True;User Instance=True"
                If m_SQLVersion = eSQLVersion.Ver2012 Then
                    m_ConnStrSql = "Data Source=(LocalDB)\v11.0;AttachDbFilename=%DBFILE%;Integrated Security=True"
                End If
            Case DBTypes.SqlServerDB
                ' OpenDB never reads this SqlServerDB template, because that branch builds its
                ' string with SqlConnectionStringBuilder.
                m_ConnStrSql = "Data Source=.\SQLEXPRESS;AttachDbFilename=%DBFILE%;Integrated Security=True;User Instance=True"
            Case DBTypes.MySqlDB
                m_ConnStrMySql = "Driver={MySQL ODBC %VERSION% Driver};Server=%DBSERVER%;Database=%DBNAME%;UID=%DBUSER%;PWD=%DBPASSWORD%;Options=3"
            Case DBTypes.SQLiteDB
                m_ConnStrSqlite = "Data Source=%DBFILE%;"
            Case DBTypes.SqlServerCE
                m_ConnStrOle = "Provider=Microsoft.SQLSERVER.CE.OLEDB.%VERSION%;Data Source=%DBFILE%;SSCE:Database Password=%DBPASSWORD%"
        End Select
    End Sub

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Builds the Access template, because m_DBType defaults to AccessDB.
    ''' </summary>
    Public Sub New()
        ' Set connection strings
        SetConnString()
    End Sub

    Public Sub New(ByVal DatabaseType As DBTypes)
        Me.New() 'call the default constructor 
        ' Assigns the field instead of the DBType property, then calls SetConnString itself, so
        ' the template for the chosen type is built once more after the Access one made by the
        ' default constructor.
        m_DBType = DatabaseType
        SetConnString()
    End Sub


#End Region

End Class
