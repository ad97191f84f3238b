Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.GenericWizard

''' <summary>
''' A small wizard window: shows the current page with the entity fields it names, and hands its Next, Back, Finish,
''' Cancel and Help buttons to WizardProcessor.HandlePageChange.
''' </summary>
Public Class WizardForm
    Inherits Form

#Region " Private Variables "
    Private ReadOnly m_oApp As ZalleviaApplication
    ''' <summary>
    ''' WithEvents so that ProcessGUIEvent below can ask the user while HandlePageChange runs.
    ''' </summary>
    Private WithEvents m_oProcessor As New WizardProcessor()
    Private ReadOnly m_oWizard As Wizard
    Private ReadOnly m_oGE As ZalleviaGenericEntityBase
    Private m_oPage As WizardPage
    ''' <summary>
    ''' Set by ProcessGUIEvent during HandlePageChange; MovePage clears it before the call and
    ''' checks it after.
    ''' </summary>
    Private m_bCancelRefused As Boolean
    Private ReadOnly lblTitle As New Label With {.Dock = DockStyle.Top, .Height = 28, .Font = New Font(SystemFonts.DefaultFont.FontFamily, 12, FontStyle.Bold)}
    Private ReadOnly lblDescription As New Label With {.Dock = DockStyle.Top, .Height = 36}
    Private ReadOnly pnlFields As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .AutoScroll = True}
    Private ReadOnly pnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 36, .FlowDirection = FlowDirection.RightToLeft}
#End Region

#Region " Constructor "
    Public Sub New(ByVal App As ZalleviaApplication, ByVal WizardID As Long)
        m_oApp = App
        m_oProcessor.Application = App
        ' Nothing means no wizard of that ID; the process then ends with exit code 1 from inside
        ' the constructor, before any window is shown.
        m_oWizard = m_oProcessor.MetadataCache(WizardID)
        If m_oWizard Is Nothing Then
            MessageBox.Show("There is no wizard with the ID " & WizardID & ".", "Wizard", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Environment.Exit(1)
        End If
        Dim da As New DataAction(App.UserCredentials)
        ' Rows(0) relies on the Wizards row that the metadata lookup above has just found.
        Dim entity As Object = da.GetDataTableParametrized("SELECT EntityName FROM Wizards WHERE ID = @ID", CommandType.Text, {da.GetDataParameter("@ID", SqlDbType.BigInt, WizardID)}).Rows(0)(0)
        m_oGE = App.GetEntityObject(CStr(entity), -1)
        Text = m_oWizard.Name
        ClientSize = New Size(460, 260)
        ' In the right-to-left strip the first button added sits rightmost, so the row reads Help,
        ' Back, Next, Finish, Cancel; each keeps its movement type in Tag for MoveButton_Click.
        For Each t As WizardPage.PageMovementType In {WizardPage.PageMovementType.Cancel, WizardPage.PageMovementType.Finish, WizardPage.PageMovementType.Next, WizardPage.PageMovementType.Back, WizardPage.PageMovementType.Help}
            Dim b As New Button With {.Text = t.ToString(), .Tag = t}
            AddHandler b.Click, AddressOf MoveButton_Click
            pnlButtons.Controls.Add(b)
        Next
        ' Docking runs from the last control to the first: buttons at the bottom, title on top,
        ' description under it, and the fields panel fills the rest.
        Controls.AddRange({pnlFields, lblDescription, lblTitle, pnlButtons})
        ShowPage(m_oWizard.Pages(0))
    End Sub
#End Region

#Region " Properties "
    ''' <summary>The page on show.</summary>
    Public ReadOnly Property CurrentPage As WizardPage
        Get
            Return m_oPage
        End Get
    End Property
#End Region

#Region " Public Methods "
    ''' <summary>Writes the page's fields to the record and hands the button to the wizard processor.</summary>
    Public Sub MovePage(ByVal Type As WizardPage.PageMovementType)
        ' ShowPage names each text box after its field, so every value goes back to the record as
        ' text under that name; the labels are skipped.
        For Each ctl As Control In pnlFields.Controls
            If TypeOf ctl Is TextBox Then m_oGE.SetValue(ctl.Name, ctl.Text)
        Next
        Dim result As WizardPageResult = Nothing
        m_bCancelRefused = False
        Dim nextPage As WizardPage = m_oProcessor.HandlePageChange(m_oPage, m_oGE, Type, result)
        ' A result left as Nothing, or a cancel the user declined, keeps the form on the same
        ' page.
        If result Is Nothing OrElse m_bCancelRefused Then Return
        Select Case result.Result
            Case ResultCode.ContinueToSpecifiedPage
                If nextPage IsNot Nothing Then ShowPage(nextPage)
            Case ResultCode.FinishWizard, ResultCode.CancelWizard
                ' Finish closes with OK and Cancel with Cancel; when the form was started by
                ' Application.Run, as Program does, closing it also ends the program.
                DialogResult = If(result.Result = ResultCode.FinishWizard, DialogResult.OK, DialogResult.Cancel)
                Close()
            Case ResultCode.InternalError
                MessageBox.Show(Me, result.UserMessage, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Select
    End Sub
#End Region

#Region " Private Methods "
    Private Sub ShowPage(ByVal Page As WizardPage)
        m_oPage = Page
        Dim da As New DataAction(m_oApp.UserCredentials)
        ' Rows(0) needs a WizardPages row for the page's ID.
        Dim row As DataRow = da.GetDataTableParametrized("SELECT Description, Fields FROM WizardPages WHERE ID = @ID", CommandType.Text, {da.GetDataParameter("@ID", SqlDbType.BigInt, Page.ID)}).Rows(0)
        lblTitle.Text = Page.Name
        lblDescription.Text = Convert.ToString(row("Description"))
        ' Backwards, because disposing a control removes it from the collection and would shift
        ' the indices still to come.
        For i As Integer = pnlFields.Controls.Count - 1 To 0 Step -1
            pnlFields.Controls(i).Dispose()
        Next
        pnlFields.Controls.Clear()
        ' Empty entries are dropped but spaces are kept, so "Name,,Phone" gives two fields and "
        ' Phone" is looked up with its space. Each field fills one row of the two-column table:
        ' caption, then box.
        For Each field As String In Convert.ToString(row("Fields")).Split({","c}, StringSplitOptions.RemoveEmptyEntries)
            pnlFields.Controls.Add(New Label With {.Text = field, .AutoSize = True})
            pnlFields.Controls.Add(New TextBox With {.Name = field, .Width = 250, .Text = Convert.ToString(m_oGE.GetValue(field))})
        Next
    End Sub
#End Region

#Region " Events "
    ''' <summary>Each button hands its movement type, kept in its Tag, to MovePage.</summary>
    Private Sub MoveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        MovePage(CType(CType(sender, Button).Tag, WizardPage.PageMovementType))
    End Sub

    Private Sub m_oProcessor_ProcessGUIEvent(ByVal EventType As WizardPage.PageMovementType, ByRef Result As Boolean) Handles m_oProcessor.ProcessGUIEvent
        If EventType = WizardPage.PageMovementType.Cancel Then
            ' Only Cancel asks the user; for every other type Result stays as it came in, and a No
            ' is remembered so MovePage stays on the page.
            Result = MessageBox.Show(Me, "Cancel the wizard?", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
            m_bCancelRefused = Not Result
        End If
    End Sub
#End Region

End Class
