Option Explicit On

Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices
Imports System.Windows.Forms.Design
Imports System.ComponentModel

#Region "FormComponent class"
''' <summary>
''' Summary of FormComponent.
''' </summary>
''' <remarks>
''' Form Components inherit from this class and receive data transfer
''' functionality through this inheritance as well as access to the Context
''' object ("FormTemplateContext") in the form of an ZalleviaFormTemplateContext
''' class.
''' Form Components perform generic data manipulation features such as
''' bind a foreign key to a view of the primary key and vice versa.  While
''' all data transfer occurs through the FormTemplate, the context object is
''' suitable for use by Form Components and sub-components.<para/>
''' The configuration proceeds through a series of methods that will be called
''' internally during the configuration process. Form Components who have sub-components
''' that implement this interface must support configuration through calling those
''' components' FormComponentConfig methods during this component's FormComponentConfig
''' method.  This can be accomplished by calling MyBase.FormComponentConfig prior to
''' performing any other OnFormComponentConfig tasks, as this will ensure child components
''' are given access to the FormTemplateContext.<para/>
''' An exception thrown from within the configure process of a child component is
''' caught and published by the default configuration and does not abort the
''' entire configuration process.
''' </remarks>
<Designer(GetType(ScrollableControlDesigner))> _
Public Class FormComponent
    Inherits UserControl
    Implements IFormComponent

    Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Standard object initialization through designers and containers.
    ''' </summary>
    ''' <param name="Container">The container to which this component is added.</param>
    Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' Chains to the parameterless constructor so InitializeComponent runs before the
        ' container takes ownership; the container then disposes this component along with
        ' itself.
        Me.New()
        Container.Add(Me)
    End Sub

    ' variables
    Private m_oFormTemplateContext As ZalleviaFormTemplateContext
    ''' <summary>
    ''' Held per instance. Each nested component runs its own configuration and builds its own
    ''' objects from the same GE unless one is assigned to it first.
    ''' </summary>
    Private m_oApplication As ZalleviaApplication
    Private m_oDataAction As IZalleviaDataAction

    ''' <summary>
    ''' Text that will be used anywhere this component is the container of 
    ''' a message box.  This property defaults to the value returned by 
    ''' [ExceptionManager.MessageBoxCaption]. 
    ''' </summary>
    ''' <remarks>Zallevia Form Components are expected to be provided a Context
    ''' object which they inherit through the FormComponentConfig method.  The
    ''' Context object will contain a property called "ContainerText" whos value
    ''' will be the name of the form or report within which this component is
    ''' inherited.  This name should be attached to the message caption of any 
    ''' message boxes that may be presented during the execution of this component.
    ''' This ensures the user will associate the error or informational message with
    ''' the proper task they were performing and pinpoint the form or window where the
    ''' action occurred.</remarks>
    Public Overridable ReadOnly Property ContainerText() As String
        Get
            ' default text is the name of the MainForm of the companion 
            ' application for thick clients or the first activated
            ' web page for web-based applications.
            Return ExceptionManager.MessageBoxCaption(Me)
        End Get
    End Property

    ''' <summary>
    ''' An ZalleviaApplication object for the user assigned to this instance.
    ''' </summary>
    Public Overridable Property ApplicationObject() As ZalleviaApplication
        Get
            ApplicationObject = m_oApplication
        End Get
        Set(ByVal Value As ZalleviaApplication)
            m_oApplication = Value
        End Set
    End Property

    ''' <summary>
    ''' A DataAction object for the current instance.  
    ''' </summary>
    ''' <remarks>This object should be shared among all items
    ''' in a single session as it is thread-oriented 
    ''' in its data connectivity, ensuring all access to the 
    ''' Zallevia database is performed in sequence within the single thread, 
    ''' maximizing performance and minimizing database
    ''' connections, enforcing process flow within a single connected member.
    ''' Sharing a DataAction object among independent FormComponent instances 
    ''' allows inter-process coordination (such as browse and 
    ''' summary form updates) through loaded GenericEntity objects.
    ''' </remarks>
    Public Overridable Property DataAction() As IZalleviaDataAction
        Get
            DataAction = m_oDataAction
        End Get
        Set(ByVal Value As Framework.DataServices.IZalleviaDataAction)
            m_oDataAction = Value
        End Set
    End Property

    ''' <summary>
    ''' Instructs that an ZalleviaApplication object be created if not already
    ''' existing by providing a new instance.
    ''' </summary>
    ''' <remarks>This method will atempt to provide a session object, but will not 
    ''' thrown an exception if the component is not included within a Web Form.
    ''' </remarks>
    Protected Overridable Sub OnConfigureApplicationObject(ByVal FormTemplateContext As ZalleviaFormTemplateContext)
        'If the property is currently not set, create an instance if the UserCredentials
        'value is Not Nothing, which indicates some form of Login has taken place.
        If m_oApplication Is Nothing AndAlso FormTemplateContext IsNot Nothing AndAlso FormTemplateContext.GE IsNot Nothing Then
            ' Created only when nothing was assigned and the context carries a GE. With no
            ' context or no GE the property stays Nothing and no exception is raised.
            m_oApplication = New ZalleviaApplication(FormTemplateContext.GE.UserCredentials)
        End If
    End Sub

    ''' <summary>
    ''' Instructs that a DataAction object be created if not already existing 
    ''' by providing a new instance.  
    ''' </summary>
    ''' <remarks>
    ''' DataAction object instances should be shared by multiple FormComponent 
    ''' objects to allow  single-threaded action and coordination of multiple 
    ''' components.
    ''' </remarks>
    Protected Overridable Sub OnConfigureDataAction(ByVal FormTemplateContext As ZalleviaFormTemplateContext)
        'If the property is currently not set, create an instance if the UserCredentials
        'value is Not Nothing, which indicates some form of Login has taken place.
        If m_oDataAction Is Nothing AndAlso FormTemplateContext IsNot Nothing AndAlso FormTemplateContext.GE IsNot Nothing Then
            ' Same rule as the application object: an existing instance is never replaced, so
            ' a DataAction assigned before configuration stays in use.
            m_oDataAction = New DataAction(FormTemplateContext.GE.UserCredentials)
        End If
    End Sub


#Region "IFormComponent methods"
    ''' <summary>
    ''' Configures the component through the initial setup of property values.
    ''' </summary>
    ''' <param name="FormTemplateContext">The context object accessed by hosting 
    ''' and similar parent objects to provide singleton references for use in all
    ''' controls.  This object also is directly accessible to the control subclassing 
    ''' the FormComponent class as the FormTemplateContext property.</param>
    ''' <remarks>This method may be invoked more than once during the lifetime 
    ''' of the control, as container controls may provide new Context objects.</remarks>
    Protected Overridable Sub OnFormComponentConfig(ByVal FormTemplateContext As ZalleviaFormTemplateContext)
        Try
            ' Stored before anything else so overrides and the children configured below see
            ' the new context through FormTemplateContext. A later call with another context
            ' replaces this one.
            m_oFormTemplateContext = FormTemplateContext


            'Call methods to determine if the context objects have been initialized
            'and ready for use in the form.  If not, they will be instantiated.
            OnConfigureApplicationObject(FormTemplateContext)
            ' Both calls run before the children are configured and only fill what is still
            ' Nothing, so objects assigned through ApplicationObject or DataAction beforehand,
            ' or created by an earlier configuration, are kept rather than replaced.
            OnConfigureDataAction(FormTemplateContext)


            'call configuration on child controls
            ConfigureChildren(FormTemplateContext, Me)
        Catch ex As BaseApplicationException
            ' it's an exception that's already being handled, so throw it to the caller
            Throw
        Catch e As Exception
            ' Any other exception is wrapped with this component's Name; a
            ' BaseApplicationException passes through as it is, without a second wrapper. When
            ' this component is itself a child, the parent's ConfigureChildren publishes
            ' either kind instead of rethrowing it.
            Throw New FormComponentException(Name & " has thrown an exception while being configured.", e)
        End Try
    End Sub

    ''' <summary>
    ''' Configures the component through the initial setup of property values.
    ''' </summary>
    ''' <param name="FormTemplateContext">The context object accessed by hosting and similar
    ''' parent objects to provide singleton references for use in all controls.
    ''' This object also is directly accessible to the control subclassing the
    ''' FormComponent class as the FormTemplateContext property.</param>
    ''' <remarks>This method may be invoked more than once during the lifetime of
    ''' the control, as container controls may provide new Context objects.</remarks>
    Private Sub FormComponentConfig(ByVal FormTemplateContext As ZalleviaFormTemplateContext) _
     Implements IFormComponent.FormComponentConfig
        ' Private interface implementation, reachable only through IFormComponent; subclasses
        ' change behaviour by overriding OnFormComponentConfig.
        OnFormComponentConfig(FormTemplateContext)
    End Sub

#End Region


    ''' <summary>
    ''' This method acts as a much more likely to succeed SetFormContext.  By simply
    ''' seeking all possible FormComponent-implementing members within a container
    ''' and passing them a supplied Context of the implementing container, we ensure
    ''' context delivery to each sub-component and sub-container no matter how deeply
    ''' nested.  Call with caution, as a subsequent call with a differenly-scoped
    ''' Context object will overwrite the component's FormTemplateContext,
    ''' however the translation should cause more components to be attached to the
    ''' most recent call subsequent to the component receiving its configuration.  
    ''' </summary>
    ''' <param name="FormTemplateContext">The template context to be provided to each
    ''' FormComponent-implementing member.</param>
    ''' <remarks>This method is more likely to succeed than implementing members
    ''' calling SetFormContext upon each member of Controls, as a root-containing
    ''' component object will not catch nested containers (such as Tab Control pages). </remarks>
    Private Sub ConfigureChildren(ByVal FormTemplateContext As ZalleviaFormTemplateContext, _
    ByVal Control As Control)
        Dim o As Control
        Dim fc As IFormComponent
        Dim bConfigured As Boolean

        If Control Is Nothing Then Exit Sub
        For Each o In Control.Controls

            'If IControl is found to have been implemented but has failed on the 
            'configuration effort (such as a sub-component control within a larger
            'component would fail to configure properly should the supplied
            'FormTemplateContext.VirtualGEs not include a VirtualGE for it to 
            'configure itself properly, bConfigured will remain False and the
            'nested/child controls routine (below) will be attached to the
            'current object's Controls collection.
            'The encapsulation of Form Components requires that IFormComponent
            'implementing components typically use a single Context object.  If this
            'concept is used, it is unlikely the invalid contexts will occur.
            'However, in many cases, a Form Component may also serve as a sub-component,
            'providing interface-level extensibility in project-specific methods, and
            'for this reason, among others wherein an IFormComponent may be a sub-control
            'to a non-IFormComponent control, the possibility of a control having valid
            'FormComponent membership for one configuration but not for another exists.
            'This is why it is imperative that these types of controls handle the
            'possible mis-configuration gracefully.  The most likely cause of such
            'issues will be disregarded, and thus unnecessary, exceptions in the
            'event that sub-components, so long as properly coded, will not break
            'the production application.  The FormComponentConfig method is a logical
            'candidate to wrap in a Try/Catch block (with the Catch doing little, if
            'anything, to handle the failure... simply allowing the failure to occur
            'and process) to insure that the mis-configuration of non-essential
            'child components, encapsulated and custom coded to behave reliably, will
            'not cause a halt in form execution.  In cases where such errors occur,
            'the component which might raise the exception should validate any
            'subsequent calls to confirm the controls are properly configured for
            'their use.
            bConfigured = False
            ' bConfigured is reset for every child, so one sibling's result never decides
            ' whether another is descended into.
            If TypeOf o Is IFormComponent Then
                Try
                    fc = DirectCast(o, IFormComponent)

                    'Call the MergeFormContextProperties to ensure the added 
                    'link to the oldest Configured context remains available
                    'in case of inverted configuration (top gets called last).
                    'This also allows the parent's assigned significant
                    'properties to remain intact even if the "old" context
                    'held a newer or different attachment to the Original.
                    MergeFormContextProperties(fc.FormTemplateContext, FormTemplateContext)

                    ' fc.FormTemplateContext is the child's previous context, Nothing on its
                    ' first configuration. The merge above writes into this same parent
                    ' context object, so values a child held from an earlier configuration
                    ' become visible to siblings configured after it and to the parent itself.
                    fc.FormComponentConfig(FormTemplateContext)
                    ' Set only after FormComponentConfig returns without throwing.
                    bConfigured = True
                Catch e As Exception
                    ' A child's failure is published and swallowed, not rethrown, so one
                    ' mis-configured component never stops its siblings or the parent from
                    ' being configured. bConfigured stays False and the step below descends
                    ' into that child's own controls instead.
                    ExceptionManager.Publish(New FormComponentException(o.Name & " has thrown an exception while" & _
                     " being configured. This exception may occur during normal operation in the event that" & _
                     " a component is used as sub-component of another Form Component (anywhere in the" & _
                     " hierarchy of components) wherein the sub-component supports IFormComponent but that" & _
                     " interface is not intended for use in the context in place at this time. This exception" & _
                     " message should be evaluated by a system administrator to determine if it is expected or an actual system error.", e))
                End Try
            End If

            'nested controls do not implement IFormComponent, so recurse out with
            'addition of this control to the parentControlCollection                
            If Not bConfigured Then
                ' Reached for plain containers such as panels and tab pages, and for
                ' components whose configuration threw. A component that configured without
                ' error is not descended into, because its own OnFormComponentConfig
                ' configures its children; descending here as well would configure them twice.
                ConfigureChildren(FormTemplateContext, o)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Used to coordinate the properties of one ZalleviaFormTemplateContext with those
    ''' of another in order to ensure multiple controls that may have been
    ''' configured with different contexts share the same assigned properties within
    ''' the controls even if they had different contexts assigned to them.
    ''' </summary>
    ''' <param name="OldContext">This represents the original FormTemplateContext
    ''' which is assigned a newer or different context.  The general assumption
    ''' should be that the original context will be lost and the new one will
    ''' replace it and will acquire its properties.  However, the problem of
    ''' independently configured controls (particularly complex ones such as
    ''' Tab Controls, which may have other form components hosted on unique
    ''' tab pages) seems to indicate that in some cases, the
    ''' first-configured control is the parent in the chain of containership
    ''' which combines to host the larger component.  In this case, we will
    ''' ensure all properties of the old context (including the parent's
    ''' Context, which will be passed in if called from a Container) do not
    ''' change once assigned.</param>
    ''' <param name="NewContext">This represents the new context and will
    ''' be modified to contain the properties of <paramref name="OldContext"/>.
    ''' Those properties with the same name as those of the old context
    ''' will be replaced with the value of <paramref name="OldContext"/>.</param>
    Protected Overridable Sub MergeFormContextProperties(ByRef OldContext As ZalleviaFormTemplateContext, ByRef NewContext As ZalleviaFormTemplateContext)
        ' Neither ByRef argument is reassigned here; only NewContext's property collection is
        ' modified.
        Dim x As Integer

        ' With no earlier context there is nothing to preserve, and NewContext is left
        ' unchanged.
        If OldContext Is Nothing Then Exit Sub
        With OldContext.Properties
            For x = 0 To .Count - 1
                If NewContext.Properties.IndexOf(.Keys(x)) >= 0 Then
                    ' Same-named entries take the old value, so the first-assigned value wins:
                    ' old Text = "A" and new Text = "B" leave the new context with Text = "A".
                    ' Keys and values are read by the same index x, which relies on Properties
                    ' keeping both in the same order.
                    NewContext.Properties.Item(.Keys(x)) = OldContext.Properties.Item(x)
                Else
                    ' Names missing from the new context are appended, so afterwards it holds
                    ' every name from both; names only in the new context are left untouched.
                    NewContext.Properties.AddProperty(.Keys(x), OldContext.Properties.Item(x))
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Determines if a Context object contains the requested property name.
    ''' </summary>
    ''' <param name="Context">This object will be queried for the existance of the property defined by <paramref name="Name"></paramref></param>
    ''' <param name="Name">Name of the property to verify the existance of within the Context provided by <paramref name="Context"></paramref></param>
    ''' <returns>True if the requested property was found, otherwise False.</returns>
    Public Shared Function ContextPropertyExists( _
     ByVal Context As ZalleviaFormTemplateContext, _
     ByVal Name As String) As Boolean
        Dim index As Integer
        With Context.Properties
            For index = 0 To .Count - 1
                ' Case-insensitive match, so "text" finds a property stored as "Text".
                If StrComp(.GetName(index), Name, CompareMethod.Text) = 0 Then
                    ' When no name matches, including an empty collection, the function
                    ' returns its default False.
                    ContextPropertyExists = True
                    Exit Function
                End If
            Next
        End With
    End Function

#Region "IFormComponent implementation"

    Protected Overridable ReadOnly Property Control() As Control Implements IFormComponent.Control
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Returns the Context object available to this component.
    ''' </summary>
    Protected Overridable ReadOnly Property FormTemplateContext() As ZalleviaFormTemplateContext Implements IFormComponent.FormTemplateContext
        Get
            ' Nothing until the first configuration call.
            FormTemplateContext = m_oFormTemplateContext
        End Get
    End Property

    ''' <summary>
    ''' Overrides the default "Hide" functionality of a UserControl, which is 
    ''' to make the control immediately cease to exist within the parent from
    ''' which it was hidden.  Instead, this effectively tells the control to dispose
    ''' of any resource-intensive object or values that do not persist through object
    ''' recreation.
    ''' </summary>
    Protected Overridable Sub OnHide()
        ' Hides through the base UserControl; the IFormComponent Hide member reaches here by
        ' way of IFormComponent_Hide.
        MyBase.Hide()
    End Sub

    ''' <summary>
    ''' Overrides the default "Hide" functionality of a UserControl, which is 
    ''' to make the control immediately cease to exist within the parent from
    ''' which it was hidden.  Instead, this effectively tells the control to dispose
    ''' of any resource-intensive object or values that do not persist through object
    ''' recreation.
    ''' </summary>
    Private Sub IFormComponent_Hide() Implements IFormComponent.Hide
        OnHide()
    End Sub


    ''' <summary>
    ''' Instructs the Form Component to refresh its View, setting it to display 
    ''' the current state of its Object.
    ''' </summary>
    ''' <remarks>This also ensures all sub-controls are refreshed as well.</remarks>
    Protected Overridable Sub RefreshChildren()
        ' Refreshes only the nested components; this control's own repaint is left to the
        ' caller.
        RefreshChildren(FormTemplateContext, Me)
    End Sub

    ''' <summary>
    ''' Instructs the Form Component to refresh its View, setting it to display 
    ''' the current state of its Object.
    ''' </summary>
    ''' <remarks>This also ensures all sub-controls are refreshed as well.</remarks>
    ''' <remarks>This method recursively calls itself for
    ''' each item in Control.Controls that is not an 
    ''' implementation of IFormComponent.  For each 
    ''' implementation of IFormComponent it calls its
    ''' FormComponentRefresh method which will handle 
    ''' its sub-controls.
    '''</remarks>
    Private Sub RefreshChildren(ByVal FormTemplateContext As ZalleviaFormTemplateContext, _
    ByVal Control As Control)
        Dim o As Control

        If Control Is Nothing Then Exit Sub
        For Each o In Control.Controls
            Try
                If TypeOf o Is IFormComponent Then
                    ' A component refreshes its own children, so the walk does not descend
                    ' into it.
                    DirectCast(o, IFormComponent).Refresh()
                Else
                    'nested controls do not implement IFormComponent, so recurse out:
                    RefreshChildren(FormTemplateContext, o)
                End If
            Catch e As Exception
                ' Unlike configuration, a child's refresh failure is wrapped and rethrown, so
                ' the siblings after it are not refreshed.
                Throw New FormComponentException(o.Name & " has thrown an exception while" & _
                 " being refreshed.", e)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Instructs the Form Component to refresh its View, setting it to display 
    ''' the current state of its Object.
    ''' </summary>
    ''' <remarks>This also ensures all sub-controls are refreshed as well.</remarks>
    Protected Overridable Sub OnRefresh()
        ' Children are refreshed first, then this control repaints.
        RefreshChildren()
        MyBase.Refresh()
    End Sub

    ''' <summary>
    ''' Instructs the Form Component to refresh its View, setting it to display 
    ''' the current state of its Object.
    ''' </summary>
    ''' <remarks>This also ensures all sub-controls are refreshed as well.</remarks>
    Private Sub IFormComponent_Refresh() Implements IFormComponent.Refresh
        OnRefresh()
    End Sub

    ''' <summary>
    ''' Defines the standard process for being made visible and performing data update.
    ''' </summary>
    ''' <remarks>This also ensures all sub-controls are set visible, refreshed as well.</remarks>
    Protected Overridable Sub OnShow()
        OnShow(False)
    End Sub

    ''' <summary>
    ''' Defines the standard process for being made visible and performing data update.
    ''' </summary>
    ''' <remarks>This also ensures all sub-controls are set visible, refreshed as well.</remarks>
    Private Sub IFormComponent_Show() Implements IFormComponent.Show
        OnShow()
    End Sub

    ''' <summary>
    ''' Determines if [Refresh] will be called in addition to making the object
    ''' Visible.
    ''' </summary>
    ''' <param name="Refresh">Determines if the control should display updated data</param>
    ''' <remarks>This also ensures all sub-controls are set visible, refreshed as well.
    ''' With <paramref name="Refresh"/> set to TRUE, this is expected to act identically
    ''' to subsequently calling [Refresh] followed by MyBase.[Show]. </remarks>
    Protected Overridable Sub OnShow(ByVal Refresh As Boolean)
        ' Me.Refresh goes through the Refresh override and so refreshes nested components.
        ' Me.Show is the Control method, because the IFormComponent Show members are private.
        If Refresh Then Me.Refresh()
        Me.Show()
    End Sub

    ''' <summary>
    ''' Determines if [Refresh] will be called in addition to performing
    ''' form-specific display tasks.
    ''' </summary>
    ''' <param name="Refresh">Determines if the control should display updated data</param>
    ''' <remarks>With <paramref name="Refresh"/> set to TRUE, this is expected to
    ''' act identically
    ''' to subsequently calling [Refresh] followed by [Show]. </remarks>
    Private Sub IFormComponent_Show(ByVal Refresh As Boolean) Implements IFormComponent.Show
        OnShow(Refresh)
    End Sub

    ''' <summary>
    ''' Commits all data in the object's GenericEntity to the underlying database.
    ''' This occurs via a ProcessForm call to the FormTemplate.
    ''' </summary>
    ''' <param name="Cancel">Returns true if the save operation should not proceed.</param>
    ''' <remarks>This also ensures all sub-controls are saved as well.</remarks>
    Private Sub TransferChildData(ByVal Control As Control, ByRef Cancel As Boolean)
        Dim o As Control

        ' Returns at once when Cancel is already True, so no further child receives a transfer
        ' after a cancellation.
        If Control Is Nothing OrElse Cancel Then Exit Sub
        For Each o In Control.Controls
            If TypeOf o Is IFormComponent Then
                ' Cancel is passed by reference; a child sets it to True to stop the save.
                DirectCast(o, IFormComponent).TransferDataToObject(Cancel)
            Else
                'nested controls do not implement IFormComponent, so recurse out:
                TransferChildData(o, Cancel)
            End If
            ' Checked after both branches, so a Cancel set by a component nested inside a
            ' plain container also stops this loop. Controls after it in collection order
            ' never transfer.
            If Cancel Then Exit Sub
        Next
    End Sub

    ''' <summary>
    ''' Commits all data in the object's GenericEntity to the underlying database.
    ''' This occurs via a ProcessForm call to the FormTemplate.
    ''' </summary>
    ''' <param name="Cancel">Returns true if the save operation should not proceed.</param>
    ''' <remarks>This also ensures all sub-controls are saved as well.</remarks>
    Protected Overridable Sub OnTransferDataToObject(ByRef Cancel As Boolean)
        ' Once Cancel is True, whether set by an override before this call or by a child,
        ' nothing further is transferred.
        TransferChildData(Me, Cancel)
    End Sub

    ''' <summary>
    ''' Commits all data in the object's GenericEntity to the underlying database.
    ''' This occurs via a ProcessForm call to the FormTemplate.
    ''' </summary>
    ''' <param name="Cancel">Returns true if the save operation should not proceed.</param>
    ''' <remarks>This also ensures all sub-controls are saved as well</remarks>
    Private Sub IFormComponent_TransferDataToObject(ByRef Cancel As Boolean) Implements IFormComponent.TransferDataToObject
        OnTransferDataToObject(Cancel)
    End Sub

#End Region

#Region "overridden events and methods VB.Net code"

    Public Overrides Sub Refresh()
        ' Routes Control.Refresh through OnRefresh, so an OnRefresh override also runs when
        ' this is refreshed as a plain Control.
        OnRefresh()
        MyBase.Refresh()
    End Sub

    ' The control's own click, double-click and focus events reach IFormComponent clients.
    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        MyBase.OnClick(e)
        RaiseClick(Me, e)
    End Sub

    Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
        MyBase.OnDoubleClick(e)
        RaiseDoubleClick(Me, e)
    End Sub

    Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
        MyBase.OnGotFocus(e)
        RaiseGotFocus(Me, e)
    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
        MyBase.OnLostFocus(e)
        RaiseLostFocus(Me, e)
    End Sub

#End Region


#Region "Control master events"


    ' events raised by the control to implementing clients
    Private Event FormComponentClick As IFormComponent.ClickEventHandler Implements IFormComponent.Click
    ''' <summary>
    ''' Like FormComponentClick above, these events are private and can only be subscribed to
    ''' through an IFormComponent reference.
    ''' </summary>
    Private Event FormComponentDoubleClick As IFormComponent.DoubleClickEventHandler Implements IFormComponent.DoubleClick
    Private Event FormComponentGotFocus As IFormComponent.GotFocusEventHandler Implements IFormComponent.GotFocus
    Private Event FormComponentLostFocus As IFormComponent.LostFocusEventHandler Implements IFormComponent.LostFocus
    ''' <summary>
    ''' Public on the class itself, unlike the four interface events above.
    ''' </summary>
    Public Event ValueChanged As IFormComponent.ValueChangedEventHandler

    ''' <summary>
    ''' Public so contained controls can forward their own events. The sender is passed through
    ''' unchanged, so handlers see the originating control rather than this component.
    ''' </summary>
    Public Sub RaiseClick(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent FormComponentClick(sender, e)
    End Sub

    Public Sub RaiseDoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent FormComponentDoubleClick(sender, e)
    End Sub

    Public Sub RaiseGotFocus(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent FormComponentGotFocus(sender, e)
    End Sub

    Public Sub RaiseLostFocus(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent FormComponentLostFocus(sender, e)
    End Sub

    ''' <summary>
    ''' Values are passed as given with no comparison, so raising with equal old and new values
    ''' still notifies handlers.
    ''' </summary>
    Public Sub RaiseValueChanged(ByVal sender As Object, ByVal OldValue As Object, ByVal NewValue As Object)
        RaiseEvent ValueChanged(sender, OldValue, NewValue)
    End Sub

#End Region

End Class
#End Region
