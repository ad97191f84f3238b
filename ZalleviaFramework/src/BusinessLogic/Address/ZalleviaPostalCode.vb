Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices

Namespace BusinessLogic.Address

    ''' <summary>The window that lets the user pick one of several postal-code matches.</summary>
    Public Interface IZalleviaPostalCodeMultipleSelectGUI
    End Interface

    Public Class AddressInfo

        Public Sub New(ByVal App As ZalleviaApplication)
            Throw New NotImplementedException("Postal-code look-up comes with the field-controls issue (#12).")
        End Sub

        Public Function GetISOCode(ByVal Country As String) As String
            Throw New NotImplementedException("#12")
        End Function

    End Class

    Public Class ZalleviaPostalCode

        Public Sub New(ByVal Credentials As UserCredentials)
            Throw New NotImplementedException("Postal-code look-up comes with the field-controls issue (#12).")
        End Sub

        Public Function GetPostalCodeInfo(ByRef PostalCode As String, ByVal ISOCode As String, ByRef City As String, ByRef State As String, ByRef AreaCode As String,
                                          ByRef Info1 As String, ByRef County As String, ByRef Info2 As String, ByRef Info3 As String, ByRef Info4 As String,
                                          ByRef Info5 As String, ByRef Info6 As String, ByRef Info7 As String, ByRef Info8 As String, ByRef USCongress As String,
                                          ByRef Country As String, ByVal AllowSelection As Boolean, ByVal SelectGUI As IZalleviaPostalCodeMultipleSelectGUI) As Boolean
            Throw New NotImplementedException("#12")
        End Function

    End Class

End Namespace
