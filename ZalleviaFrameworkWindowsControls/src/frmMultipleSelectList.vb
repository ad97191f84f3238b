' Dialog that lets a user tick any number of lists, filtered by ID, name prefix, entity and list
' type, and hands back the ticked list IDs. Config must run first: it resolves the databases and
' the preselected entity and list type, fills both combos, then runs a first search. Rows in that
' search start ticked when their ID is among the preselected IDs. The Find button reruns the same
' search from the current filters, and a double-click offers to open a list. When the form closes
' with OK, the ticked IDs are copied into m_arSelected, which callers read through SelectedItems,
' GetSelectedCount and GetSelectedItem.
Imports Infragistics.Win.UltraWinGrid


Friend Class frmMultipleSelectList

    ''' <summary>
    ''' MyClass.New runs the designer setup first, so the controls exist before the application and
    ''' data objects are built; Config relies on both objects, and only this constructor creates
    ''' them.
    ''' </summary>
    Public Sub New(UserCredentials As Zallevia.Framework.DataServices.UserCredentials)
        MyClass.New()
        m_oZalleviaApplication = New Framework.Application.ZalleviaApplication(UserCredentials)
        m_oDal = New Zallevia.Framework.DataServices.DataAction(UserCredentials)
    End Sub
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private m_oZalleviaApplication As Zallevia.Framework.Application.ZalleviaApplication
    Private m_oDal As Zallevia.Framework.DataServices.DataAction
    Private m_sCmd As String
    Private m_sListDatabase As String
    Private m_sEntityDatabase As String
    ''' <summary>
    ''' IDs passed to Config; may be Nothing, which IsRecordPreselected treats as nothing
    ''' preselected.
    ''' </summary>
    Private m_arPreselected As ArrayList
    Private m_sFilterName As String
    Private m_lListTypeID As Long
    Private m_lEntityID As Long
    ''' <summary>
    ''' Filled only by TransferGridToArray when the form closes with OK; it starts as an empty list,
    ''' so GetSelectedCount gives 0 rather than -1 before that.
    ''' </summary>
    Private m_arSelected As New ArrayList

    ''' <summary>
    ''' Read-only pairing of an ID with its display name, fixed at construction.
    ''' </summary>
    Private Class IDValue
        Private m_ID As Long
        Private m_Name As String

        Public ReadOnly Property ID() As Long
            Get
                Return (m_ID)
            End Get
        End Property
        Public ReadOnly Property Name() As String
            Get
                Return (m_Name)
            End Get
        End Property
        Public Sub New(ByVal ID As Long, ByVal Name As String)
            m_ID = ID
            m_Name = Name
        End Sub
    End Class

    ''' <summary>
    ''' Order matters: the list type and entity IDs are stored before LoadCombos so it can preselect
    ''' them, and the combos are loaded before FindLists because the search SQL reads their selected
    ''' values. FindLists gets no sender here, so an empty first result shows no message.
    ''' </summary>
    Public Sub Config(EntityName As String, PreselectedIDs As ArrayList, ListName As String, ListTypeID As Long)
        m_sListDatabase = m_oZalleviaApplication.GetEntityBaseDatabase("Lists")
        m_arPreselected = PreselectedIDs
        m_lEntityID = m_oZalleviaApplication.GetEntityID(EntityName)
        m_sEntityDatabase = m_oZalleviaApplication.GetEntityBaseDatabase(EntityName)
        m_lListTypeID = ListTypeID
        Me.txtName.Text = ListName
        LoadCombos()
        FindLists()
    End Sub

    Public ReadOnly Property SelectedItems() As ArrayList
        Get
            Return (m_arSelected)
        End Get
    End Property
    ''' <summary>
    ''' Returns -1 only when the list is Nothing, otherwise its count.
    ''' </summary>
    Public Function GetSelectedCount() As Long
        If m_arSelected Is Nothing Then
            GetSelectedCount = -1
        Else
            GetSelectedCount = m_arSelected.Count
        End If
    End Function
    ''' <summary>
    ''' Linear scan that converts each stored entry with CLng, so entries must be numeric; reaching
    ''' the end without a match returns the default False.
    ''' </summary>
    Public Function IsRecordPreselected(iID As Long) As Boolean
        Dim i As Integer

        If m_arPreselected Is Nothing Then
            Return False
        Else
            For i = 0 To m_arPreselected.Count - 1
                If CLng(m_arPreselected(i)) = iID Then
                    Return True
                End If
            Next

        End If

    End Function
    ''' <summary>
    ''' Out-of-range indexes, negatives included, return -1 instead of raising.
    ''' </summary>
    Public Function GetSelectedItem(iItem As Integer) As Long
        If iItem >= 0 And iItem < GetSelectedCount() Then
            GetSelectedItem = CLng(m_arSelected(iItem))
        Else
            GetSelectedItem = -1
        End If
    End Function
    ''' <summary>
    ''' These toggles let a caller lock a filter that Config set, since each search rereads the
    ''' controls.
    ''' </summary>
    Public Property ListNameEnabled() As Boolean
        Get
            Return txtName.Enabled
        End Get
        Set(Value As Boolean)
            txtName.Enabled = Value
        End Set
    End Property
    Public Property ListTypeEnabled() As Boolean
        Get
            Return cmbListType.Enabled
        End Get
        Set(Value As Boolean)
            cmbListType.Enabled = Value

        End Set
    End Property
    Public Property EntityEnabled() As Boolean
        Get
            Return cmbEntity.Enabled
        End Get
        Set(Value As Boolean)
            cmbEntity.Enabled = Value
        End Set
    End Property

    Private Sub FindLists(Optional ByVal Sender As Object = Nothing)

        Dim sMsg As String
        Dim sSQL As String
        Dim DataRow As DataRow
        Dim dt As DataTable
        Dim MyCursor As Cursor
        Dim UltraDataRow As Infragistics.Win.UltraWinDataSource.UltraDataRow

        ' A non-empty message means the ID box holds non-numeric text; the search is skipped and
        ' the message shown instead.
        sMsg = MyValidate()
        If sMsg = "" Then
            MyCursor = Cursor.Current
            Try
                sSQL = GetFindListSQL()
                dt = m_oDal.GetDataTable(sSQL, DataServices.IZalleviaDataAction.DSLCacheSetting.BypassCache)
                ' Old rows are cleared before the empty-result check, so a Find with no matches
                ' leaves the grid empty.
                udLists.Rows.Clear()


                ' Only the Find button reports an empty result; the Return still runs the Finally
                ' block, which disposes the table and restores the cursor.
                If Sender Is Me.cmdFind AndAlso dt.Rows.Count < 1 Then
                    MessageBox.Show("There were no lists that fit this criteria.", Framework.ExceptionManagement.ExceptionManager.MessageBoxCaption(Me), MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If

                For Each DataRow In dt.Rows
                    UltraDataRow = udLists.Rows.Add(False)
                    ' Column 0 is the tick box, seeded from the preselected IDs; the other columns
                    ' are filled by position, so their order must match the data source.
                    UltraDataRow(0) = IsRecordPreselected(CLng(DataRow("ID")))
                    UltraDataRow(1) = DataRow("ID")
                    UltraDataRow(2) = DataRow("Name")
                    UltraDataRow(3) = DataRow("Description")
                    UltraDataRow(4) = DataRow("ListTypeName")
                    UltraDataRow(5) = DataRow("Entity")
                    UltraDataRow(6) = DataRow("RecordCount")
                Next

            Catch ex As Exception
                Framework.ExceptionManagement.ExceptionManager.Publish(ex)
            Finally
                If Not dt Is Nothing Then dt.Dispose()
                Cursor.Current = MyCursor
            End Try
        Else
            MsgBox(sMsg, MsgBoxStyle.Information, "Zallevia Add To Lists")
        End If

    End Sub

    Private Function GetFindListSQL() As String
        Dim sSQL As String
        Dim sWhere As String

        sSQL = "SELECT ID,Name,RecordCount,ListTypeName,Entity,Description FROM " & m_sListDatabase & ".dbo.vwLists "

        ' Starting with the security filter means the WHERE clause is never empty and each later
        ' condition is joined with AND. For example, ID 12 and name Q1's give Security <> 3 AND
        ' ID=12 AND Name LIKE 'Q1''s%'.
        sWhere = " Security <> 3 "
        If IsNumeric(txtID.Text) Then sWhere = sWhere & IIf(sWhere <> "", " AND ", "").ToString & " ID=" & txtID.Text
        ' Quotes are doubled for the SQL literal, and the trailing % makes this a prefix match.
        If Trim(txtName.Text) <> "" Then sWhere = sWhere & IIf(sWhere <> "", " AND ", "").ToString & " Name LIKE '" & Replace(txtName.Text, "'", "''") & "%'"

        ' The <All> row carries ID -1, so choosing it adds no condition.
        If cmbEntity.SelectedIndex <> -1 AndAlso CLng(cmbEntity.SelectedValue) > 0 Then sWhere = sWhere & IIf(sWhere <> "", " AND ", "").ToString & " EntityID=" & cmbEntity.SelectedValue.ToString

        If cmbListType.SelectedIndex <> -1 AndAlso CLng(cmbListType.SelectedValue) > 0 Then sWhere = sWhere & IIf(sWhere <> "", " AND ", "").ToString & " ListTypeID=" & cmbListType.SelectedValue.ToString

        If sWhere <> "" Then sSQL = sSQL & " WHERE " & sWhere

        GetFindListSQL = sSQL


    End Function
    Private Function LoadSingleCombo(ByVal sSQL As String, ByVal cmb As ComboBox, ByVal lIDMatch As Long) As Boolean
        Dim dt As DataTable
        Dim MyCursor As Cursor

        MyCursor = Cursor.Current
        Try
            Cursor.Current = Cursors.WaitCursor

            ' Each combo gets an extra <All> row with ID -1, joined by UNION to the caller's
            ' query; the search treats it as no filter.
            dt = m_oDal.GetDataTable("SELECT -1 'ID', '<All>' 'Name' UNION " & ControlChars.NewLine & sSQL)
            cmb.DataSource = dt
            cmb.DisplayMember = "Name"
            cmb.ValueMember = "ID"

            ' The match ID is converted to the ID column's type so SelectedValue can compare
            ' equal; any failure is ignored and the combo is left as bound.
            Try
                cmb.SelectedValue = Convert.ChangeType(lIDMatch, dt.Columns("ID").DataType)
            Catch
            End Try
            Return (True)
        Catch ex As Exception
            Framework.ExceptionManagement.ExceptionManager.Publish(ex)
            Return (False)
        Finally
            Cursor.Current = MyCursor
        End Try
    End Function
    Private Function LoadCombos() As Boolean
        Dim sSQL As String

        sSQL = "SELECT ID,Name FROM " & m_sListDatabase & ".dbo.vwListTypes ORDER BY Name ASC"
        ' Entities are loaded only when the list types loaded; the result reports whether both
        ' succeeded.
        If LoadSingleCombo(sSQL, cmbListType, m_lListTypeID) Then


            ' ParentID<=0 limits the combo to top-level entities.
            sSQL = "SELECT ID,Name FROM " & m_oZalleviaApplication.UserCredentials.EntitiesDatabase & ".dbo.vwEntities WHERE ParentID<=0 ORDER BY Name ASC"
            Return LoadSingleCombo(sSQL, cmbEntity, m_lEntityID)
        Else
            Return (False)
        End If
    End Function

    Private Sub cmdFind_Click(sender As Object, e As EventArgs) Handles cmdFind.Click
        FindLists(sender)
    End Sub

    Private Sub ugLists_DoubleClick(sender As Object, e As EventArgs) Handles ugLists.DoubleClick
        If ugLists.ActiveRow Is Nothing Then Return

        ' Asks before opening the active row's list as an entity record.
        If MsgBoxResult.Yes = MsgBox("Would you like to open List ID: " & CStr(ugLists.ActiveRow.Cells("ListID").Value) & " [" & CStr(ugLists.ActiveRow.Cells("Name").Value) & "] ?", MsgBoxStyle.YesNo) Then
            m_oZalleviaApplication.DisplayEntityRecord("Lists", CLng(ugLists.ActiveRow.Cells("ListID").Value))
        End If

    End Sub

    Private Sub frmMultipleSelectList_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim MyPointer As Cursor

        ' Only an OK close collects the ticks; the form is hidden during the copy, and a failed
        ' copy resets DialogResult and cancels the close so the dialog stays open.
        If DialogResult = System.Windows.Forms.DialogResult.OK Then
            MyPointer = Cursor
            Cursor = Cursors.WaitCursor
            Visible = False
            If TransferGridToArray() = False Then
                DialogResult = System.Windows.Forms.DialogResult.None
                e.Cancel = True
            End If
            Cursor = MyPointer
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds m_arSelected from scratch, adding the ListID of each row whose Select cell is true.
    ''' </summary>
    Private Function TransferGridToArray() As Boolean
        Dim iRow As Integer

        Me.m_arSelected.Clear()
        For iRow = 0 To udLists.Rows.Count - 1
            ' The tick and the ID both come from the grid row, so they stay paired when the
            ' grid is sorted.
            If CBool(ugLists.Rows(iRow).Cells("Select").Value) Then
                Me.m_arSelected.Add(CLng(ugLists.Rows(iRow).Cells("ListID").Value))
            End If
        Next
        Return (True)
    End Function

    Private Function MyValidate() As String


        ' A blank ID is allowed; only non-numeric text fails, and that text is selected so the
        ' user can retype it.
        If Trim(Me.txtID.Text) <> "" Then
            If IsNumeric(txtID.Text) = False Then
                MyValidate = "ID must be a numeric value"
                If txtID.Visible Then
                    txtID.Focus()
                    txtID.SelectionStart = 0
                    txtID.SelectionLength = Len(txtID.Text)
                End If
                ' Exit Function returns the message already assigned.
                Exit Function
            End If
        End If

        Return ("")

    End Function

End Class
