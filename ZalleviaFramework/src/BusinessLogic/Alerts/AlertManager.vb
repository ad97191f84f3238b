Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices

Namespace BusinessLogic.Alerts

    ''' <summary>The active alerts linked to one record (table Alerts), newest first.</summary>
    Public Class AlertManager

#Region " Private Variables "
        ''' <summary>
        ''' The application supplies the user's credentials, which give both the data connection and
        ''' the name of the entities database used in the query.
        ''' </summary>
        Private ReadOnly m_App As ZalleviaApplication
        Private ReadOnly m_lEntityID As Long
        Private ReadOnly m_lRecordID As Long
        ''' <summary>
        ''' Stays Nothing until the alerts are first read. After that the table is kept for the life
        ''' of this instance, so alerts added or deactivated later are not seen.
        ''' </summary>
        Private m_Alerts As DataTable
#End Region

#Region " Properties "
        Private ReadOnly Property Alerts As DataTable
            Get
                ' Reads the alerts lazily, once. AlertCount and ShowListDialog both go through
                ' this property, so whichever runs first triggers the read.
                If m_Alerts Is Nothing Then m_Alerts = ReadAlerts()
                Return m_Alerts
            End Get
        End Property

        Public ReadOnly Property AlertCount As Integer
            Get
                Return Alerts.Rows.Count
            End Get
        End Property
#End Region

#Region " Constructor "
        ''' <summary>Load reads the alerts now; otherwise they are read when first asked for.</summary>
        Public Sub New(ByVal App As ZalleviaApplication, ByVal Load As Boolean, ByVal EntityID As Long, ByVal RecordID As Long)
            m_App = App
            m_lEntityID = EntityID
            m_lRecordID = RecordID
            ' With Load False, nothing is read until Alerts is first used.
            If Load Then m_Alerts = ReadAlerts()
        End Sub
#End Region

#Region " Public Methods "
        ''' <summary>Shows the alerts in a list (date, subject, message) until the user closes it.</summary>
        Public Sub ShowListDialog()
            Using dlg As New Form With {.Text = "Zallevia Alerts", .ClientSize = New Size(620, 240), .StartPosition = FormStartPosition.CenterParent,
                                        .MinimizeBox = False, .MaximizeBox = False, .ShowInTaskbar = False}
                Dim list As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True}
                list.Columns.Add("Date", 130)
                list.Columns.Add("Subject", 180)
                list.Columns.Add("Message", 300)
                ' Rows arrive ordered by AlertDate descending, so the list shows the newest first.
                For Each row As DataRow In Alerts.Rows
                    ' Convert.ToString turns a DBNull column into an empty string, so a missing
                    ' subject or message shows as a blank cell.
                    list.Items.Add(New ListViewItem({Convert.ToString(row("AlertDate")), Convert.ToString(row("Subject")), Convert.ToString(row("Message"))}))
                Next
                ' A button whose DialogResult is set closes the modal dialog when clicked. Setting
                ' it as CancelButton below also lets Esc close it.
                Dim close As New Button With {.Text = "&Close", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.Cancel}
                ' The button is added last, so it sits at the back of the z-order and is docked to
                ' the bottom first. The list then fills the space above it instead of covering it.
                dlg.Controls.AddRange({list, close})
                dlg.CancelButton = close
                dlg.ShowDialog()
            End Using
        End Sub
#End Region

#Region " Private Methods "
        Private Function ReadAlerts() As DataTable
            Dim da As New DataAction(m_App.UserCredentials)
            ' Only the database name is concatenated into the text. The entity and record IDs go
            ' in as BigInt parameters, and only rows with Active = 1 are returned.
            Return da.GetDataTableParametrized("SELECT AlertDate, Subject, Message FROM " & m_App.UserCredentials.EntitiesDatabase & "..Alerts " &
                                               "WHERE EntityID = @EntityID AND RecordID = @RecordID AND Active = 1 ORDER BY AlertDate DESC", CommandType.Text,
                                               {da.GetDataParameter("@EntityID", SqlDbType.BigInt, m_lEntityID), da.GetDataParameter("@RecordID", SqlDbType.BigInt, m_lRecordID)})
        End Function
#End Region

    End Class

End Namespace
