' Stands in for the Zallevia sign-in service, which is not part of this build: it shows no dialog, checks no
' password or licence, and returns the user named in the program's appSettings (Zallevia.UserID,
' Zallevia.SQLLogin, Zallevia.CultureID, Zallevia.EntitiesDatabase).
Imports System.Configuration
Imports Zallevia.Framework.DataServices

Namespace Global.Zallevia.Framework.LoginServices

    Public Class ZalleviaLogin

        ''' <summary>The credentials of the user named in the settings.</summary>
        Public Function Login() As UserCredentials
            Dim settings As Specialized.NameValueCollection = ConfigurationManager.AppSettings
            Return New UserCredentials With {
                .ZalleviaUserID = CLng(Val(settings("Zallevia.UserID"))),
                .SQLLogin = settings("Zallevia.SQLLogin"),
                .CultureID = CLng(Val(settings("Zallevia.CultureID"))),
                .EntitiesDatabase = settings("Zallevia.EntitiesDatabase")}
        End Function

    End Class

End Namespace
