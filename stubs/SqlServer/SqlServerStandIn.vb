' Stands in for Microsoft SQL Server and its ADO.NET provider (System.Data.SqlClient), which cannot be had here:
' a small in-memory database exposed as an ADO.NET provider. It runs the T-SQL that the framework sends
' (see Batch.vb for the subset) over DataTables, and the stored procedures that the code calls are VB code in
' Procedures/*.vb that compute their answers from the tables.
'
' Registration (App.config):
'   <system.data><DbProviderFactories>
'     <add name="SQL Server stand-in" invariant="Zallevia.SqlServerStandIn" description="In-memory SQL Server stand-in"
'          type="SqlServerStandIn.StandInFactory, SqlServerStandIn" />
'   </DbProviderFactories></system.data>
'   <connectionStrings>
'     <add name="Zallevia" providerName="Zallevia.SqlServerStandIn"
'          connectionString="Database Files=database;Data File=|DataDirectory|/Zallevia.data.xml" />
'   </connectionStrings>
'
' Connection-string keys (relative paths are taken from the program's folder):
'   Database Files  folder of the *.sql files that build the database when there is no data file yet; they run in
'                   file-name order, each split into batches at "GO" lines. They hold CREATE TABLE name (col type
'                   [IDENTITY(1,1)] [PRIMARY KEY] [NOT NULL|NULL] [DEFAULT literal], ...), INSERT INTO name (cols)
'                   VALUES (...), (...) and CREATE VIEW name AS SELECT ... (a view is expanded when selected from).
'   Data File       the data file: the whole database as DataSet XML with its schema (views are kept as the
'                   DataSet's extended properties "View:<NAME>"). |DataDirectory| in it stands for the AppDomain's
'                   "DataDirectory" value (else the program's folder). Open loads it when it exists, else builds it
'                   from the .sql files; every committed write saves it again, so saved records are there on the
'                   next start. The process keeps the last opened database in memory.
'
' Stored procedures: a Public Shared Function of Partial Class Procedures named like the procedure (the name is
' matched ignoring case; the database and owner parts of db..sp and db.dbo.sp are ignored). Its first parameter
' is the Database; the others are the procedure's parameters, bound by name (@Name=value) or by position and
' converted to the declared types (NULL gives Nothing; a missing one without Optional is an error). It returns a
' DataTable (one result set), DataTable() or DataSet (several), or Nothing (none). Db.Query runs SQL with
' parameters inside the procedure (writes made through it are saved). Put each area's procedures in
' Procedures/<Area>.vb, e.g.
'
'   Partial Public Class Procedures
'       Public Shared Function spGetThing(ByVal Db As Database, ByVal ID As Long) As DataTable
'           Return Db.Query("SELECT * FROM Things WHERE ID = @ID", "@ID", ID)
'       End Function
'   End Class
Imports System.Data.Common
Imports System.IO

Namespace SqlServerStandIn

    Public NotInheritable Class StandInFactory
        Inherits DbProviderFactory

        Public Shared ReadOnly Instance As New StandInFactory()

        Public Overrides Function CreateConnection() As DbConnection
            Return New StandInConnection()
        End Function

        Public Overrides Function CreateCommand() As DbCommand
            Return New StandInCommand()
        End Function

        Public Overrides Function CreateParameter() As DbParameter
            Return New StandInParameter()
        End Function

        Public Overrides Function CreateDataAdapter() As DbDataAdapter
            Return New StandInDataAdapter()
        End Function
    End Class

    Public Class StandInConnection
        Inherits DbConnection

        Private m_oDb As Database
        Private m_sDataFile As String = ""
        Friend Transaction As StandInTransaction

        Public Overrides Property ConnectionString As String = ""

        Public Overrides ReadOnly Property Database As String
            Get
                Return ""
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return m_sDataFile
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                Return "SQL Server stand-in"
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return If(m_oDb Is Nothing, ConnectionState.Closed, ConnectionState.Open)
            End Get
        End Property

        Public Overrides Sub Open()
            Dim keys As New DbConnectionStringBuilder() With {.ConnectionString = ConnectionString}
            Dim baseDir As String = AppDomain.CurrentDomain.BaseDirectory
            Dim dataDir As String = If(TryCast(AppDomain.CurrentDomain.GetData("DataDirectory"), String), baseDir)
            m_sDataFile = Path.GetFullPath(Path.Combine(baseDir, CStr(keys("Data File")).Replace("|DataDirectory|", dataDir)))
            m_oDb = SqlServerStandIn.Database.Open(Path.Combine(baseDir, CStr(keys("Database Files"))), m_sDataFile)
        End Sub

        Public Overrides Sub Close()
            If Transaction IsNot Nothing Then Transaction.Rollback()
            m_oDb = Nothing
        End Sub

        Public Overrides Sub ChangeDatabase(ByVal databaseName As String)
        End Sub

        Protected Overrides Function BeginDbTransaction(ByVal isolationLevel As IsolationLevel) As DbTransaction
            Transaction = New StandInTransaction(Me, m_oDb)
            Return Transaction
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New StandInCommand() With {.Connection = Me}
        End Function

        ''' <summary>Runs a batch; outside a transaction its writes are saved at once.</summary>
        Friend Function Execute(ByVal SQL As String, ByVal Parameters As IEnumerable) As Batch
            If m_oDb Is Nothing Then Throw New InvalidOperationException("The connection is not open.")
            SyncLock m_oDb
                Dim b As New Batch(m_oDb, SQL, Parameters.Cast(Of DbParameter)().ToList())
                Try
                    b.Run()
                Finally
                    If Transaction Is Nothing AndAlso m_oDb.Dirty Then m_oDb.Save()
                End Try
                Return b
            End SyncLock
        End Function
    End Class

    ''' <summary>Commit keeps the changes (and saves them); rollback puts back the database as it was at the start.</summary>
    Public Class StandInTransaction
        Inherits DbTransaction

        Private ReadOnly m_oConnection As StandInConnection
        Private ReadOnly m_oDb As Database
        Private ReadOnly m_oSnapshot As DataSet

        Friend Sub New(ByVal Connection As StandInConnection, ByVal Db As Database)
            m_oConnection = Connection
            m_oDb = Db
            m_oSnapshot = Db.Data.Copy()
        End Sub

        Public Overrides ReadOnly Property IsolationLevel As IsolationLevel
            Get
                Return IsolationLevel.ReadCommitted
            End Get
        End Property

        Protected Overrides ReadOnly Property DbConnection As DbConnection
            Get
                Return m_oConnection
            End Get
        End Property

        Public Overrides Sub Commit()
            m_oConnection.Transaction = Nothing
            If m_oDb.Dirty Then m_oDb.Save()
        End Sub

        Public Overrides Sub Rollback()
            m_oConnection.Transaction = Nothing
            m_oDb.Data = m_oSnapshot
            m_oDb.Dirty = False
        End Sub
    End Class

    Public Class StandInCommand
        Inherits DbCommand

        Public Overrides Property CommandText As String = ""
        Public Overrides Property CommandTimeout As Integer = 30
        Public Overrides Property CommandType As CommandType = CommandType.Text
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource
        Protected Overrides Property DbConnection As DbConnection
        Protected Overrides Property DbTransaction As DbTransaction
        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection = New StandInParameterCollection()

        Public Overrides Sub Cancel()
        End Sub

        Public Overrides Sub Prepare()
        End Sub

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return New StandInParameter()
        End Function

        Private Function Execute() As Batch
            Return DirectCast(DbConnection, StandInConnection).Execute(CommandText, Parameters)
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Return Execute().RowsAffected
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Dim results As List(Of DataTable) = Execute().Results
            If results.Count = 0 OrElse results(0).Rows.Count = 0 Then Return Nothing
            Return results(0).Rows(0)(0)
        End Function

        Protected Overrides Function ExecuteDbDataReader(ByVal behavior As CommandBehavior) As DbDataReader
            Dim results As List(Of DataTable) = Execute().Results
            ' A batch without result sets gives a reader over one empty result, which Fill skips.
            If results.Count = 0 Then results.Add(New DataTable())
            Return New DataTableReader(results.ToArray())
        End Function
    End Class

    Public Class StandInParameter
        Inherits DbParameter

        Public Overrides Property DbType As DbType = DbType.String
        Public Overrides Property Direction As ParameterDirection = ParameterDirection.Input
        Public Overrides Property IsNullable As Boolean
        Public Overrides Property ParameterName As String = ""
        Public Overrides Property Size As Integer
        Public Overrides Property SourceColumn As String = ""
        Public Overrides Property SourceColumnNullMapping As Boolean
        Public Overrides Property SourceVersion As DataRowVersion = DataRowVersion.Current
        Public Overrides Property Value As Object

        Public Overrides Sub ResetDbType()
            DbType = DbType.String
        End Sub
    End Class

    Public Class StandInParameterCollection
        Inherits DbParameterCollection

        Private ReadOnly m_cItems As New List(Of DbParameter)

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return m_cItems.Count
            End Get
        End Property

        Public Overrides ReadOnly Property SyncRoot As Object
            Get
                Return m_cItems
            End Get
        End Property

        Public Overrides Function Add(ByVal value As Object) As Integer
            m_cItems.Add(DirectCast(value, DbParameter))
            Return m_cItems.Count - 1
        End Function

        Public Overrides Sub AddRange(ByVal values As Array)
            For Each p As Object In values
                Add(p)
            Next
        End Sub

        Public Overrides Sub Clear()
            m_cItems.Clear()
        End Sub

        Public Overrides Function Contains(ByVal value As Object) As Boolean
            Return m_cItems.Contains(TryCast(value, DbParameter))
        End Function

        Public Overrides Function Contains(ByVal value As String) As Boolean
            Return IndexOf(value) >= 0
        End Function

        Public Overrides Sub CopyTo(ByVal array As Array, ByVal index As Integer)
            DirectCast(m_cItems, ICollection).CopyTo(array, index)
        End Sub

        Public Overrides Function GetEnumerator() As IEnumerator
            Return m_cItems.GetEnumerator()
        End Function

        Protected Overrides Function GetParameter(ByVal index As Integer) As DbParameter
            Return m_cItems(index)
        End Function

        Protected Overrides Function GetParameter(ByVal parameterName As String) As DbParameter
            Return m_cItems(IndexOf(parameterName))
        End Function

        Public Overrides Function IndexOf(ByVal value As Object) As Integer
            Return m_cItems.IndexOf(TryCast(value, DbParameter))
        End Function

        Public Overrides Function IndexOf(ByVal parameterName As String) As Integer
            Return m_cItems.FindIndex(Function(p) String.Equals(p.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Overrides Sub Insert(ByVal index As Integer, ByVal value As Object)
            m_cItems.Insert(index, DirectCast(value, DbParameter))
        End Sub

        Public Overrides Sub Remove(ByVal value As Object)
            m_cItems.Remove(TryCast(value, DbParameter))
        End Sub

        Public Overrides Sub RemoveAt(ByVal index As Integer)
            m_cItems.RemoveAt(index)
        End Sub

        Public Overrides Sub RemoveAt(ByVal parameterName As String)
            m_cItems.RemoveAt(IndexOf(parameterName))
        End Sub

        Protected Overrides Sub SetParameter(ByVal index As Integer, ByVal value As DbParameter)
            m_cItems(index) = value
        End Sub

        Protected Overrides Sub SetParameter(ByVal parameterName As String, ByVal value As DbParameter)
            m_cItems(IndexOf(parameterName)) = value
        End Sub
    End Class

    Public Class StandInDataAdapter
        Inherits DbDataAdapter
    End Class

End Namespace
