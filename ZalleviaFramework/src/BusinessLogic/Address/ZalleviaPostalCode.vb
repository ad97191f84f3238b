Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices

Namespace BusinessLogic.Address

    ''' <summary>The window that lets the user pick one of several postal-code matches.</summary>
    Public Interface IZalleviaPostalCodeMultipleSelectGUI
        ''' <summary>Shows the matches (rows of PostalCodes with the country's name in CountryName); the chosen row's index, or -1.</summary>
        Function SelectPostalCode(ByVal Matches As DataTable) As Integer
    End Interface

    ''' <summary>Countries of the application's database (table Countries).</summary>
    Public Class AddressInfo

#Region " Private Variables "
        Private ReadOnly m_App As ZalleviaApplication
#End Region

#Region " Constructor "
        Public Sub New(ByVal App As ZalleviaApplication)
            m_App = App
        End Sub
#End Region

#Region " Public Methods "
        ''' <summary>The two-letter ISO code of the country named (or coded) so; "" for an unknown country.</summary>
        Public Function GetISOCode(ByVal Country As String) As String
            Dim da As New DataAction(m_App.UserCredentials)
            Dim dt As DataTable = da.GetDataTableParametrized("SELECT ISOCode FROM " & m_App.UserCredentials.EntitiesDatabase & "..Countries WHERE Name = @Country OR ISOCode = @Country",
                                                               CommandType.Text, {da.GetDataParameter("@Country", SqlDbType.NVarChar, Country)})
            Return If(dt.Rows.Count = 0, "", Convert.ToString(dt.Rows(0)("ISOCode")))
        End Function
#End Region

    End Class

    ''' <summary>Looks postal codes up in the PostalCodes table.</summary>
    Public Class ZalleviaPostalCode

#Region " Private Variables "
        Private ReadOnly m_Credentials As UserCredentials
#End Region

#Region " Constructor "
        Public Sub New(ByVal Credentials As UserCredentials)
            m_Credentials = Credentials
        End Sub
#End Region

#Region " Public Methods "
        ''' <summary>
        ''' Fills the place of the postal code (in the country of ISOCode, or any country when it is ""), and PostalCode
        ''' as the table writes it. Several matches are shown in SelectGUI when ShowSelection is set; False when nothing
        ''' (or no choice) was found.
        ''' </summary>
        Public Function GetPostalCodeInfo(ByRef PostalCode As String, ByVal ISOCode As String, ByRef City As String, ByRef State As String, ByRef AreaCode As String,
                                          ByRef StateName As String, ByRef County As String, ByRef CountyFIPS As String, ByRef StateFIPS As String, ByRef Latitude As String,
                                          ByRef Longitude As String, ByRef TimeZone As String, ByRef DaylightSaving As String, ByRef Elevation As String, ByRef USCongress As String,
                                          ByRef Country As String, ByVal ShowSelection As Boolean, ByVal SelectGUI As IZalleviaPostalCodeMultipleSelectGUI) As Boolean
            Dim da As New DataAction(m_Credentials)
            Dim db As String = m_Credentials.EntitiesDatabase
            Dim params As New List(Of IDataParameter) From {da.GetDataParameter("@PostalCode", SqlDbType.NVarChar, PostalCode.Trim())}
            Dim sql As String = "SELECT * FROM " & db & "..PostalCodes WHERE PostalCode = @PostalCode"
            If Not String.IsNullOrEmpty(ISOCode) Then
                sql &= " AND ISOCode = @ISOCode"
                params.Add(da.GetDataParameter("@ISOCode", SqlDbType.NVarChar, ISOCode))
            End If
            Dim matches As DataTable = da.GetDataTableParametrized(sql & " ORDER BY ISOCode, City", CommandType.Text, params.ToArray())
            If matches.Rows.Count = 0 Then Return False
            matches.Columns.Add("CountryName", GetType(String))
            For Each match As DataRow In matches.Rows
                Dim names As DataTable = da.GetDataTableParametrized("SELECT Name FROM " & db & "..Countries WHERE ISOCode = @ISOCode", CommandType.Text,
                                                                       {da.GetDataParameter("@ISOCode", SqlDbType.NVarChar, match("ISOCode"))})
                If names.Rows.Count > 0 Then match("CountryName") = names.Rows(0)("Name")
            Next
            Dim chosen As Integer = 0
            If matches.Rows.Count > 1 Then
                If Not ShowSelection OrElse SelectGUI Is Nothing Then Return False
                chosen = SelectGUI.SelectPostalCode(matches)
                If chosen < 0 Then Return False
            End If
            Dim row As DataRow = matches.Rows(chosen)
            PostalCode = Convert.ToString(row("PostalCode"))
            City = Convert.ToString(row("City"))
            State = Convert.ToString(row("State"))
            AreaCode = Convert.ToString(row("AreaCode"))
            StateName = Convert.ToString(row("StateName"))
            County = Convert.ToString(row("County"))
            CountyFIPS = Convert.ToString(row("CountyFIPS"))
            StateFIPS = Convert.ToString(row("StateFIPS"))
            Latitude = Convert.ToString(row("Latitude"))
            Longitude = Convert.ToString(row("Longitude"))
            TimeZone = Convert.ToString(row("TimeZone"))
            DaylightSaving = Convert.ToString(row("DaylightSaving"))
            Elevation = Convert.ToString(row("Elevation"))
            USCongress = Convert.ToString(row("USCongress"))
            Country = Convert.ToString(row("CountryName"))
            Return True
        End Function
#End Region

    End Class

End Namespace
