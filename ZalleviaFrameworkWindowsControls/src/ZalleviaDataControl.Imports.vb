Imports Zallevia.Framework.Application
Imports Zallevia.Framework.ApplicationCaching
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.DataServices.SQLClient
Imports Zallevia.Framework.WindowsControls.ISORT
Imports System.Windows.Forms

Partial Public Class ZalleviaDataControl
    Inherits System.Windows.Forms.UserControl
    Implements IDataControl
#Region " Windows Form Designs "

#End Region

End Class
