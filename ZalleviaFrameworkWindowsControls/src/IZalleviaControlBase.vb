Option Explicit On
Imports System.ComponentModel
Imports System.Runtime.InteropServices

#Region " IZalleviaControlBase, ZalleviaControlBase, IZalleviaDataFieldControlBase, ZalleviaDataFieldControlBase "
''' <summary>
''' Represents a control that can be part of an ZalleviaForm.
''' </summary>
''' <remarks>
''' Classes that implement this interface can be used by an ZalleviaForm
''' </remarks>
Public Interface IZalleviaControlBase
    Inherits IFormComponent

    ''' <summary>
    ''' Lets the control do final initialization
    ''' </summary>
    Sub BoundControlConfig()

    ''' <summary>
    ''' The IDataControl object that this IZalleviaControlBase object belongs too
    ''' </summary>
    ''' <value>
    ''' m_DataControl will be set to the IZalleviaDataControl container
    ''' </value>
    Property DataControl() As IDataControl

    ''' <summary>
    ''' Clear the data from the control.
    ''' </summary>
    ''' <remarks>
    ''' The base class clears FieldEdit.
    ''' When the control is used in data mode.  
    ''' When being used by a user, this method should clear the user entered data or selection
    ''' </remarks>
    Sub ClearData()

#Region " Events "
    ' These events are sent from the concrete descendant of ZalleviaControlBase who
    ' is reporting the event.  ZalleviaControlBase relays these events -- normally
    ' nothing special is done in the handler, but it's still worth being aware of them.
    Event KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    ''' <summary>
    ''' KeyPress carries the typed character in KeyPressEventArgs, while KeyDown and KeyUp carry
    ''' the key code and modifiers.
    ''' </summary>
    Event KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
    Event KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    ''' <summary>
    ''' MouseDown and MouseMove carry position and buttons; MouseEnter, MouseHover and
    ''' MouseLeave carry only EventArgs, so no position is available from them.
    ''' </summary>
    Event MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Event MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
    Event MouseHover(ByVal sender As Object, ByVal e As System.EventArgs)
    Event MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
    Event MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    ''' <summary>
    ''' The signatures match the Windows Forms control events, so an implementer can relay its
    ''' own sender and e unchanged.
    ''' </summary>
    Event VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Event TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
#End Region
End Interface
''' <summary>
''' Extends the control contract for a control tied to one named field of the record.
''' </summary>
Public Interface IZalleviaDataFieldControlBase
    Inherits IZalleviaControlBase

    ''' <summary>
    ''' The field NAME that the constrol will represent
    ''' </summary>
    ''' <value>
    ''' m_strFieldName will be set to the field name
    ''' </value>
    Property DataField() As String
    ''' <summary>The field's value as the control shows it.</summary>
    Property Value() As Object
    ''' <summary>
    ''' Read, Edit and Required have no setter here, so consumers can only query them and each
    ''' implementer decides how they are set.
    ''' </summary>
    ReadOnly Property Read() As Boolean
    ReadOnly Property Edit() As Boolean
    ReadOnly Property Required() As Boolean
    Property LabelText() As String
    ''' <summary>
    ''' Font, ContentAlignment and Size are not imported in this file; they resolve through
    ''' project-level imports of System.Drawing, so moving the file to a project without that
    ''' import breaks compilation.
    ''' </summary>
    Property Font As Font
    Property LabelFont As Font
    Property LabelRequiredFont As Font
    ''' <summary>
    ''' LabelText, ShowLabel, LabelTextAlign and LabelSize control the caption apart from the
    ''' field font.
    ''' </summary>
    Property ShowLabel As Boolean
    Property LabelTextAlign As ContentAlignment
    Property LabelSize As Size

End Interface

#End Region
