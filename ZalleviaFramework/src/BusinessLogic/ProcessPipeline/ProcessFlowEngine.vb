Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement

Namespace BusinessLogic.ProcessPipeline

    Public Module ProcessPipelineConstants

#Region " Constants "
        ''' <summary>What a step's Run returns when it did its work.</summary>
        Public Const CONST_STR_SUCCESS As String = "SUCCESS"
        ''' <summary>What a step's Run returns when it could not.</summary>
        Public Const CONST_STR_FAILURE As String = "FAILURE"
#End Region

    End Module

    ''' <summary>One step of a process flow, created by assembly and type name from the flow's metadata.</summary>
    Public Interface IProcessComponent
        Sub Config(ByVal ApplicationObject As ZalleviaApplication)
        ReadOnly Property Properties As ZalleviaProperties
        ''' <summary>Does the step's work and returns its result code (CONST_STR_SUCCESS, CONST_STR_FAILURE or another).</summary>
        Function Run() As String
    End Interface

    Public Class ProcessFlowResult

#Region " Private Variables "
        Private m_IsSuccess As Boolean
        Private m_ResultCode As String
        Private m_ErrorMessage As String
        Private m_UserErrorMessage As String
#End Region

#Region " Properties "
        Public Property IsSuccess() As Boolean
            Get
                Return m_IsSuccess
            End Get
            Set(ByVal Value As Boolean)
                m_IsSuccess = Value
            End Set
        End Property

        ''' <summary>The result code of the step that ended the flow.</summary>
        Public Property ResultCode() As String
            Get
                Return m_ResultCode
            End Get
            Set(ByVal Value As String)
                m_ResultCode = Value
            End Set
        End Property

        Public Property ErrorMessage() As String
            Get
                Return m_ErrorMessage
            End Get
            Set(ByVal Value As String)
                m_ErrorMessage = Value
            End Set
        End Property

        Public Property UserErrorMessage() As String
            Get
                Return m_UserErrorMessage
            End Get
            Set(ByVal Value As String)
                m_UserErrorMessage = Value
            End Set
        End Property
#End Region

    End Class

    ''' <summary>
    ''' Runs a process flow: its steps (table ProcessFlowSteps) in Sequence order, each given the context's properties,
    ''' the extra ones passed in and its own (ProcessFlowStepProperties). A step's result picks the next step through
    ''' ProcessFlowStepResults (NextSequence 0 ends the flow); without a row SUCCESS goes on to the following step and
    ''' any other result ends the flow unsuccessfully.
    ''' </summary>
    Public NotInheritable Class ProcessFlowEngine

#Region " Constructor "
        Private Sub New()
        End Sub
#End Region

#Region " Public Methods "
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
                    Dim contextProperties As ZalleviaProperties = Nothing
                    If Context IsNot Nothing Then contextProperties = Context.Properties
                    CopyProperties(contextProperties, component.Properties)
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
                    i = IndexOfSequence(steps, nextSequence)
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
#End Region

#Region " Private Methods "
        Private Shared Sub CopyProperties(ByVal Source As ZalleviaProperties, ByVal Target As ZalleviaProperties)
            If Source Is Nothing Then Return
            For i As Integer = 0 To Source.Count - 1
                Target.AddProperty(Source.GetName(i), Source.Item(i))
            Next
        End Sub

        ''' <summary>The index of the step with that Sequence among the steps (as DataTable.Select gives them), or -1.</summary>
        Private Shared Function IndexOfSequence(ByVal Steps As DataTable, ByVal Sequence As Integer) As Integer
            Dim rows As DataRow() = Steps.Select()
            For i As Integer = 0 To rows.Length - 1
                If CInt(rows(i)("Sequence")) = Sequence Then Return i
            Next
            Return -1
        End Function
#End Region

    End Class

End Namespace
