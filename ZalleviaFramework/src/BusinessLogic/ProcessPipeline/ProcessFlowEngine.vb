Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement

Namespace BusinessLogic.ProcessPipeline

    Public Module ProcessPipelineConstants
        ''' <summary>What a step's Run returns when it did its work.</summary>
        Public Const CONST_STR_SUCCESS As String = "SUCCESS"
        ''' <summary>What a step's Run returns when it could not.</summary>
        Public Const CONST_STR_FAILURE As String = "FAILURE"
    End Module

    ''' <summary>One step of a process flow, created by assembly and type name from the flow's metadata.</summary>
    Public Interface IProcessComponent
        Sub Config(ByVal ApplicationObject As ZalleviaApplication)
        ReadOnly Property Properties As ZalleviaProperties
        ''' <summary>Does the step's work and returns its result code (CONST_STR_SUCCESS, CONST_STR_FAILURE or another).</summary>
        Function Run() As String
    End Interface

    Public Class ProcessFlowResult
        Public Property IsSuccess As Boolean
        ''' <summary>The result code of the step that ended the flow.</summary>
        Public Property ResultCode As String
        Public Property ErrorMessage As String
        Public Property UserErrorMessage As String
    End Class

    ''' <summary>
    ''' Runs a process flow: its steps (table ProcessFlowSteps) in Sequence order, each given the context's properties,
    ''' the extra ones passed in and its own (ProcessFlowStepProperties). A step's result picks the next step through
    ''' ProcessFlowStepResults (NextSequence 0 ends the flow); without a row SUCCESS goes on to the following step and
    ''' any other result ends the flow unsuccessfully.
    ''' </summary>
    Public NotInheritable Class ProcessFlowEngine

        Private Sub New()
        End Sub

        Public Shared Function ExecuteProcessFlow(ByVal App As ZalleviaApplication, ByVal ProcessFlowID As Long, ByVal Properties As ZalleviaProperties, ByVal Context As ZalleviaContext, ByVal PublishErrors As Boolean) As ProcessFlowResult
            Dim result As New ProcessFlowResult With {.IsSuccess = True, .ResultCode = CONST_STR_SUCCESS}
            Dim db As String = App.UserCredentials.EntitiesDatabase
            Dim da As New DataAction(App.UserCredentials)
            Dim steps As DataTable = da.GetDataTableParametrized("SELECT * FROM " & db & "..ProcessFlowSteps WHERE ProcessFlowID = @ID ORDER BY Sequence", CommandType.Text, {da.GetDataParameter("@ID", SqlDbType.BigInt, ProcessFlowID)})
            Dim i As Integer = 0
            While i < steps.Rows.Count
                Dim stepRow As DataRow = steps.Rows(i)
                Dim stepID As Long = CLng(stepRow("ID"))
                Dim code As String
                Try
                    Dim component As IProcessComponent = CType(InstanceCreator.CreateInstance(CStr(stepRow("AssemblyName")), CStr(stepRow("TypeName"))), IProcessComponent)
                    component.Config(App)
                    CopyProperties(Context?.Properties, component.Properties)
                    CopyProperties(Properties, component.Properties)
                    For Each p As DataRow In da.GetDataTableParametrized("SELECT Name, Value FROM " & db & "..ProcessFlowStepProperties WHERE StepID = @ID", CommandType.Text, {da.GetDataParameter("@ID", SqlDbType.BigInt, stepID)}).Rows
                        component.Properties.AddProperty(CStr(p("Name")), p("Value"))
                    Next
                    code = component.Run()
                Catch ex As Exception
                    If PublishErrors Then ExceptionManager.Publish(ex)
                    result.ErrorMessage = ex.Message
                    code = CONST_STR_FAILURE
                End Try
                result.ResultCode = code
                Dim nextStep As DataTable = da.GetDataTableParametrized("SELECT NextSequence FROM " & db & "..ProcessFlowStepResults WHERE StepID = @ID AND Result = @Result", CommandType.Text, {da.GetDataParameter("@ID", SqlDbType.BigInt, stepID), da.GetDataParameter("@Result", SqlDbType.NVarChar, code)})
                If nextStep.Rows.Count > 0 Then
                    Dim nextSequence As Integer = CInt(nextStep.Rows(0)(0))
                    If nextSequence = 0 Then Exit While
                    i = Array.FindIndex(steps.Select(), Function(r) CInt(r("Sequence")) = nextSequence)
                    If i < 0 Then Exit While
                ElseIf code = CONST_STR_SUCCESS Then
                    i += 1
                Else
                    result.IsSuccess = False
                    Exit While
                End If
            End While
            Return result
        End Function

        Private Shared Sub CopyProperties(ByVal Source As ZalleviaProperties, ByVal Target As ZalleviaProperties)
            If Source Is Nothing Then Return
            For i As Integer = 0 To Source.Count - 1
                Target.AddProperty(Source.GetName(i), Source.Item(i))
            Next
        End Sub

    End Class

End Namespace
