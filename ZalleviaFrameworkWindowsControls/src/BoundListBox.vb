Option Explicit On
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports System.Windows
#Region " Application.ZalleviaApplication.GetEntityRecordSet ListBox Class "


#End Region
