Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.ExceptionManagement
''' <summary>
''' Toolbar that opens an InformationForm for the current script type and raises CopyData with the
''' code the user picked.
''' </summary>
Public Class ScriptButtons
    Inherits System.Windows.Forms.UserControl
    Private m_oApplication As Zallevia.Framework.Application.ZalleviaApplication
    Private m_iScriptTypeID As Integer
    Private m_geScriptTypes As ZalleviaGenericEntityBase

    Public Event CopyData(ByVal Sender As Object, ByVal Data As String)
#Region "Public Properties"
    'Sets the Zallevia Application Object that will be used to call and
    'interact with the server
    Public Sub Config(ByVal Application As Zallevia.Framework.Application.ZalleviaApplication)
        If Application Is Nothing Then
            Throw New System.ArgumentNullException("Application")
        End If
        m_oApplication = Application
    End Sub
    <System.ComponentModel.DefaultValue("")> _
    Public Property ScriptType() As String
        Get
            Dim sScriptType As String

            ' Returns Nothing until Config has been called and a positive ID is set.
            If m_iScriptTypeID > 0 AndAlso Not m_oApplication Is Nothing Then
                sScriptType = m_oApplication.GetEntityRecordName("Script Types", CLng(m_iScriptTypeID))
            End If
            Return sScriptType
        End Get
        Set(ByVal Value As String)
            ' Set through ScriptTypeID, so the type's record and the examples button follow.
            If Value Is Nothing Then
                ' Every lookup requires an ID above zero, so -1 turns the buttons off.
                Me.ScriptTypeID = -1
            Else
                ' Before Config a name cannot be resolved, and the previous ID is kept.
                If Not m_oApplication Is Nothing Then
                    Me.ScriptTypeID = CInt(m_oApplication.GetEntityRecordIDFromRecordName("Script Types", Value))
                End If
            End If
        End Set
    End Property

    Public Property ScriptTypeID() As Integer
        Get
            Return m_iScriptTypeID
        End Get
        Set(ByVal Value As Integer)
            Dim gScriptTypeLanguage As ZalleviaGenericEntityBase
            m_iScriptTypeID = Value
            'create the current datarecord object
            Try
                ' Examples start hidden, so a type without example code or a failed lookup leaves
                ' the button hidden. The previous type's record goes too, so it is never shown
                ' for the new ID.
                examples.Visible = False
                m_geScriptTypes = Nothing
                If m_iScriptTypeID > 0 AndAlso Not m_oApplication Is Nothing Then
                    m_geScriptTypes = m_oApplication.GetEntityObject("Script Types", CLng(m_iScriptTypeID))
                    If Not m_geScriptTypes Is Nothing Then
                        ' if we have examples, make the examples button visible
                        For Each gScriptTypeLanguage In m_geScriptTypes.SubTypes("ScriptTypeLanguages")
                            ' Convert.ToString gives an empty string for a null value, so missing
                            ' example code counts as none.
                            If (System.Convert.ToString(gScriptTypeLanguage.GetValue("examplecode")).Length > 0) Then
                                examples.Visible = True
                                Exit For
                            End If
                        Next
                    End If
                End If
            Catch ex As Exception
                ' Errors are only published, so the setter never throws; the new ID stays stored
                ' without a record, and clicks do nothing.
                ExceptionManager.Publish(ex)
            End Try

        End Set
    End Property
#End Region

    Private Sub tbMain_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbMain.ButtonClick
        Dim form As InformationForm
        Dim sData As String
        Try
            ' Clicks do nothing until Config has been called.
            If m_oApplication Is Nothing Then Exit Sub
            If m_iScriptTypeID > 0 Then
                If m_geScriptTypes Is Nothing Then
                    Exit Sub
                Else
                    form = New InformationForm
                    Dim sButtonTag As String = e.Button.Tag.ToString.ToLower()
                    If sButtonTag = "objects" Then
                        form.ConfigForObjects(m_geScriptTypes)
                    ElseIf sButtonTag = "references" Then
                        form.ConfigForReferences(m_geScriptTypes)
                    ElseIf sButtonTag = "examples" Then
                        form.ConfigForExamples(m_geScriptTypes)
                    End If
                    sData = form.GetData(Me.ParentForm)
                    ' Empty and Nothing compare equal here, so a cancelled or empty pick raises no
                    ' event.
                    If sData <> vbNullString Then
                        RaiseEvent CopyData(Me, sData)
                    End If
                End If
            Else
                ' An ID of zero or less means the name did not resolve, so the user is shown the
                ' name that failed.
                Throw New Exception("The [" & ScriptType & "] Script Type could not be retrieved. Please verify that a Script Type with the name [" & ScriptType & "] exists.")
            End If
        Catch ex As Exception
            ExceptionManager.PublishAndDisplayException(Me, ex)
        End Try
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

End Class
