''' <summary>
''' Maps a type name to an ExtendedType value, ignoring case because the input is upper-cased before
''' matching; for example "smalldatetime" becomes "SMALLDATETIME" and returns DateTime. Some values
''' have more than one name: ZIPCODE and POSTALCODE, DATETIME and SMALLDATETIME, and the
''' repository-object pair. "FILE FOLDER" must contain its space. Any unknown name returns
''' ExtendedType.Null. The private constructor leaves the shared function as the only way to use the
''' class.
''' </summary>
Friend NotInheritable Class ConvertExtendedType
    Private Sub New()
    End Sub

    Friend Shared Function StringToExtendedType(ByVal str As String) As ExtendedType
        Select Case UCase(str)
            Case "AREACODE"
                Return ExtendedType.AreaCode
            Case "CITY"
                Return ExtendedType.City
            Case "COUNTY"
                Return ExtendedType.County
            Case "COUNTRY"
                Return ExtendedType.Country
            Case "DATETIME", "SMALLDATETIME"
                Return ExtendedType.DateTime
            Case "EMAIL"
                Return ExtendedType.Email
            Case "FILE"
                Return ExtendedType.File
            Case "FILE FOLDER"
                Return ExtendedType.FileFolder
            Case "CGIREPOSITORYOBJECT", "REPOSITORYOBJECT"
                Return ExtendedType.RepositoryObject
            Case "STATE"
                Return ExtendedType.State
            Case "USCONGRESS"
                Return ExtendedType.USCongress
            Case "WEBURL"
                Return ExtendedType.WebUrl
            Case "ZIPCODE"
                Return ExtendedType.PostalCode
            Case "POSTALCODE"
                Return ExtendedType.PostalCode
            Case "PASSWORD"
                Return ExtendedType.Password
            Case Else
                Return ExtendedType.Null
        End Select
    End Function

End Class
