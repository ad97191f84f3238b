' Stands in for a SQL Server database (see SqlServerStandIn.vb): its tables, views and stored procedures.
Imports System.Data.Common
Imports System.IO
Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Text.RegularExpressions

Namespace SqlServerStandIn

    ''' <summary>The stored procedures: Public Shared Functions added by the files in Procedures/.</summary>
    Partial Public Class Procedures
    End Class

    ''' <summary>The tables and views of one data file, kept in memory.</summary>
    Public NotInheritable Class Database

        Private Shared s_oCurrent As Database
        Private ReadOnly m_sDataFile As String
        Friend Data As DataSet
        ''' <summary>Set by every write; the data file is saved when the write is committed.</summary>
        Friend Dirty As Boolean

        ''' <summary>The database of a data file: the one in memory, else loaded from the file, else built from the .sql files.</summary>
        Friend Shared Function Open(ByVal DatabaseFiles As String, ByVal DataFile As String) As Database
            SyncLock GetType(Database)
                ' Only one database is held in memory here, so opening a different data file
                ' replaces the current one, whereas a SQL Server instance serves many databases at
                ' once.
                If s_oCurrent Is Nothing OrElse s_oCurrent.m_sDataFile <> DataFile Then s_oCurrent = New Database(DatabaseFiles, DataFile)
                Return s_oCurrent
            End SyncLock
        End Function

        Private Sub New(ByVal DatabaseFiles As String, ByVal DataFile As String)
            m_sDataFile = DataFile
            Data = New DataSet("Database")
            If File.Exists(DataFile) Then
                Data.ReadXml(DataFile, XmlReadMode.ReadSchema)
                Return
            End If
            For Each sqlFile As String In Directory.GetFiles(DatabaseFiles, "*.sql").OrderBy(Function(f) f, StringComparer.Ordinal)
                For Each sql As String In Regex.Split(File.ReadAllText(sqlFile), "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                    Call New Batch(Me, sql, New List(Of DbParameter)).Run()
                Next
            Next
            Save()
        End Sub

        Friend Sub Save()
            Directory.CreateDirectory(Path.GetDirectoryName(m_sDataFile))
            Data.WriteXml(m_sDataFile, XmlWriteMode.WriteSchema)
            Dirty = False
        End Sub

        ''' <summary>The tables, for procedures to read.</summary>
        Public ReadOnly Property Tables As DataTableCollection
            Get
                Return Data.Tables
            End Get
        End Property

        ''' <summary>
        ''' Runs SQL with parameters given as name/value pairs ("@ID", 5, ...) and returns its last result set
        ''' (Nothing when it has none).
        ''' </summary>
        Public Function Query(ByVal SQL As String, ByVal ParamArray NamesAndValues As Object()) As DataTable
            Dim params As New List(Of DbParameter)
            For i As Integer = 0 To NamesAndValues.Length - 2 Step 2
                params.Add(New StandInParameter() With {.ParameterName = CStr(NamesAndValues(i)), .Value = If(NamesAndValues(i + 1), DBNull.Value)})
            Next
            SyncLock Me
                Dim b As New Batch(Me, SQL, params)
                b.Run()
                Return b.Results.LastOrDefault()
            End SyncLock
        End Function

        Friend Function Table(ByVal Name As String) As DataTable
            If Not Data.Tables.Contains(Name) Then Throw New DataException("Invalid object name '" & Name & "'.")
            Return Data.Tables(Name)
        End Function

        Friend Property View(ByVal Name As String) As String
            Get
                Return CStr(Data.ExtendedProperties("View:" & Name.ToUpperInvariant()))
            End Get
            Set(ByVal value As String)
                Data.ExtendedProperties("View:" & Name.ToUpperInvariant()) = value
            End Set
        End Property

        ''' <summary>Runs a stored procedure from class Procedures and returns its result sets.</summary>
        Friend Function CallProcedure(ByVal Name As String, ByVal Positional As List(Of Object), ByVal Named As Dictionary(Of String, Object)) As IEnumerable(Of DataTable)
            ' Stored procedures here are .NET methods found by reflection, and their names match
            ' regardless of case whatever the collation, whereas SQL Server runs T-SQL procedures
            ' stored in the database and matches names by the database collation.
            Dim method As MethodInfo = GetType(Procedures).GetMethod(Name, BindingFlags.Public Or BindingFlags.Static Or BindingFlags.IgnoreCase)
            If method Is Nothing Then Throw New DataException("Could not find stored procedure '" & Name & "'.")
            Dim params As ParameterInfo() = method.GetParameters()
            If Positional.Count > params.Length - 1 Then Throw New DataException("Procedure or function " & Name & " has too many arguments specified.")
            For Each argName As String In Named.Keys
                If Not params.Skip(1).Any(Function(p) String.Equals(p.Name, argName, StringComparison.OrdinalIgnoreCase)) Then Throw New DataException("@" & argName & " is not a parameter for procedure " & Name & ".")
            Next
            Dim args(params.Length - 1) As Object
            args(0) = Me
            For i As Integer = 1 To params.Length - 1
                Dim p As ParameterInfo = params(i)
                Dim value As Object = Nothing
                If i <= Positional.Count Then
                    value = Positional(i - 1)
                ElseIf Not Named.TryGetValue(p.Name, value) Then
                    If Not p.IsOptional Then Throw New DataException("Procedure " & Name & " expects parameter '@" & p.Name & "', which was not supplied.")
                    value = p.DefaultValue
                End If
                If IsDBNull(value) Then value = Nothing
                If value IsNot Nothing AndAlso p.ParameterType IsNot GetType(Object) Then value = Convert.ChangeType(value, p.ParameterType, Globalization.CultureInfo.InvariantCulture)
                args(i) = value
            Next
            Dim result As Object
            Try
                result = method.Invoke(Nothing, args)
            Catch ex As TargetInvocationException
                ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
                Throw
            End Try
            If TypeOf result Is DataTable Then Return {DirectCast(result, DataTable)}
            If TypeOf result Is DataSet Then Return DirectCast(result, DataSet).Tables.Cast(Of DataTable)()
            Return If(TryCast(result, IEnumerable(Of DataTable)), New DataTable() {})
        End Function

    End Class

End Namespace
