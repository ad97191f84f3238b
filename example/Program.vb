Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.LoginServices

''' <summary>
''' The host application's part, and no more: signs in, creates the application object and opens a record form for
''' the command line given as the argument ("Contacts|OPEN:1", the default, "Contacts|PARAMS(Name=Ann)", ...), or runs a
''' wizard from the database ("WIZARD:1").
''' </summary>
Public Module Program

#Region " Public Methods "
    Public Sub Main(ByVal Args As String())
        System.Windows.Forms.Application.EnableVisualStyles()
        Dim credentials As UserCredentials = New ZalleviaLogin().Login()
        Dim app As New ZalleviaApplication(credentials)
        Dim command As String = If(Args.Length > 0, Args(0), "Contacts|OPEN:1")
        If command.StartsWith("WIZARD:", StringComparison.OrdinalIgnoreCase) Then
            System.Windows.Forms.Application.Run(New WizardForm(app, CLng(command.Substring(7))))
        Else
            Dim form As RecordForm = RecordForm.Create(app, command)
            If form IsNot Nothing Then System.Windows.Forms.Application.Run(form)
        End If
    End Sub
#End Region

End Module
