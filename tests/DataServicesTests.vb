Imports Xunit
Imports Zallevia.Framework.DataServices
Imports CacheSetting = Zallevia.Framework.DataServices.IZalleviaDataAction.DSLCacheSetting

Public Class DataServicesTests

    Private ReadOnly m_oData As DataAction

    Public Sub New()
        TestDatabase.Fresh()
        m_oData = New DataAction(New UserCredentials() With {.ZalleviaUserID = 1, .EntitiesDatabase = "Zallevia"})
    End Sub

    ''' <summary>Adds a value of user 1 by a parameterised INSERT and gives its ID (SCOPE_IDENTITY in the same batch).</summary>
    Private Function AddUserValue(ByVal Name As String, ByVal Value As String) As Long
        Dim dt As DataTable = m_oData.GetDataTableParametrized("INSERT INTO Zallevia..UserValues (UserID, Name, Value) VALUES (1, @Name, @Value)" & vbCrLf & "SELECT SCOPE_IDENTITY()", CommandType.Text,
                                                               {m_oData.GetDataParameter("@Name", SqlDbType.NVarChar, Name), m_oData.GetDataParameter("@Value", SqlDbType.NVarChar, Value)})
        Return CLng(dt.Rows(0)(0))
    End Function

    Private Function Column(ByVal dt As DataTable, ByVal Name As String) As Object()
        Return dt.Rows.Cast(Of DataRow)().Select(Function(r) r(Name)).ToArray()
    End Function

    ''' <summary>ZalleviaLinkBox.ValidateHiddenFilter's statement and parameters.</summary>
    Private Function HiddenFilterCount(ByVal ID As Long, ByVal HiddenFilter As String) As Integer
        Dim params(1) As IDataParameter
        params(0) = m_oData.GetDataParameter("@COUNT", SqlDbType.Int)
        params(0).Value = 0
        params(0).Direction = ParameterDirection.Output
        params(1) = m_oData.GetDataParameter("@ID", SqlDbType.BigInt, ID)
        m_oData.ExecuteNonQueryParametrized("SELECT @COUNT = COUNT(*) FROM (SELECT TOP 1 * FROM [Zallevia].dbo.vwUserValues WHERE ID = @ID AND " & HiddenFilter & ") a", CommandType.Text, params)
        Return CInt(params(0).Value)
    End Function

    <Fact>
    Public Sub HiddenFilterCountComesBackInOutputParameter()
        Dim id As Long = AddUserValue("Colour", "Blue")
        Assert.Equal(1, HiddenFilterCount(id, "Value LIKE 'bl%' AND NOT (TextValue IS NOT NULL OR Name = 'x')"))
        Assert.Equal(0, HiddenFilterCount(id, "Value <> 'Blue'"))
    End Sub

    <Fact>
    Public Sub ListComboUnionPutsAllRowFirst()
        AddUserValue("Zeta", Nothing)
        AddUserValue("Alpha", Nothing)
        Dim sSQL As String = "SELECT ID,Name FROM Zallevia.dbo.vwUserValues ORDER BY Name ASC"
        Dim dt As DataTable = m_oData.GetDataTable("SELECT -1 'ID', '<All>' 'Name' UNION " & ControlChars.NewLine & sSQL)
        Assert.Equal(New Object() {"<All>", "Alpha", "Zeta"}, Column(dt, "Name"))
        Assert.Equal(-1, CInt(dt.Rows(0)("ID")))
    End Sub

    <Fact>
    Public Sub ProcedureCallWithNamedArguments()
        AddUserValue("OTHER", "x")
        Dim id As Long = AddUserValue("DATA_CONTROL_TOOLBAR_CONFIG", "TEXTVALUE")
        Dim dt As DataTable = m_oData.GetDataTable("Zallevia..spGetUserValue @USERID=1,@ApplicationID=-1,@Sequence=-1,@Name='DATA_CONTROL_TOOLBAR_CONFIG'")
        Assert.Equal(New Object() {CInt(id)}, Column(dt, "Id"))
    End Sub

    <Fact>
    Public Sub ExecWithParameters()
        AddUserValue("A", "1")
        AddUserValue("B", "2")
        Dim dt As DataTable = m_oData.GetDataTableParametrized("EXEC Zallevia.dbo.spGetUserValue @UserID, @AppID, @Sequence, @Name", CommandType.Text,
            {m_oData.GetDataParameter("@UserID", SqlDbType.Int, 1), m_oData.GetDataParameter("@AppID", SqlDbType.Int, -1),
             m_oData.GetDataParameter("@Sequence", SqlDbType.Int, -1), m_oData.GetDataParameter("@Name", SqlDbType.NVarChar, "B")})
        Assert.Equal(New Object() {"2"}, Column(dt, "Value"))
    End Sub

    <Fact>
    Public Sub CacheSettings()
        Const sql As String = "SELECT COUNT(*) FROM Zallevia..vwUserValues"
        Assert.Equal(0, CInt(m_oData.ExecuteScalar(sql, CacheSetting.UseCache)))
        AddUserValue("A", "1")
        Assert.Equal(1, CInt(m_oData.ExecuteScalar(sql, CacheSetting.UseCache)))
        Assert.Equal(1, CInt(m_oData.ExecuteScalar(sql, CacheSetting.BypassCache)))
        Assert.Equal(1, CInt(m_oData.ExecuteScalar(sql, CacheSetting.UseCache)))
        Assert.Equal(1, CInt(m_oData.ExecuteScalar(sql, CacheSetting.RefreshData)))
        Assert.Equal(1, CInt(m_oData.ExecuteScalar(sql, CacheSetting.UseCache)))
    End Sub

    <Fact>
    Public Sub CommittedWritesSurviveReopeningAndRolledBackOnesDoNot()
        AddUserValue("A", "auto")
        m_oData.BeginTransaction()
        AddUserValue("B", "rolled back")
        m_oData.RollbackTransaction()
        m_oData.BeginTransaction()
        AddUserValue("C", "committed")
        m_oData.CommitTransaction()
        TestDatabase.Reopen()
        Assert.Equal(New Object() {"auto", "committed"}, Column(m_oData.GetDataTable("SELECT Value FROM Zallevia..UserValues ORDER BY ID"), "Value"))
    End Sub

End Class
