Imports System.Reflection
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement

Namespace Application

    ''' <summary>
    ''' A record form: the record toolbar (ZalleviaDataControl) on top and the entity's form components below, built from
    ''' the entity's rows in FormTemplateComponents and FormTemplateProperties. Each component is created by type name,
    ''' placed by its row, configured through IFormComponent.FormComponentConfig with a ZalleviaFormTemplateContext that
    ''' holds its properties and the record, and then bound to the data control when it is a bound control; the data
    ''' control loads, saves and refreshes those. The other components follow the record through the data control's
    ''' events. The framework does not reference the Windows Controls part, so all of it is created by name and driven
    ''' late-bound.
    ''' </summary>
    Public Class RecordForm
        Inherits Form

#Region " Private Variables "
        Private Const ControlsAssembly As String = "Zallevia.Framework.WindowsControls"
        Private ReadOnly m_App As ZalleviaApplication
        Private ReadOnly m_Dialog As Boolean
        ' The form components that the data control does not hold, and their contexts.
        Private ReadOnly m_Unbound As New List(Of Control)
        Private ReadOnly m_Contexts As New List(Of Object)
        Private m_GE As ZalleviaGenericEntityBase
        Private m_bSaveOnOK, m_bAnswered As Boolean
        Private ReadOnly m_DataControl As Control
        Private ReadOnly m_Components As New Dictionary(Of String, Control)(StringComparer.OrdinalIgnoreCase)
#End Region

#Region " Properties "
        ''' <summary>The record toolbar (a ZalleviaDataControl).</summary>
        Public ReadOnly Property DataControl As Control
            Get
                Return m_DataControl
            End Get
        End Property

        ''' <summary>The components by their Name.</summary>
        Public ReadOnly Property Components As Dictionary(Of String, Control)
            Get
                Return m_Components
            End Get
        End Property
#End Region

#Region " Constructor "
        Private Sub New(ByVal App As ZalleviaApplication, ByVal Dialog As Boolean)
            m_App = App
            m_Dialog = Dialog
            AutoScroll = True
            StartPosition = FormStartPosition.CenterScreen
            m_DataControl = CType(InstanceCreator.CreateInstance(ControlsAssembly, ControlsAssembly & ".ZalleviaDataControl"), Control)
            DataControl.Dock = If(Dialog, DockStyle.Bottom, DockStyle.Top)
            Controls.Add(DataControl)
        End Sub
#End Region

#Region " Public Methods "
        ''' <summary>
        ''' The record form of a command line ("Contacts|OPEN:1", "Contacts|PARAMS(Name=Ann)", "Contacts|TEMPLATE" …), not
        ''' shown yet; Nothing when the data control closed it (e.g. the user may not read or create such records).
        ''' </summary>
        Public Shared Function Create(ByVal App As ZalleviaApplication, ByVal CommandLine As String) As RecordForm
            Dim form As New RecordForm(App, False)
            Dim dc As Object = form.DataControl
            dc.Config(App.UserCredentials, CommandLine)
            Return form.Build()
        End Function

        ''' <summary>The record as a dialog with OK and Cancel, which keep or undo the changes made in it; OK also saves the record when SaveOnOK.</summary>
        Friend Shared Function CreateDialog(ByVal App As ZalleviaApplication, ByVal GE As ZalleviaGenericEntityBase, ByVal SaveOnOK As Boolean) As RecordForm
            Dim form As New RecordForm(App, True)
            Dim dc As Object = form.DataControl
            dc.Config(GE, True)
            form.m_bSaveOnOK = SaveOnOK
            form.OnEvent(dc, "AfterOK", "Accept")
            form.OnEvent(dc, "AfterCancel", "Cancelled")
            Return form.Build()
        End Function
#End Region

#Region " Private Methods "
        ''' <summary>Adds the entity's components to the form; Nothing when the form was closed while the record loaded.</summary>
        Private Function Build() As RecordForm
            If IsDisposed Then Return Nothing
            Dim dc As Object = DataControl
            Dim context As Object = dc.FormTemplateContext
            m_GE = context.GE
            Dim da As New DataAction(m_App.UserCredentials)
            Dim db As String = m_App.UserCredentials.EntitiesDatabase & ".."
            Dim top As Integer = If(m_Dialog, 0, DataControl.Height)
            Dim extent As New Size(640, 60)
            For Each row As DataRow In ZalleviaGenericEntityBase.Query(da, "SELECT * FROM " & db & "FormTemplateComponents WHERE EntityID = @EntityID ORDER BY Sequence", "@EntityID", CInt(m_GE.EntityID)).Rows
                Try
                    Dim c As Control = CType(InstanceCreator.CreateInstance(CStr(row("AssemblyName")), CStr(row("TypeName"))), Control)
                    c.Name = CStr(row("Name"))
                    Dim parent As Control = Me
                    For Each other As Control In Components.Values
                        If CInt(other.Tag) = CInt(row("ParentID")) Then parent = other
                    Next
                    c.Tag = row("ID")
                    c.SetBounds(CInt(row("X")), CInt(row("Y")) + If(parent Is Me, top, 0), CInt(row("Width")), CInt(row("Height")))
                    If parent Is Me Then extent = New Size(Math.Max(extent.Width, c.Right + 8), Math.Max(extent.Height, c.Bottom + 8))
                    parent.Controls.Add(c)
                    ' Later rows lie above earlier ones (a group box lies below what it frames); tab pages keep their order.
                    If Not TypeOf parent Is TabControl Then c.BringToFront()
                    Components(c.Name) = c
                    Dim properties As DataTable = ZalleviaGenericEntityBase.Query(da, "SELECT Name, Value FROM " & db & "FormTemplateProperties WHERE ComponentID = @ID", "@ID", CInt(row("ID")))
                    Dim component As Type = c.GetType().GetInterface("IFormComponent")
                    If component Is Nothing Then
                        For Each p As DataRow In properties.Rows
                            CallByName(c, CStr(p("Name")), CallType.Let, p("Value"))
                        Next
                        Continue For
                    End If
                    Dim componentContext As Object = Activator.CreateInstance(context.GetType(), m_GE, CType(context, ZalleviaContext).Coordinator)
                    For Each p As DataRow In properties.Rows
                        CType(componentContext, ZalleviaContext).Properties.AddProperty(CStr(p("Name")), p("Value"))
                    Next
                    CreateWindows(c)
                    Try
                        component.GetMethod("FormComponentConfig").Invoke(c, {componentContext})
                    Catch ex As TargetInvocationException
                        Throw ex.InnerException
                    End Try
                    ' A text box keeps its row's height once its properties have made it multi-line.
                    c.Height = CInt(row("Height"))
                    If parent Is Me Then extent = New Size(Math.Max(extent.Width, c.Right + 8), Math.Max(extent.Height, c.Bottom + 8))
                    If c.GetType().GetInterface("IZalleviaControlBase") IsNot Nothing Then
                        Dim bound As Object = c
                        bound.DataControl = dc
                    Else
                        m_Unbound.Add(c)
                        m_Contexts.Add(componentContext)
                    End If
                Catch ex As Exception
                    ExceptionManager.Publish(New BaseApplicationException("The component " & CStr(row("Name")) & " of the " & m_GE.EntityName & " form could not be placed.", ex))
                End Try
            Next
            ClientSize = New Size(extent.Width, extent.Height + If(m_Dialog, DataControl.Height, 0))
            OnEvent(dc, "RefreshDisplay", "RefreshComponentsFor")
            OnEvent(dc, "AfterClone", "RefreshComponents")
            OnEvent(dc, "AfterNewRecord", "RefreshComponents")
            OnEvent(context, "GEChanged", "Context_GEChanged")
            OnEvent(dc, "TransferingDataToObject", "TransferComponents")
            Return Me
        End Function

        ''' <summary>
        ''' Calls the named method of the form whenever Source raises the event. The method takes the event's arguments; a
        ''' generic one is made for the event's argument types (such as an enum of the Windows Controls part).
        ''' </summary>
        Private Sub OnEvent(ByVal Source As Object, ByVal EventName As String, ByVal MethodName As String)
            Dim info As EventInfo = Source.GetType().GetEvent(EventName)
            Dim method As MethodInfo = GetType(RecordForm).GetMethod(MethodName, BindingFlags.NonPublic Or BindingFlags.Instance)
            If method.IsGenericMethodDefinition Then
                Dim parameters() As ParameterInfo = info.EventHandlerType.GetMethod("Invoke").GetParameters()
                Dim types(parameters.Length - 1) As Type
                For i As Integer = 0 To parameters.Length - 1
                    types(i) = parameters(i).ParameterType
                Next
                method = method.MakeGenericMethod(types)
            End If
            info.AddEventHandler(Source, [Delegate].CreateDelegate(info.EventHandlerType, Me, method))
        End Sub

        ''' <summary>The data control's context has another record: the other components' contexts get it too.</summary>
        Private Sub Context_GEChanged(ByVal sender As Object, ByVal e As EventArgs)
            Dim dc As Object = DataControl
            m_GE = dc.FormTemplateContext.GE
            For Each componentContext As Object In m_Contexts
                componentContext.GE = m_GE
            Next
        End Sub

        ''' <summary>RefreshDisplay, whatever its reason.</summary>
        Private Sub RefreshComponentsFor(Of TReason)(ByVal Reason As TReason)
            RefreshComponents()
        End Sub

        ''' <summary>
        ''' Creates the windows of a component and of its controls before the record's values reach them, also on tab pages
        ''' not shown yet: Mono's RichTextBox drops the formatting of rich text that it is given before it has its window.
        ''' </summary>
        Private Shared Sub CreateWindows(ByVal Component As Control)
            Dim handle As IntPtr = Component.Handle
            For Each child As Control In Component.Controls
                CreateWindows(child)
            Next
        End Sub

        Private Sub RefreshComponents()
            For Each c As Control In m_Unbound
                c.GetType().GetInterface("IFormComponent").GetMethod("Refresh").Invoke(c, Nothing)
            Next
        End Sub

        Private Sub TransferComponents(ByRef Cancel As Boolean)
            For Each c As Control In m_Unbound
                Dim args() As Object = {Cancel}
                c.GetType().GetInterface("IFormComponent").GetMethod("TransferDataToObject").Invoke(c, args)
                Cancel = CBool(args(0))
                If Cancel Then Exit For
            Next
        End Sub

        ''' <summary>OK of a dialog: the data control has kept the changes; the record is saved when asked, and the dialog closes.</summary>
        Private Sub Accept()
            If m_bSaveOnOK AndAlso Not m_GE.Save(True) Then Return
            m_bAnswered = True
            DialogResult = DialogResult.OK
        End Sub

        ''' <summary>Cancel of a dialog: the data control has undone the changes, and the dialog closes.</summary>
        Private Sub Cancelled()
            m_bAnswered = True
            DialogResult = DialogResult.Cancel
        End Sub
#End Region

#Region " Events "
        Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
            ' A dialog closed without OK or Cancel undoes its changes as Cancel does.
            If m_Dialog AndAlso Not m_bAnswered AndAlso m_GE IsNot Nothing Then m_GE.RollbackTransaction()
            MyBase.OnFormClosed(e)
        End Sub
#End Region

    End Class

End Namespace
