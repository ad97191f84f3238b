' A help window that callers reuse as one shared instance and show as a dialog. Callers set
' HelpText, show the form, and then read FullHelpClicked to learn whether the user followed the
' full-help link (result OK) or closed the window (result Cancel). Each showing calls Reset, which
' clears the flag left from the previous use. FullHelpLink exposes the link label so callers can
' adjust it.
Imports System.ComponentModel

Public Class FieldHelp
    Inherits System.Windows.Forms.Form
    Private m_bFullHelpClicked As Boolean = False
    ''' <summary>
    ''' One form is kept for all callers, so flags and text carry over between showings unless they
    ''' are reset.
    ''' </summary>
    Private Shared m_Instance As FieldHelp
    Private Shared m_InstanceLock As String = ""

    Public Shared ReadOnly Property SharedInstance() As FieldHelp
        Get
            If m_Instance Is Nothing Then
                SyncLock (m_InstanceLock)
                    m_Instance = New FieldHelp
                End SyncLock
            End If

            Return m_Instance
        End Get
    End Property

    Public ReadOnly Property FullHelpClicked() As Boolean
        Get
            Return m_bFullHelpClicked
        End Get
    End Property
    Public ReadOnly Property FullHelpLink() As System.Windows.Forms.LinkLabel
        Get
            Return lnkFullHelp
        End Get
    End Property
    Public Property HelpText() As String
        Get
            Return txtDisplay.Text
        End Get
        Set(ByVal Value As String)
            txtDisplay.Text = Value
        End Set
    End Property
    ''' <summary>
    ''' Ending the dialog with a result rather than closing it keeps the shared form alive for
    ''' its next use, and lets Mono enable again the forms that the dialog disabled.
    ''' </summary>
    Private Sub lnkFullHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkFullHelp.Click
        m_bFullHelpClicked = True
        Me.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Clearing the flag here means a caller that checks FullHelpClicked after a Cancel result
    ''' reads False.
    ''' </summary>
    Private Sub DoClose()
        m_bFullHelpClicked = False
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub FieldHelp_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Escape and Return both dismiss the window in the same way as the close button.
        If e.KeyCode = Keys.Escape Or e.KeyCode = Keys.Return Then
            DoClose()
        End If
    End Sub

    ''' <summary>
    ''' Because the form is shared, this must run before each use so that a click from an earlier
    ''' showing is not reported again.
    ''' </summary>
    Public Sub Reset()
        m_bFullHelpClicked = False
        Me.cmdClose.Focus()
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        DoClose()
    End Sub

    Private Sub FieldHelp_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Reset()
    End Sub
End Class
