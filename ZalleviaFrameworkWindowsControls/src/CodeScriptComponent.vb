''' <summary>
''' Edits a script kept in a linked "Scripts" record, reached through a named data field of the
''' form's generic entity. Configuration reads the DataField, ScriptTypeID and ScriptLanguageID
''' template properties. It then loads the linked record's text, type and language into the
''' txtScript editor and keeps ScriptButtons on the same script type; OnRefresh reloads the same
''' way. OnTransferDataToObject writes the editor's text, type and language back into the linked
''' record's embedded object, turning the language into a name and then an ID. The
''' m_bEnabledChanging flag is set only while OnEnabledChanged runs, and OnRefresh skips its reload
''' during that time.
''' </summary>
Public Class CodeScriptComponent
    Inherits WindowsControls.FormComponent
    ''' <summary>
    ''' Name of the field in the form's generic entity that links to the script record. Load,
    ''' refresh and transfer all do nothing while it is empty.
    ''' </summary>
    Private m_sDataField As String = ""
    ''' <summary>
    ''' True only during OnEnabledChanged; OnRefresh checks it before reloading the editor.
    ''' </summary>
    Private m_bEnabledChanging As Boolean

    Public Overrides Property ApplicationObject() As Zallevia.Framework.Application.ZalleviaApplication
        Get
            Return MyBase.ApplicationObject
        End Get
        Set(ByVal Value As Zallevia.Framework.Application.ZalleviaApplication)
            ' The editor always receives the new application, but the buttons are configured only
            ' when it is not Nothing.
            MyBase.ApplicationObject = Value
            txtScript.Application = Value

            If (Value IsNot Nothing) Then
                ScriptButtons.Config(Value)
            End If

        End Set
    End Property
    Public Overridable ReadOnly Property ZalleviaCodeEditor() As ZalleviaCodeEditor
        Get
            Return txtScript
        End Get
    End Property
    Public Function GetScriptTypeID(ByVal ScriptType As String) As Integer
        Return ZalleviaCodeEditor.CodeEditorControl.GetScriptTypeID(ScriptType)
    End Function
    Public Function GetScriptLanguageID(ByVal ScriptType As String) As Integer
        Return ZalleviaCodeEditor.CodeEditorControl.GetScriptLanguageID(ScriptType)
    End Function
    Public Overridable Property ScriptTypeID() As Integer
        Get
            Return ZalleviaCodeEditor.CodeEditorControl.ScriptTypeID
        End Get
        Set(ByVal Value As Integer)
            ' Setting the type updates both the editor and the buttons, so the two stay on the
            ' same script type.
            ZalleviaCodeEditor.CodeEditorControl.ScriptTypeID = Value
            ScriptButtons.ScriptTypeID = Value
        End Set
    End Property
    Public Sub SetScriptLanguageID(ByVal Value As Integer)
        ' Public entry to SetScriptLanguage; the Integer widens to the Long the private method
        ' takes.
        Me.SetScriptLanguage(Value)
    End Sub
    Public ReadOnly Property DataField() As String
        Get
            Return m_sDataField
        End Get
    End Property

    Protected Overrides Sub OnFormComponentConfig(ByVal FormTemplateContext As ZalleviaFormTemplateContext)

        ' Throws only when the property is absent and no earlier value exists. A property that is
        ' present always replaces the stored name, so configuring again without DataField keeps
        ' the previous name.
        If FormTemplateContext.Properties.GetProperty("DataField") Is Nothing AndAlso (m_sDataField Is Nothing OrElse m_sDataField.Length = 0) Then
            Throw New ZalleviaBoundControlException("The CodeScriptComponent requires a DataField Input Property.")
        ElseIf Not FormTemplateContext.Properties.GetProperty("DataField") Is Nothing Then
            m_sDataField = Convert.ToString(FormTemplateContext.Properties.GetProperty("DataField"))
        End If

        ' Set before the base configuration runs, so the flag is already in place during that
        ' step.
        txtScript.DisableGeDataTransfer = True
        MyBase.OnFormComponentConfig(FormTemplateContext)
        txtScript.Application = Me.ApplicationObject
        ' -1 means no type was found. Only a positive value reaches the editor and buttons at the
        ' end of this method.
        Dim iScriptTypeID As Integer = -1
        Dim oField As Zallevia.Framework.BusinessLogic.GenericEntity.ZalleviaDataFieldBase
        Dim lScriptLanguageID As Long

        ' If the field is not found, nothing is loaded and the editor keeps its current text.
        oField = FormTemplateContext.GE.Fields(m_sDataField)

        If Not oField Is Nothing Then
            'Check to see if it linked to scripts
            If oField.LinkedEntity = "Scripts" AndAlso oField.LinkedEntityField = "ID" AndAlso oField.LinkType = Framework.BusinessLogic.FieldLinkType.AppManaged Then
                'get Script Type from property
                iScriptTypeID = CInt(FormTemplateContext.Properties.GetProperty("ScriptTypeID"))

                ' The buttons take the editor's current type here. The type from the property or
                ' the record, held in iScriptTypeID, is applied to both at the end of the method.
                Me.ScriptButtons.ScriptTypeID = txtScript.CodeEditorControl.ScriptTypeID

                'get Script Language from property
                lScriptLanguageID = CInt(FormTemplateContext.Properties.GetProperty("ScriptLanguageID"))

                'Check to see if linked Scripts Current record ID is set or
                'if Embedded Object Exists
                If Convert.ToInt64(oField.Value) > 0 OrElse oField.EmbeddedObjectExists Then

                    ' Record values replace the property values only when they are positive. For
                    ' example, a record ScriptTypeID of 0 with a property of 3 keeps 3.
                    If CInt(oField.EmbeddedObject.GetValue("ScriptTypeID")) > 0 Then
                        iScriptTypeID = CInt(oField.EmbeddedObject.GetValue("ScriptTypeID"))
                    End If

                    If CInt(oField.EmbeddedObject.GetValue("ScriptLanguageID")) > 0 Then
                        lScriptLanguageID = CInt(oField.EmbeddedObject.GetValue("ScriptLanguageID"))
                    End If

                    ' The language is applied only when a linked record exists. For a new script,
                    ' the property language is read but not set here.
                    SetScriptLanguage(lScriptLanguageID)

                    txtScript.Text = oField.EmbeddedObject.GetValue("ScriptText").ToString()
                Else
                    txtScript.Text = String.Empty
                End If
            End If
        End If

        ' The buttons are configured first, then given the type, and only when the type is
        ' positive.
        Me.ScriptButtons.Config(Me.ApplicationObject)
        If iScriptTypeID > 0 Then
            txtScript.CodeEditorControl.ScriptTypeID = iScriptTypeID
            Me.ScriptButtons.ScriptTypeID = iScriptTypeID
        End If

        ' A fixed-width font is set after loading, whatever the language.
        txtScript.Font = New Font("Courier New", 8.25, FontStyle.Regular)

    End Sub
    Private Sub SetScriptLanguage(ByVal lScriptLanguageID As Long)
        Dim sScriptLanguage As String

        ' The Script Languages record name is trimmed and upper-cased before matching, so " sql "
        ' selects SQL. Any name not listed falls back to VB.NET.
        sScriptLanguage = Me.ApplicationObject.GetEntityRecordName("Script Languages", lScriptLanguageID).Trim.ToUpper
        If sScriptLanguage = "VB.NET" Then
            txtScript.CodeEditorControl.Language = ZalleviaScriptLanguage.VBDotNET
        ElseIf sScriptLanguage = "SQL" Then
            txtScript.CodeEditorControl.Language = ZalleviaScriptLanguage.SQL
        ElseIf sScriptLanguage = "CSHARP" Then
            txtScript.CodeEditorControl.Language = ZalleviaScriptLanguage.CSharp
        ElseIf sScriptLanguage = "XML" Then
            txtScript.CodeEditorControl.Language = ZalleviaScriptLanguage.XML
        ElseIf sScriptLanguage = "HTML" Then
            txtScript.CodeEditorControl.Language = ZalleviaScriptLanguage.HTML
        Else
            txtScript.CodeEditorControl.Language = ZalleviaScriptLanguage.VBDotNET
        End If
    End Sub
    Private Function GetDBScriptLanguage() As String
        ' Inverse of SetScriptLanguage. Each returned name is one SetScriptLanguage recognizes, so
        ' GetScriptLanguageID can turn it back into the record ID when saving.
        Select Case (txtScript.CodeEditorControl.Language)
            Case ZalleviaScriptLanguage.VBDotNET
                Return "VB.NET"
            Case ZalleviaScriptLanguage.SQL
                Return "SQL"
            Case ZalleviaScriptLanguage.CSharp
                Return "CSHARP"
            Case ZalleviaScriptLanguage.XML
                Return "XML"
            Case ZalleviaScriptLanguage.HTML
                Return "HTML"
            Case Else
                Return "VB.NET"
        End Select
    End Function
    ''' <summary>
    ''' Writes only when there is text, a linked record already exists, or the field holds a
    ''' positive ID. Clearing the text resets the linked record's updateable fields to their
    ''' defaults; it does not remove the record. Exceptions are published and set Cancel, so the
    ''' save does not go on without the script.
    ''' </summary>
    Protected Overrides Sub OnTransferDataToObject(ByRef Cancel As Boolean)
        Dim oField As Zallevia.Framework.BusinessLogic.GenericEntity.ZalleviaDataFieldBase
        Dim oGE As Zallevia.Framework.BusinessLogic.GenericEntity.ZalleviaGenericEntityBase
        Try
            ' Without a DataField, oField stays Nothing and nothing is written.
            If Not m_sDataField Is Nothing AndAlso m_sDataField.Length > 0 Then
                oField = FormTemplateContext.GE.Fields(m_sDataField)
            End If
            ' IsNumeric is checked first so CInt never runs on a non-numeric field value.
            If Not oField Is Nothing AndAlso (Me.txtScript.Text.Trim.Length > 0 OrElse oField.EmbeddedObjectExists OrElse ((IsNumeric(oField.Value) AndAlso CInt(oField.Value) > 0))) Then
                oGE = oField.EmbeddedObject
                If Not oGE Is Nothing Then
                    If txtScript.Text.Trim.Length = 0 Then
                        ' Only Updateable fields are reset; the other fields of the linked record
                        ' keep their values.
                        For Each subField As Zallevia.Framework.BusinessLogic.GenericEntity.ZalleviaDataFieldBase In oGE.Fields
                            If (subField.Updateable) Then
                                subField.Value = subField.DefaultValue
                            End If
                        Next
                    Else
                        ' The name is rebuilt on every save from the owning record, so it follows
                        ' renames of that record.
                        oGE.SetValue("Name", GeneratedScriptName(oField))
                        oGE.SetValue("ScriptText", Me.txtScript.Text)
                        oGE.SetValue("ScriptTypeID", Me.ScriptTypeID)
                        oGE.SetValue("ScriptLanguageID", Me.GetScriptLanguageID(GetDBScriptLanguage))
                    End If
                End If
            End If
        Catch ex As Exception
            Zallevia.Framework.ExceptionManagement.ExceptionManager.Publish(ex)
            Cancel = True
        End Try
    End Sub
    ''' <summary>
    ''' Overridable so derived components can choose their own naming. The entity name is compared
    ''' in lower case but written out with its original casing.
    ''' </summary>
    Protected Overridable Function GeneratedScriptName(ByVal oField As Zallevia.Framework.BusinessLogic.GenericEntity.ZalleviaDataFieldBase) As String
        If oField Is Nothing Then
            Throw New ArgumentNullException("oField")
        End If
        Dim oGE As Zallevia.Framework.BusinessLogic.GenericEntity.ZalleviaGenericEntityBase = oField.ParentGE
        Dim sEntity As String = oGE.EntityName.ToLower()
        Dim sQual As String = ""
        'Create the sQual string based on genericentityname
        Select Case sEntity
            Case "message templates"
                ' For example, entity "Message Templates", field BodyScriptID, Name "Welcome",
                ' SystemID 2 and SourceID 5 give "Message
                ' Templates.BodyScriptID(Welcome.SystemID=2.SourceID=5)".
                sQual = oGE.EntityName + "." + oField.Name + "(" + oGE.GetValue("Name").ToString + ".SystemID=" + oGE.GetValue("DefaultMessageSystemID").ToString + ".SourceID=" + oGE.GetValue("DefaultMessageSourceID").ToString + ")"
            Case "message parts"
                sQual = oGE.EntityName + "." + oField.Name + "(" + oGE.GetValue("Name").ToString + ".CategoryID=" + oGE.GetValue("CategoryID").ToString + ")"
            Case Else
                'Traverse up and add to qualifier
                While Not oGE Is Nothing
                    If (sQual.Length > 0) Then
                        sQual = oGE.RecordName + "." + sQual
                    Else
                        sQual = oGE.RecordName
                    End If
                    oGE = oGE.ParentGE
                End While
                sQual = oField.ParentGE.EntityName + "." + oField.Name + "(" + sQual + ")"
        End Select
        Return sQual

    End Function
    Private Sub ScriptButtons_CopyData(ByVal Sender As Object, ByVal Data As String) Handles ScriptButtons.CopyData
        Try
            ' Inserts the text from the buttons into the editor's selected view. A failure is
            ' shown to the user instead of being passed on.
            txtScript.CodeEditorControl.SelectedView.InsertText(Data)
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.PublishAndDisplayException(Me, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Reloads the editor from the linked record (through IFormComponent.Refresh and Refresh). Unlike
    ''' OnFormComponentConfig, the record's type and language are applied even when they are 0 or less.
    ''' </summary>
    Protected Overrides Sub OnRefresh()
        ' The base OnRefresh runs in every case, including when the reload is skipped.
        If Not m_bEnabledChanging AndAlso Not m_sDataField Is Nothing AndAlso m_sDataField.Length > 0 Then
            Dim oField As BusinessLogic.GenericEntity.ZalleviaDataFieldBase
            Dim lScriptLanguageID As Long

            oField = FormTemplateContext.GE.Fields(m_sDataField)
            If Not oField Is Nothing Then
                'Check to see if it linked to scripts
                If oField.LinkedEntity = "Scripts" AndAlso oField.LinkedEntityField = "ID" AndAlso oField.LinkType = Framework.BusinessLogic.FieldLinkType.AppManaged Then
                    'Check to see if linked Scripts Current record ID is set or
                    'if Embedded Object Exists
                    If Convert.ToInt64(oField.Value) > 0 OrElse oField.EmbeddedObjectExists Then

                        ' The record's type is applied as stored, so the buttons then copy the
                        ' editor's value.
                        txtScript.CodeEditorControl.ScriptTypeID = CInt(oField.EmbeddedObject.GetValue("ScriptTypeID"))
                        Me.ScriptButtons.ScriptTypeID = txtScript.CodeEditorControl.ScriptTypeID
                        lScriptLanguageID = CInt(oField.EmbeddedObject.GetValue("ScriptLanguageID"))
                        SetScriptLanguage(lScriptLanguageID)

                        txtScript.Text = oField.EmbeddedObject.GetValue("ScriptText").ToString()
                    Else

                        ' With no linked record, each property is used only if it is present;
                        ' otherwise the editor keeps its current type or language. The text is
                        ' always cleared.
                        If FormTemplateContext.Properties.IndexOf("ScriptTypeID") <> -1 Then
                            txtScript.CodeEditorControl.ScriptTypeID = CInt(FormTemplateContext.Properties.GetProperty("ScriptTypeID"))
                        End If

                        Me.ScriptButtons.ScriptTypeID = txtScript.CodeEditorControl.ScriptTypeID
                        If FormTemplateContext.Properties.IndexOf("ScriptLanguageID") <> -1 Then
                            lScriptLanguageID = CInt(FormTemplateContext.Properties.GetProperty("ScriptLanguageID"))
                            SetScriptLanguage(lScriptLanguageID)
                        End If

                        txtScript.Text = String.Empty
                    End If
                End If
            End If
        End If
        MyBase.OnRefresh()
    End Sub
    ''' <summary>
    ''' Mono repaints a control through Refresh when it or its form is enabled or disabled (as a modal
    ''' dialog such as the script buttons' opens and closes); that repaint must not reload the script
    ''' and drop the user's edits.
    ''' </summary>
    Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
        ' Finally clears the flag even if the base method throws, so later refreshes are not
        ' blocked.
        m_bEnabledChanging = True
        Try
            MyBase.OnEnabledChanged(e)
        Finally
            m_bEnabledChanging = False
        End Try
    End Sub
    Public Overrides Property Text() As String
        Get
            Return txtScript.Text
        End Get
        Set(ByVal Value As String)
            txtScript.Text = Value
        End Set
    End Property
    ''' <summary>
    ''' Passes straight through to the editor. The editor's changes come back to listeners through
    ''' txtScript_ValueChanged.
    ''' </summary>
    Public Property Value() As Object
        Get
            Return txtScript.Value
        End Get
        Set(ByVal Value As Object)
            txtScript.Value = Value
        End Set
    End Property

    Private Sub txtScript_ValueChanged(ByVal sender As Object, ByVal OldValue As Object, ByVal NewValue As Object) Handles txtScript.ValueChanged
        ' Raised again with this component as sender, so handlers see the component and not the
        ' inner editor.
        Me.RaiseValueChanged(Me, OldValue, NewValue)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

End Class
