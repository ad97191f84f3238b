''' <summary>
''' Provides information on how to proceed when a page change request is issued during
''' a Wizard operation. ResultCode specifies how to handle the page change request.
''' </summary>
''' <remarks></remarks>
Public Class WizardPageResult
    ''' <summary>
    ''' True if value in UserMessage should be displayed to the user via message box
    ''' </summary>
    ''' <remarks></remarks>
    Public DisplayUserMessage As Boolean = False
    ''' <summary>
    ''' Determines how to proceed with the pending page change -- from Continue to Cancel the wizard, etc.
    ''' </summary>
    ''' <remarks></remarks>
    Public Result As ResultCode = ResultCode.NoPageChange

    ''' <summary>
    ''' A page code to go to if Result is specified as ResultCode.ContinueToSpecifiedPage 
    ''' </summary>
    ''' <remarks></remarks>
    Public GoToPageCode As String = ""

    ''' <summary>
    ''' Optional message to display to the user via message box if their value is not empty
    ''' </summary>
    ''' <remarks></remarks>
    Public UserMessage As String = ""

End Class
