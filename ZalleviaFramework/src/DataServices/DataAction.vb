Imports System.Configuration
Imports System.Data.Common

Namespace DataServices

    ''' <summary>
    ''' Runs SQL for a user through ADO.NET. The provider and the connection string come from the connection
    ''' string setting named "Zallevia" (provider System.Data.SqlClient when none is named).
    ''' </summary>
    Public Class DataAction
        Implements IZalleviaDataAction

#Region " Private Variables "
        ''' <summary>
        ''' Also read by the metadata store when it builds its cache key, so both read the same
        ''' connection string setting.
        ''' </summary>
        Public Const ConnectionSettingName As String = "Zallevia"
        ''' <summary>
        ''' Shared by all instances and threads and guarded by SyncLock on itself. Its key is the
        ''' connection string, a line feed, then the exact SQL text, so the same statement against
        ''' another connection string gets its own entry.
        ''' </summary>
        Private Shared ReadOnly s_Cache As New Dictionary(Of String, DataSet)

        Private ReadOnly m_oCredentials As UserCredentials
        Private ReadOnly m_oFactory As DbProviderFactory
        ''' <summary>
        ''' Stays Nothing when the "Zallevia" setting is absent; OpenConnection then assigns Nothing
        ''' as the connection string.
        ''' </summary>
        Private ReadOnly m_sConnectionString As String
        ''' <summary>
        ''' Set only between BeginTransaction and CommitTransaction or RollbackTransaction. While
        ''' set, Run sends every statement through this connection and transaction instead of
        ''' opening its own.
        ''' </summary>
        Private m_oConnection As DbConnection
        Private m_oTransaction As DbTransaction
#End Region

#Region " Constructor "
        Public Sub New(ByVal Credentials As UserCredentials)
            m_oCredentials = Credentials
            Dim setting As ConnectionStringSettings = ConfigurationManager.ConnectionStrings(ConnectionSettingName)
            Dim provider As String = "System.Data.SqlClient"
            If setting IsNot Nothing Then
                m_sConnectionString = setting.ConnectionString
                If Not String.IsNullOrEmpty(setting.ProviderName) Then provider = setting.ProviderName
            End If
            ' Throws here, when the object is built, if the provider name is not registered with
            ' DbProviderFactories.
            m_oFactory = DbProviderFactories.GetFactory(provider)
        End Sub
#End Region

#Region " Properties "
        Public ReadOnly Property UserCredentials As UserCredentials
            Get
                Return m_oCredentials
            End Get
        End Property
#End Region

#Region " Public Methods "
        ''' <summary>Empties the shared result cache.</summary>
        Public Shared Sub ClearCache()
            ' Run also calls this before any statement that does not begin with SELECT, so any
            ' write empties the cache for every user of the process.
            SyncLock s_Cache
                s_Cache.Clear()
            End SyncLock
        End Sub

        ''' <summary>
        ''' The cache setting decides both the read and the write. UseCache and BaseTables answer a
        ''' hit from the cache. RefreshData always runs the SQL and replaces the entry. BypassCache
        ''' runs it and leaves the cache alone. For example, with UseCache, a first call runs and
        ''' stores the result; a second call with the same text returns a copy without touching the
        ''' database.
        ''' </summary>
        Public Function GetDataSet(ByVal SQL As String, Optional ByVal CacheSetting As IZalleviaDataAction.DSLCacheSetting = IZalleviaDataAction.DSLCacheSetting.BypassCache) As DataSet Implements IZalleviaDataAction.GetDataSet
            Dim key As String = m_sConnectionString & ControlChars.Lf & SQL
            Dim cached As DataSet = Nothing
            If CacheSetting = IZalleviaDataAction.DSLCacheSetting.UseCache OrElse CacheSetting = IZalleviaDataAction.DSLCacheSetting.BaseTables Then
                SyncLock s_Cache
                    ' A copy is handed out so that changes the caller makes never reach the cached
                    ' set.
                    If s_Cache.TryGetValue(key, cached) Then Return cached.Copy()
                End SyncLock
            End If
            Dim ds As DataSet = Fill(SQL, CommandType.Text, Nothing)
            If CacheSetting <> IZalleviaDataAction.DSLCacheSetting.BypassCache Then
                SyncLock s_Cache
                    ' The stored copy is separate from the returned set, so later edits by this
                    ' caller do not alter the cache either.
                    s_Cache(key) = ds.Copy()
                End SyncLock
            End If
            Return ds
        End Function

        Public Function GetDataTable(ByVal SQL As String, Optional ByVal CacheSetting As IZalleviaDataAction.DSLCacheSetting = IZalleviaDataAction.DSLCacheSetting.BypassCache) As DataTable Implements IZalleviaDataAction.GetDataTable
            Return FirstTable(GetDataSet(SQL, CacheSetting))
        End Function

        ''' <summary>
        ''' Never reads or fills the cache, but Run may still empty it when the statement is not a
        ''' SELECT.
        ''' </summary>
        Public Function GetDataTableParametrized(ByVal SQL As String, ByVal CommandType As CommandType, ByVal Parameters As IDataParameter()) As DataTable
            Return FirstTable(Fill(SQL, CommandType, Parameters))
        End Function

        Public Function ExecuteScalar(ByVal SQL As String, Optional ByVal CacheSetting As IZalleviaDataAction.DSLCacheSetting = IZalleviaDataAction.DSLCacheSetting.BypassCache) As Object Implements IZalleviaDataAction.ExecuteScalar
            Dim dt As DataTable = GetDataTable(SQL, CacheSetting)
            ' Nothing for no rows or no columns; a NULL in the first cell comes back as
            ' DBNull.Value, not Nothing.
            If dt.Rows.Count = 0 OrElse dt.Columns.Count = 0 Then Return Nothing
            Return dt.Rows(0)(0)
        End Function

        Public Function ExecuteNonQuery(ByVal SQL As String) As Integer Implements IZalleviaDataAction.ExecuteNonQuery
            Return ExecuteNonQueryParametrized(SQL, CommandType.Text, Nothing)
        End Function

        ''' <summary>Runs a statement; output parameters get their values back.</summary>
        Public Function ExecuteNonQueryParametrized(ByVal SQL As String, ByVal CommandType As CommandType, ByVal Parameters As IDataParameter()) As Integer
            Return Run(SQL, CommandType, Parameters, Nothing)
        End Function

        Public Function GetDataParameter(ByVal Name As String, ByVal Type As SqlDbType, Optional ByVal Value As Object = Nothing) As IDataParameter
            Dim p As DbParameter = m_oFactory.CreateParameter()
            p.ParameterName = Name
            ' A throwaway SqlParameter maps the SqlDbType to the provider-neutral DbType, e.g.
            ' BigInt to Int64 and NVarChar to String.
            p.DbType = New SqlClient.SqlParameter(Name, Type).DbType
            ' A Nothing value becomes DBNull so the parameter sends SQL NULL. A boxed False or 0
            ' is not Nothing and is sent as it is.
            p.Value = If(Value, DBNull.Value)
            Return p
        End Function

        Public Sub BeginTransaction()
            ' A second BeginTransaction is ignored, and the first transaction stays in force.
            If m_oTransaction IsNot Nothing Then Return
            m_oConnection = OpenConnection()
            m_oTransaction = m_oConnection.BeginTransaction()
        End Sub

        Public Sub CommitTransaction()
            EndTransaction(True)
        End Sub

        Public Sub RollbackTransaction()
            EndTransaction(False)
        End Sub

        Public Function InTransaction() As Boolean
            Return m_oTransaction IsNot Nothing
        End Function
#End Region

#Region " Private Methods "
        Private Sub EndTransaction(ByVal Commit As Boolean)
            If m_oTransaction Is Nothing Then Return
            Try
                ' Whether the commit or rollback succeeds or throws, the Finally block drops the
                ' transaction and closes the connection, so the next statement opens a fresh
                ' connection outside any transaction.
                If Commit Then m_oTransaction.Commit() Else m_oTransaction.Rollback()
            Finally
                m_oTransaction = Nothing
                m_oConnection.Dispose()
                m_oConnection = Nothing
            End Try
        End Sub

        Private Function OpenConnection() As DbConnection
            Dim cn As DbConnection = m_oFactory.CreateConnection()
            cn.ConnectionString = m_sConnectionString
            cn.Open()
            Return cn
        End Function

        Private Function Fill(ByVal SQL As String, ByVal CommandType As CommandType, ByVal Parameters As IDataParameter()) As DataSet
            Dim ds As New DataSet()
            Run(SQL, CommandType, Parameters, ds)
            Return ds
        End Function

        ''' <summary>Runs the statement into Target through a data adapter, or without one when Target is Nothing.</summary>
        Private Function Run(ByVal SQL As String, ByVal CommandType As CommandType, ByVal Parameters As IDataParameter(), ByVal Target As DataSet) As Integer
            ' Tests only the leading word. "UPDATE …" and "INSERT …; SELECT SCOPE_IDENTITY()" both
            ' empty the cache; any text that begins with SELECT never does.
            If Not SQL.TrimStart().StartsWith("SELECT", StringComparison.OrdinalIgnoreCase) Then ClearCache()
            ' Reuses the transaction's connection when one is open; otherwise opens one just for
            ' this statement.
            Dim cn As DbConnection = If(m_oConnection, OpenConnection())
            Try
                Using cmd As DbCommand = cn.CreateCommand()
                    cmd.CommandText = SQL
                    cmd.CommandType = CommandType
                    ' Nothing outside a transaction, which leaves the command unenlisted.
                    cmd.Transaction = m_oTransaction
                    If Parameters IsNot Nothing Then
                        For Each p As IDataParameter In Parameters
                            cmd.Parameters.Add(p)
                        Next
                    End If
                    Try
                        ' With no target DataSet the statement runs as a non-query and returns the
                        ' affected row count.
                        If Target Is Nothing Then Return cmd.ExecuteNonQuery()
                        Dim da As DbDataAdapter = m_oFactory.CreateDataAdapter()
                        da.SelectCommand = cmd
                        ' Fill opens no new connection here, because the connection is already
                        ' open. It returns the number of rows added, and it adds no table when the
                        ' statement yields no result set.
                        Return da.Fill(Target)
                    Finally
                        ' Detaches the caller's parameter objects from this command. Output values
                        ' stay on those objects, and the objects can then be added to another
                        ' command.
                        cmd.Parameters.Clear()
                    End Try
                End Using
            Catch ex As Exception
                ' Every failure is logged before it is rethrown; Throw keeps the original stack
                ' trace.
                ExceptionManagement.ExceptionManager.Publish(ex)
                Throw
            Finally
                ' Only a connection opened for this statement is closed here; the transaction's
                ' connection stays open until EndTransaction.
                If cn IsNot m_oConnection Then cn.Dispose()
            End Try
        End Function

        Private Shared Function FirstTable(ByVal ds As DataSet) As DataTable
            ' Gives callers an empty table instead of failing when the statement produced no
            ' result set.
            If ds.Tables.Count = 0 Then Return New DataTable()
            Return ds.Tables(0)
        End Function
#End Region

    End Class

End Namespace
