Imports System.Collections.Concurrent
Imports System.Configuration
Imports Zallevia.Framework.DataServices

Namespace BusinessLogic

    ''' <summary>
    ''' Holds one loaded copy of some metadata per database, so that every user of the same database shares it.
    ''' A database is told apart by its connection string (with |DataDirectory| expanded) and the user's entities database.
    ''' </summary>
    Friend NotInheritable Class MetadataStore(Of T)

#Region " Private Variables "
        Private ReadOnly m_Items As New ConcurrentDictionary(Of String, T)
        Private ReadOnly m_Load As Func(Of UserCredentials, T)
#End Region

#Region " Constructor "
        Public Sub New(ByVal Load As Func(Of UserCredentials, T))
            m_Load = Load
        End Sub
#End Region

#Region " Public Methods "
        ''' <summary>The metadata of the user's database, loaded on first use or when Refresh is set.</summary>
        Public Function [Get](ByVal Credentials As UserCredentials, Optional ByVal Refresh As Boolean = False) As T
            Dim setting As ConnectionStringSettings = ConfigurationManager.ConnectionStrings(DataAction.ConnectionSettingName)
            Dim connection As String = If(setting Is Nothing, "", setting.ConnectionString)
            connection = connection.Replace("|DataDirectory|", Convert.ToString(AppDomain.CurrentDomain.GetData("DataDirectory")))
            Dim key As String = connection & "|" & Credentials.EntitiesDatabase
            If Refresh Then m_Items.TryRemove(key, Nothing)
            Dim loaded As T = Nothing
            If m_Items.TryGetValue(key, loaded) Then Return loaded
            Return m_Items.GetOrAdd(key, m_Load(Credentials))
        End Function
#End Region

    End Class

    ''' <summary>Reads metadata column values, with NULL as "", 0 or False.</summary>
    Friend Module MetadataValues

#Region " Friend Methods "
        Friend Function Text(ByVal Value As Object) As String
            If Value Is Nothing OrElse IsDBNull(Value) Then Return ""
            Return Value.ToString()
        End Function

        Friend Function Number(ByVal Value As Object) As Long
            If Value Is Nothing OrElse IsDBNull(Value) Then Return 0
            Return CLng(Value)
        End Function

        Friend Function Flag(ByVal Value As Object) As Boolean
            If Value Is Nothing OrElse IsDBNull(Value) Then Return False
            Return CBool(Value)
        End Function

        ''' <summary>The enum member named by the value (any case), else the enum's zero member.</summary>
        Friend Function Member(Of T As Structure)(ByVal Value As Object) As T
            Dim result As T
            [Enum].TryParse(Text(Value).Trim(), True, result)
            Return result
        End Function
#End Region

    End Module

End Namespace
