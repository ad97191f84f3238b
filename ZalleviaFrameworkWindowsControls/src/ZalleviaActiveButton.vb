' A button that plugs into form templates through IFormComponent: the template sets its caption,
' and it re-raises its click and focus events to listeners. Mouse enter and leave toggle a flag
' and the back color, then invalidate, so Paint draws a one-pixel highlight outline only while the
' pointer is inside. The outline is dotted when the button has focus. Tooltip text lives in one
' ToolTip shared by all instances and created on first set. FormComponentConfig must run before
' Refresh can reapply the template's "Text" property.
Option Strict On
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Runtime.CompilerServices.RuntimeHelpers
Imports System.Security.Principal
Imports System.Windows.Forms
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.DataServices
Imports Infragistics.Win.Misc
Imports Infragistics.Win


' A wrapper class for the default button
' Primary purpose is to add a tooltip for form components
<ToolboxItem(True), ToolboxBitmap(GetType(ZalleviaCheckBox), "Zallevia.Framework.WindowsControls.ZalleviaCheckBox.bmp")>
Public Class ZalleviaActiveButton
    Inherits UltraButton
    Implements IFormComponent

    ''' <summary>
    ''' One ToolTip for every instance; it stays Nothing until some instance first sets ToolTipText,
    ''' so earlier reads return Nothing.
    ''' </summary>
    Private Shared m_SharedToolTip As ToolTip = Nothing
    Private Shared m_ToolTipLock As String = ""

    ''' <summary>
    ''' Written by MouseEnter and MouseLeave and read by Paint to decide whether the outline is
    ''' drawn.
    ''' </summary>
    Private m_bMouseInside As Boolean
    ''' <summary>
    ''' Kept from FormComponentConfig so Refresh can reapply the template's caption later; Nothing
    ''' until that call.
    ''' </summary>
    Private m_oFormTemplateContext As ZalleviaFormTemplateContext

    Public Event Click(ByVal sender As Object, ByVal e As System.EventArgs) Implements IFormComponent.Click
    Public Event DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Implements IFormComponent.DoubleClick
    Public Event GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Implements IFormComponent.GotFocus
    Public Event LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Implements IFormComponent.LostFocus
    ''' <summary>
    ''' Raised only from OnClick, with both value arguments 0.
    ''' </summary>
    Public Event ValueChanged As IFormComponent.ValueChangedEventHandler


    Public Property ToolTipText() As String
        Get
            If m_SharedToolTip Is Nothing Then
                Return Nothing
            End If
            Return m_SharedToolTip.GetToolTip(Me)
        End Get
        Set(ByVal value As String)
            If m_SharedToolTip Is Nothing Then
                SyncLock m_ToolTipLock
                    m_SharedToolTip = New ToolTip
                End SyncLock
            End If
            ' The shared ToolTip stores text per control, so each button keeps its own text while
            ' sharing one component.
            m_SharedToolTip.SetToolTip(Me, value)
        End Set
    End Property

    Public Sub New()
        m_bMouseInside = False
        ButtonStyle = CType(9, Infragistics.Win.UIElementButtonStyle)
        ShowOutline = False
    End Sub

    Private Sub ZalleviaButton_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        m_bMouseInside = True
        ' Invalidate follows the color change so that Paint runs again with the flag already set.
        BackColor = Color.FromArgb(181, 190, 214)
        MyBase.Invalidate()
    End Sub

    Private Sub ZalleviaButton_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        m_bMouseInside = False
        BackColor = SystemColors.Control
        MyBase.Invalidate()
    End Sub

    Private Sub ZalleviaActiveButton_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        If m_bMouseInside Then
            ' Width and Height drop by one because DrawRectangle draws its right and bottom edges
            ' on the pixel at X+Width and Y+Height. For a 75x23 button, the 74x22 rectangle puts
            ' those edges on pixels 74 and 22, the last ones inside the client area.
            Dim rect As New Rectangle(ClientRectangle.X, ClientRectangle.Y, ClientRectangle.Width - 1, ClientRectangle.Height - 1)
            Dim oPen As Pen = New Pen(SystemColors.Highlight, 1)
            If Me.Focused Then
                oPen.DashStyle = DashStyle.Dot
            End If
            e.Graphics.DrawRectangle(oPen, rect)
            ' The pen is built on every paint, so it is disposed here after its single use.
            oPen.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Click goes out first; an exception from a ValueChanged handler is published through
    ''' ExceptionManager instead of reaching the caller.
    ''' </summary>
    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        RaiseEvent Click(Me, e)

        Try
            RaiseEvent ValueChanged(Me, 0, 0)
        Catch Exp As Exception
            ExceptionManager.Publish(Exp)
        End Try
    End Sub

    Protected Overrides Sub OnDoubleClick(ByVal e As System.EventArgs)
        RaiseEvent DoubleClick(Me, e)
    End Sub

    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        RaiseEvent GotFocus(Me, e)
    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        RaiseEvent LostFocus(Me, e)
    End Sub

    Public ReadOnly Property Control() As System.Windows.Forms.Control Implements IFormComponent.Control
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Stores the context, then sets the caption from its "Text" property, trimmed. If Properties
    ''' or the key is missing, Text is left unchanged.
    ''' </summary>
    Public Sub FormComponentConfig(ByVal FormTemplateContext As ZalleviaFormTemplateContext) Implements IFormComponent.FormComponentConfig
        m_oFormTemplateContext = FormTemplateContext

        If Not FormTemplateContext.Properties Is Nothing Then
            If Not FormTemplateContext.Properties("Text") Is Nothing Then
                Me.Text = Convert.ToString(FormTemplateContext.Properties("Text")).Trim
            End If
        End If
    End Sub

    Public ReadOnly Property FormTemplateContext() As ZalleviaFormTemplateContext Implements IFormComponent.FormTemplateContext
        Get
            Return m_oFormTemplateContext
        End Get
    End Property

    Public Sub Hide() Implements IFormComponent.Hide
        MyBase.Hide()
    End Sub

    ''' <summary>
    ''' Base refresh runs first, then the caption is re-read from the stored context; if
    ''' FormComponentConfig was never called, only the base refresh happens.
    ''' </summary>
    Public Overrides Sub Refresh() Implements IFormComponent.Refresh
        MyBase.Refresh()

        If Not m_oFormTemplateContext Is Nothing Then
            If Not m_oFormTemplateContext.Properties Is Nothing Then
                If Not m_oFormTemplateContext.Properties("Text") Is Nothing Then
                    Me.Text = Convert.ToString(FormTemplateContext.Properties("Text")).Trim
                End If
            End If
        End If
    End Sub

    Public Overloads Sub Show() Implements IFormComponent.Show
        Show(False)
    End Sub

    ''' <summary>
    ''' With Refresh True, the caption is re-read from the template before showing; the
    ''' parameterless overload passes False.
    ''' </summary>
    Public Overloads Sub Show(ByVal Refresh As Boolean) Implements IFormComponent.Show
        If Refresh Then
            Me.Refresh()
        End If
        MyBase.Show()
    End Sub


    ''' <summary>
    ''' The button holds no value, so nothing is written and Cancel keeps the value it was passed.
    ''' </summary>
    Public Sub TransferDataToObject(ByRef Cancel As Boolean) Implements IFormComponent.TransferDataToObject
        'Does nothing.
    End Sub

End Class
