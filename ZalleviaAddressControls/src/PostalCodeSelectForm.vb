Imports Zallevia.Framework.BusinessLogic.Address

''' <summary>Asks the user which of the places that share a postal code is meant.</summary>
Public Class PostalCodeSelectForm
    Inherits Form
    Implements IZalleviaPostalCodeMultipleSelectGUI

#Region " Private Variables "
    ''' <summary>
    ''' DataTable column names read for each row, in the same order as the captions added in the
    ''' constructor. Every one of them must be a column of Matches.
    ''' </summary>
    Private Shared ReadOnly s_Columns() As String = {"PostalCode", "City", "State", "County", "CountryName"}
    Private ReadOnly m_Prompt As New Label With {.Location = New Point(8, 8), .AutoSize = True}
    Private ReadOnly m_List As New ListView With {.View = View.Details, .FullRowSelect = True, .MultiSelect = False, .HideSelection = False}
#End Region

#Region " Constructor "
    Public Sub New()
        Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
        Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
        Text = "Select Postal Code"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MinimizeBox = False
        MaximizeBox = False
        ShowInTaskbar = False
        ClientSize = New Size(440, 220)
        m_List.SetBounds(8, 30, 424, 148)
        ' There are five columns of 84 pixels each, 420 in all, so they fit inside the
        ' 424-pixel-wide list.
        For Each caption As String In {"Postal Code", "City", "State", "County", "Country"}
            m_List.Columns.Add(caption, 84)
        Next
        ok.SetBounds(276, 186, 75, 25)
        cancel.SetBounds(357, 186, 75, 25)
        Controls.AddRange(New Control() {m_Prompt, m_List, ok, cancel})
        AcceptButton = ok
        CancelButton = cancel
        AddHandler m_List.DoubleClick, AddressOf m_List_DoubleClick
    End Sub
#End Region

#Region " Public Methods "
    ''' <summary>Shows the matches, the first one chosen; the index of the row the user took, or -1 on Cancel.</summary>
    Public Function SelectPostalCode(ByVal Matches As DataTable) As Integer Implements IZalleviaPostalCodeMultipleSelectGUI.SelectPostalCode
        ' Row 0 is read before anything is shown, so an empty Matches table fails here.
        ' Convert.ToString turns a DBNull postal code into "".
        m_Prompt.Text = "The postal code " & Convert.ToString(Matches.Rows(0)("PostalCode")) & " is used by several places. Choose one:"
        m_List.Items.Clear()
        For Each row As DataRow In Matches.Rows
            ' A ListViewItem built from a String array shows the first value as its text and the
            ' rest as subitems, one per column.
            Dim values(s_Columns.Length - 1) As String
            For i As Integer = 0 To s_Columns.Length - 1
                values(i) = Convert.ToString(row(s_Columns(i)))
            Next
            m_List.Items.Add(New ListViewItem(values))
        Next
        ' The first row is preselected, so pressing OK without clicking returns 0.
        m_List.Items(0).Selected = True
        ' If no row is selected when the dialog closes with OK, -1 is returned, the same as
        ' Cancel.
        If ShowDialog() <> DialogResult.OK OrElse m_List.SelectedIndices.Count = 0 Then Return -1
        ' Items are added in row order, and the list sets no sorting, so this index is the chosen
        ' row's index in Matches.Rows.
        Return m_List.SelectedIndices(0)
    End Function
#End Region

#Region " Events "
    ''' <summary>A double-clicked row is taken as with OK.</summary>
    Private Sub m_List_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        ' Setting DialogResult closes the modal form, so ShowDialog in SelectPostalCode returns OK
        ' with the clicked row selected.
        DialogResult = DialogResult.OK
    End Sub
#End Region

End Class
