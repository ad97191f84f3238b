Option Explicit On
Imports System.ComponentModel

#Region " IFormComponent, ZalleviaFormComponent "
''' <summary>
''' Represents an object that can be part of an ZalleviaForm
''' </summary>
''' <remarks>
''' Classes that implement this interface can be used by an ZalleviaForm
''' </remarks>
Public Interface IFormComponent
    ''' <summary>
    ''' TransferDataToObject is called on each active form component to update the 
    ''' associated Entity/Relation object data values for updating the database
    ''' </summary>
    ''' <param name="Cancel">Reference variable.  Mark it with True if you don't want the operation to successful
    ''' </param>
    ''' <remarks>
    ''' A component object that has Zallevia data (as opposed to a button or other 
    ''' UI element) should implement this behavior as necessary.
    ''' </remarks>
    Sub TransferDataToObject(ByRef Cancel As Boolean)
    ''' <summary>
    ''' Populates or refreshes data or contents of object with data
    ''' </summary>
    ''' <remarks>
    ''' Useful to call if the data changes externally on an object dependent 
    ''' upon that data for operation.
    ''' </remarks>
    Sub Refresh()

    ''' <summary>
    ''' This method tells the object to bring it to front of parent and/or change
    ''' its Visible property to 'true' if false
    ''' </summary>
    ''' <remarks>
    ''' This method will be called as a result of a parent form calling its
    ''' Show() method -- passing Me to the IFormComponent objects/derived classes
    ''' to let them take action appropriate for their visibility and state
    ''' if necessary.
    ''' Also equivalent to Refresh(True)
    ''' </remarks>
    Sub Show()
    ''' <summary>
    ''' This method tells the object to bring it to front of parent and/or change
    ''' its Visible property to 'true' if false. Refresh should it be True and mark
    ''' RefreshOnShow as false.
    ''' </summary>
    ''' <remarks>
    ''' This method will be called as a result of a parent form calling its
    ''' Show(NOT) method -- Show() doesn't refresh, but Show(true) does.  Passing Me 
    ''' to the IFormComponent objects/derived classes
    ''' to let them take action appropriate for their visibility and state
    ''' if necessary.  RefreshOnShow is reset here and set in RefreshData so that
    ''' the refresh happens only once if it was explicitly called.
    ''' </remarks>
    Sub Show(ByVal Refresh As Boolean)

    ''' <summary>
    ''' This method tells the object to remove self from parent and/or change
    ''' its Visible property to 'false' if true
    ''' </summary>
    ''' <remarks>
    ''' This method will be called as a result of a parent form calling its
    ''' Hide() method -- passing Me to the IFormComponent objects/derived classes
    ''' to let them take action appropriate for their visibility and state
    ''' if necessary.
    ''' </remarks>
    Sub Hide()

    ''' <summary>
    ''' FormComponentConfig is called to initialize in design time
    ''' </summary>
    ''' <param name="FormTemplateContext">The Parent form</param>
    Sub FormComponentConfig(ByVal FormTemplateContext As ZalleviaFormTemplateContext)
    ReadOnly Property FormTemplateContext() As ZalleviaFormTemplateContext
    ReadOnly Property Control() As Control

    ''' <summary>
    ''' Control reports that it has gotten focus
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Event GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Control reports that it has lost focus
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Event LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Control reports that it has been clicked
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Event Click(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Control reports has been double clicked
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Event DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Nested in the interface, so outside code refers to it as
    ''' IFormComponent.ValueChangedEventHandler. It passes the old and new values directly
    ''' instead of an EventArgs object; both are typed Object, so a handler must cast them to
    ''' the field's type. No event in this interface is declared with this delegate, so any
    ''' event using it is declared by the implementing class.
    ''' </summary>
    Delegate Sub ValueChangedEventHandler(ByVal sender As Object, ByVal OldValue As Object, ByVal NewValue As Object)
End Interface
#End Region
