Imports System.Drawing.Printing
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement

Namespace BusinessLogic.Reporting

    ''' <summary>
    ''' The report wizard: the user picks one of the reports defined for the record's entity (table Reports) and sees the
    ''' record's row, as the report prints it, on preview pages; Print sends it to a printer. PrintPage draws both.
    ''' </summary>
    Public Class ReportWizardForm
        Inherits Form
        Implements IReportWizard

#Region " Private Variables "
        ''' <summary>
        ''' The list stretches to the full height, rather than snapping to whole items, so no strip
        ''' is left empty under the last report.
        ''' </summary>
        Private ReadOnly lstReports As New ListBox With {.Dock = DockStyle.Left, .Width = 150, .IntegralHeight = False}
        Private ReadOnly pnlPreview As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .AutoScroll = True, .FlowDirection = FlowDirection.TopDown,
                                                                 .WrapContents = False, .BackColor = Color.DimGray}
        ''' <summary>
        ''' Shared by the on-screen preview and the printer: PrintPage draws into whatever Graphics
        ''' it is given, and m_iLine carries the position from one page to the next in both cases.
        ''' </summary>
        Private WithEvents m_Document As New PrintDocument()
        Private m_App As ZalleviaApplication
        Private m_lReportID As Long
        Private m_sSQL As String
        Private m_lEntityID As Long
        Private m_sTitle As String
        Private m_CacheSetting As IZalleviaDataAction.DSLCacheSetting
        Private m_Record As DataRow
        ''' <summary>The next report line to print.</summary>
        Private m_iLine As Integer
#End Region

#Region " Constructor "
        Public Sub New()
            Text = "Print"
            ClientSize = New Size(960, 680)
            StartPosition = FormStartPosition.CenterParent
            MinimizeBox = False
            ShowInTaskbar = False
            Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 34}
            Dim btnClose As New Button With {.Text = "&Close", .DialogResult = DialogResult.Cancel}
            Dim btnPrint As New Button With {.Text = "&Print..."}
            buttons.Controls.AddRange({btnClose, btnPrint})
            ' Docking runs from the last control in the collection to the first, so the buttons
            ' take the bottom, the list the left, and the preview panel, added first, fills what
            ' remains.
            Controls.AddRange({pnlPreview, lstReports, buttons})
            CancelButton = btnClose
            AddHandler btnPrint.Click, AddressOf PrintReport
            ' A new selection rebuilds the preview, and ShowWizard's selection of the first report
            ' draws that one before the form appears.
            AddHandler lstReports.SelectedIndexChanged, AddressOf ShowPreview
        End Sub
#End Region

#Region " IReportWizard Methods "
        ''' <summary>SQL selects the record; ReportID above 0 offers only that report. ReportCategoryID is not used.</summary>
        Public Sub Config(ByVal App As ZalleviaApplication, ByVal ReportID As Long, ByVal ReportCategoryID As Long, ByVal SQL As String, ByVal EntityID As Long, ByVal Title As String, ByVal CacheSetting As IZalleviaDataAction.DSLCacheSetting) Implements IReportWizard.Config
            ' Only stores the arguments for ShowWizard, so Config has to come first.
            m_App = App
            m_lReportID = ReportID
            m_sSQL = SQL
            m_lEntityID = EntityID
            m_sTitle = Title
            m_CacheSetting = CacheSetting
        End Sub

        ''' <summary>Reads the record and the entity's reports and shows the wizard; a message instead when either is missing.</summary>
        Private Function ShowWizard(ByVal Owner As IWin32Window) As DialogResult Implements IReportWizard.ShowDialog
            Dim da As New DataAction(m_App.UserCredentials)
            Dim data As DataTable = da.GetDataTable(m_sSQL, m_CacheSetting)
            ' A ReportID of 0 or below lets every report of the entity through, sorted by name;
            ' ReportID 7 gives report 7 only if its EntityID matches, and otherwise no rows, which
            ' ends in the "no reports" message.
            Dim reports As DataTable = da.GetDataTableParametrized("SELECT ID, Name, Description, Fields FROM " & m_App.UserCredentials.EntitiesDatabase & "..Reports " &
                "WHERE EntityID = @EntityID AND (@ReportID <= 0 OR ID = @ReportID) ORDER BY Name", CommandType.Text,
                {da.GetDataParameter("@EntityID", SqlDbType.BigInt, m_lEntityID), da.GetDataParameter("@ReportID", SqlDbType.BigInt, m_lReportID)})
            Dim entity As String = m_App.Entity(m_lEntityID).DisplayName
            ' When both lists are empty the missing record is the one reported; of the record
            ' query only the first row is ever used.
            If data.Rows.Count = 0 OrElse reports.Rows.Count = 0 Then
                MsgBox(If(data.Rows.Count = 0, "The " & entity & " record was not found.", "There are no reports for " & entity & " records."), MsgBoxStyle.Information, Text)
                Return DialogResult.Cancel
            End If
            m_Record = data.Rows(0)
            Text = "Print " & entity
            For Each row As DataRow In reports.Rows
                ' The whole Reports row is kept as the item's data, which the Report property
                ' reads back for the name and Fields.
                lstReports.Items.Add(New ListItem(CStr(row("Name")), row))
            Next
            ' Raises SelectedIndexChanged, so ShowPreview runs here and the pages are ready when
            ' the dialog opens.
            lstReports.SelectedIndex = 0
            Return ShowDialog(Owner)
        End Function
#End Region

#Region " Report Lines "
        Private ReadOnly Property Report As DataRow
            Get
                ' Needs a selected item; ShowWizard selects the first one before anything reads
                ' this property.
                Return CType(CType(lstReports.SelectedItem, ListItem).Data, DataRow)
            End Get
        End Property

        ''' <summary>What the selected report prints: a caption (the field's display name) and a value per column.</summary>
        Private Function ReportLines() As List(Of String())
            ' Convert.ToString turns a null Fields value into "", so a report without a field list
            ' also takes the first branch below.
            Dim fields As String = Convert.ToString(Report("Fields"))
            Dim columns As New List(Of String)
            If fields = "" Then
                For Each column As DataColumn In m_Record.Table.Columns
                    columns.Add(column.ColumnName)
                Next
            Else
                ' The "|"-separated names give both the choice of columns and their order.
                columns.AddRange(fields.Split("|"c))
            End If
            Dim meta As BusinessLogic.EntityFieldMetaDataList = m_App.Entity(m_lEntityID).EntityMetaData.Fields
            Dim lines As New List(Of String())
            For Each column As String In columns
                ' Listed names the record's query did not return are skipped; "Name|Fax|Phone"
                ' against a record with Name and Phone prints two lines.
                If Not m_Record.Table.Columns.Contains(column) Then Continue For
                Dim caption As String = column
                ' With no metadata entry the raw column name is the caption.
                If meta(column) IsNot Nothing Then caption = meta(column).DisplayName
                lines.Add(New String() {caption, FormatValue(m_Record(column))})
            Next
            Return lines
        End Function

        Private Shared Function FormatValue(ByVal Value As Object) As String
            ' A date at exactly midnight prints as a short date ("d"), any other time as short
            ' date and time ("g"), both in the current culture.
            If TypeOf Value Is Date Then Return CDate(Value).ToString(If(CDate(Value).TimeOfDay = TimeSpan.Zero, "d", "g"))
            ' Two decimals with group separators: 1234.5 gives "1,234.50" under an English
            ' culture.
            If TypeOf Value Is Decimal Then Return CDec(Value).ToString("N2")
            ' DBNull and every other type go through Convert.ToString, so a null value prints as
            ' an empty string.
            Return Convert.ToString(Value)
        End Function
#End Region

#Region " Events "
        Private Sub m_Document_BeginPrint(ByVal sender As Object, ByVal e As PrintEventArgs) Handles m_Document.BeginPrint
            ' Fires only for a real print job, so each job starts with the title at the first
            ' line; ShowPreview resets the counter itself.
            m_iLine = 0
        End Sub

        ''' <summary>Draws a page: the title on the first, then a caption and a value per line, as many as fit.</summary>
        Private Sub m_Document_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs) Handles m_Document.PrintPage
            Dim r As Rectangle = e.MarginBounds
            Dim y As Single = r.Top
            ' Rebuilt on every page while m_iLine indexes into it, so the selection and record
            ' must stay the same across the pages of one run.
            Dim lines As List(Of String()) = ReportLines()
            Using title As New Font(Font.FontFamily, 16, FontStyle.Bold), bold As New Font(Font.FontFamily, 10, FontStyle.Bold), plain As New Font(Font.FontFamily, 10)
                ' m_iLine is 0 only on the first page of a run, so the header block appears once.
                If m_iLine = 0 Then
                    ' VB compares a Nothing string as equal to "", so a missing title also falls
                    ' back to the report name.
                    e.Graphics.DrawString(If(m_sTitle <> "", m_sTitle, CStr(Report("Name"))), title, Brushes.Black, r.Left, y)
                    y += title.GetHeight(e.Graphics) + 4
                    e.Graphics.DrawString(m_App.Entity(m_lEntityID).DisplayName & ", printed " & Date.Now.ToString("g"), plain, Brushes.DimGray, r.Left, y)
                    y += plain.GetHeight(e.Graphics) + 6
                    e.Graphics.DrawLine(Pens.Black, r.Left, y, r.Right, y)
                    y += 10
                End If
                While m_iLine < lines.Count
                    ' Values start 180 units right of the margin and wrap within the rest of the
                    ' width; captions are drawn on one line at the margin.
                    Dim box As New RectangleF(r.Left + 180, y, r.Width - 180, 0)
                    box.Height = Math.Max(bold.GetHeight(e.Graphics), e.Graphics.MeasureString(lines(m_iLine)(1), plain, CInt(box.Width)).Height)
                    ' Breaks the page when the row would cross the bottom margin, except for a row
                    ' at the very top of a page: a value taller than a page is then drawn and
                    ' clipped rather than starting new pages forever. m_iLine stays on this row,
                    ' so the next page begins with it.
                    If box.Bottom > r.Bottom AndAlso y > r.Top Then
                        e.HasMorePages = True
                        Return
                    End If
                    e.Graphics.DrawString(lines(m_iLine)(0), bold, Brushes.Black, r.Left, y)
                    e.Graphics.DrawString(lines(m_iLine)(1), plain, Brushes.Black, box)
                    y = box.Bottom + 6
                    m_iLine += 1
                End While
            End Using
        End Sub

        ''' <summary>Shows the selected report's pages: Letter size with one-inch margins drawn by PrintPage at 90 dots an inch.</summary>
        Private Sub ShowPreview(ByVal sender As Object, ByVal e As EventArgs)
            Dim oldPages As New List(Of PictureBox)
            ' Collected first because disposing a control removes it from pnlPreview.Controls
            ' during the enumeration.
            For Each ctl As Control In pnlPreview.Controls
                If TypeOf ctl Is PictureBox Then oldPages.Add(CType(ctl, PictureBox))
            Next
            For Each old As PictureBox In oldPages
                old.Image.Dispose()
                old.Dispose()
            Next
            m_Document.DocumentName = CStr(Report("Name"))
            ' BeginPrint does not fire when PrintPage is called directly, so the counter is reset
            ' here.
            m_iLine = 0
            Dim args As PrintPageEventArgs
            Do
                ' PrintPage works in hundredths of an inch as on a printer; at the 0.9 scale the
                ' Letter page of 850 by 1100 becomes 765 by 990 pixels, and the 100-dpi resolution
                ' gives point-size fonts the same proportion to the page as on paper.
                Dim page As New Bitmap(765, 990)
                page.SetResolution(100, 100)
                Using g As Graphics = Graphics.FromImage(page)
                    g.Clear(Color.White)
                    g.ScaleTransform(0.9F, 0.9F)
                    ' Margins of 100 units are one inch on each side of Letter; PrintPage reads
                    ' only Graphics, MarginBounds and HasMorePages, so no page settings are
                    ' passed.
                    args = New PrintPageEventArgs(g, New Rectangle(100, 100, 650, 900), New Rectangle(0, 0, 850, 1100), Nothing)
                    m_Document_PrintPage(m_Document, args)
                End Using
                pnlPreview.Controls.Add(New PictureBox With {.Image = page, .SizeMode = PictureBoxSizeMode.AutoSize, .Margin = New Padding(12)})
            Loop While args.HasMorePages
        End Sub

        Private Sub PrintReport(ByVal sender As Object, ByVal e As EventArgs)
            Try
                Using dlg As New PrintDialog With {.Document = m_Document, .UseEXDialog = True}
                    ' Print raises BeginPrint and then PrintPage until HasMorePages stays False,
                    ' using the printer chosen in the dialog.
                    If dlg.ShowDialog(Me) = DialogResult.OK Then m_Document.Print()
                End Using
            Catch ex As Exception
                ExceptionManager.PublishAndDisplayException(Me, ex)
            End Try
        End Sub
#End Region

#Region " Protected Methods "
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' The print document is created by the form, so it is released with it; the child
            ' controls are disposed by the base class.
            If disposing Then m_Document.Dispose()
            MyBase.Dispose(disposing)
        End Sub
#End Region

    End Class

End Namespace
