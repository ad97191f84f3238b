''' <summary>
''' Dialog object used to display controls to the user for saving as pending entity record
''' </summary>
Public Class SaveAsPendingDialog
    ''' <summary>
    ''' Always 1, since nothing in this class changes it.
    ''' </summary>
    Private m_lPendingChangeTypeID As Long = 1
    Private m_bIsLoaded As Boolean = False
    Private m_bIsOK As Boolean = False
    ''' <summary>
    ''' Returns the pending change type ID
    ''' </summary>
    Public ReadOnly Property PendingChangeTypeID() As Long
        Get
            Return m_lPendingChangeTypeID
        End Get
    End Property

    ''' <summary>
    ''' Returns the date selected in the scheduled date picker
    ''' </summary>
    Public ReadOnly Property ScheduledDate() As Date
        Get
            ' Read from the picker on each call, so it returns whatever the picker holds at that
            ' moment.
            Return dtpScheduledDate.Value
        End Get
    End Property

    ''' <summary>
    ''' Returns true if user pressed the OK button
    ''' </summary>
    Public ReadOnly Property IsOK() As Boolean
        Get
            Return m_bIsOK
        End Get
    End Property

    Private Sub SetupForm(ByVal bRefreshList As Boolean)
        ' Runs on every showing, so a stale date or an earlier OK does not carry over.
        Me.dtpScheduledDate.Value = Now
        m_bIsOK = False
    End Sub

    Private Sub SaveAsPendingDialog_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        ' only reload the list if we havent loaded before
        ' VisibleChanged comes on every showing, where Shown may come only on the first.
        If Me.Visible Then SetupForm(Not m_bIsLoaded)
    End Sub
    Private Sub LoadPCTypes()
        Me.m_bIsLoaded = True
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        m_bIsOK = False
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        ' Callers can read IsOK as well as DialogResult.
        m_bIsOK = True
    End Sub
End Class
