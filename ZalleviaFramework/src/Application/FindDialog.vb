Namespace Application

    ''' <summary>
    ''' A list of records for the user to look at or pick from: the entity find dialog (a search box above the list
    ''' searches again as the user types), the records that refer to a record, and a record's history.
    ''' </summary>
    Friend Class FindDialog
        Inherits Form

#Region " Private Variables "
        Private ReadOnly m_Search As Func(Of String, DataTable)
        Private ReadOnly txtSearch As New TextBox With {.Dock = DockStyle.Top}
        Private ReadOnly grdList As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False, .RowHeadersVisible = False,
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
#End Region

#Region " Properties "
        ''' <summary>The row the user chose, or Nothing.</summary>
        Friend ReadOnly Property SelectedRow As DataRow
            Get
                If grdList.CurrentRow Is Nothing Then Return Nothing
                Dim view As DataRowView = TryCast(grdList.CurrentRow.DataBoundItem, DataRowView)
                If view Is Nothing Then Return Nothing
                Return view.Row
            End Get
        End Property
#End Region

#Region " Constructor "
        ''' <summary>A list of the rows; with Search, a search box (starting with SearchText) that gives the rows shown.</summary>
        Friend Sub New(ByVal Title As String, ByVal Rows As DataTable, ByVal Search As Func(Of String, DataTable), ByVal SearchText As String, ByVal CanCancel As Boolean)
            Text = Title
            ClientSize = New Size(520, 340)
            StartPosition = FormStartPosition.CenterScreen
            MinimizeBox = False
            ShowInTaskbar = False
            Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 34}
            Dim cmdCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Visible = CanCancel}
            Dim cmdOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
            buttons.Controls.AddRange({cmdCancel, cmdOK})
            Controls.AddRange({grdList, buttons})
            AcceptButton = cmdOK
            CancelButton = If(CanCancel, cmdCancel, cmdOK)
            AddHandler grdList.CellDoubleClick, AddressOf grdList_CellDoubleClick
            m_Search = Search
            If Search IsNot Nothing Then
                Controls.Add(txtSearch)
                txtSearch.Text = SearchText
                AddHandler txtSearch.TextChanged, AddressOf txtSearch_TextChanged
                Rows = Search(SearchText)
            End If
            grdList.DataSource = Rows
        End Sub
#End Region

#Region " Events "
        ''' <summary>A double-clicked row (not the header) is taken as with OK.</summary>
        Private Sub grdList_CellDoubleClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
            If e.RowIndex >= 0 Then DialogResult = DialogResult.OK
        End Sub

        ''' <summary>The search box searches again as the user types.</summary>
        Private Sub txtSearch_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            grdList.DataSource = m_Search(txtSearch.Text)
        End Sub
#End Region

    End Class

End Namespace
