Namespace DataServices

    Public Interface IZalleviaDataAction

        ''' <summary>How a read uses the shared result cache.</summary>
        Enum DSLCacheSetting
            ''' <summary>Answer a repeated statement from the cache.</summary>
            UseCache
            ''' <summary>Run the statement again and replace the cached answer.</summary>
            RefreshData
            ''' <summary>Run the statement and never cache it.</summary>
            BypassCache
            ''' <summary>Base and look-up tables: answered from the cache like UseCache.</summary>
            BaseTables
        End Enum

        Function GetDataSet(ByVal SQL As String, Optional ByVal CacheSetting As DSLCacheSetting = DSLCacheSetting.BypassCache) As DataSet
        Function GetDataTable(ByVal SQL As String, Optional ByVal CacheSetting As DSLCacheSetting = DSLCacheSetting.BypassCache) As DataTable
        Function ExecuteScalar(ByVal SQL As String, Optional ByVal CacheSetting As DSLCacheSetting = DSLCacheSetting.BypassCache) As Object
        Function ExecuteNonQuery(ByVal SQL As String) As Integer

    End Interface

End Namespace
