Imports System.IO
Imports Zallevia.Framework.DataServices

Namespace ObjectRepository

    ''' <summary>
    ''' The named objects (help files, language definitions, images…) kept in the RepositoryObjects table of the
    ''' entities database. An object is used through a copy in a local cache folder.
    ''' </summary>
    Public Class ZalleviaObjectRepository

#Region " Private Variables "
        Private ReadOnly m_Credentials As UserCredentials
        ''' <summary>The folder that retrieved objects are copied to.</summary>
        Private Shared ReadOnly m_CacheFolder As String = Path.Combine(Path.GetTempPath(), "Zallevia", "ObjectRepository")
#End Region

#Region " Constructor "
        Public Sub New(ByVal Credentials As UserCredentials)
            m_Credentials = Credentials
        End Sub
#End Region

#Region " Public Methods "
        ''' <summary>
        ''' Copies the named object to the cache folder (under its file name) and returns the copy's path; Nothing when
        ''' there is no such object. A copy that is in use (an open help file, a loaded assembly) is kept as it is.
        ''' </summary>
        Public Function RetrieveObjectByName(ByVal Name As String) As String
            If String.IsNullOrEmpty(Name) Then Return Nothing
            Dim da As New DataAction(m_Credentials)
            Dim sql As String = "SELECT TOP 1 Name, FileName, IsBinary, Content FROM " & m_Credentials.EntitiesDatabase & "..RepositoryObjects WHERE Name = @Name ORDER BY ID"
            Dim dt As DataTable = da.GetDataTableParametrized(sql, CommandType.Text, {da.GetDataParameter("@Name", SqlDbType.NVarChar, Name.Trim())})
            If dt.Rows.Count = 0 Then Return Nothing
            Dim row As DataRow = dt.Rows(0)
            Dim fileName As String = If(IsDBNull(row("FileName")) OrElse CStr(row("FileName")).Trim() = "", CStr(row("Name")), CStr(row("FileName")))
            Dim target As String = Path.Combine(m_CacheFolder, Path.GetFileName(fileName.Trim()))
            Dim content As String = If(IsDBNull(row("Content")), "", CStr(row("Content")))
            Directory.CreateDirectory(m_CacheFolder)
            Try
                If Not IsDBNull(row("IsBinary")) AndAlso CBool(row("IsBinary")) Then
                    File.WriteAllBytes(target, Convert.FromBase64String(content))
                Else
                    File.WriteAllText(target, content)
                End If
            Catch ex As IOException When File.Exists(target)
            End Try
            Return target
        End Function

        ''' <summary>Lets the user pick an object; True with ObjectID set to its name when the user chose one.</summary>
        Public Function DisplayObjectSelectionDialog(ByRef ObjectID As String) As Boolean
            Dim da As New DataAction(m_Credentials)
            Dim dt As DataTable = da.GetDataTable("SELECT Name FROM " & m_Credentials.EntitiesDatabase & "..RepositoryObjects ORDER BY Name")
            Using dialog As New Form, list As New ListBox, ok As New Button, cancel As New Button
                dialog.Text = "Select Repository Object"
                dialog.FormBorderStyle = FormBorderStyle.FixedDialog
                dialog.StartPosition = FormStartPosition.CenterParent
                dialog.MinimizeBox = False
                dialog.MaximizeBox = False
                dialog.ClientSize = New Size(320, 300)
                list.SetBounds(8, 8, 304, 250)
                For Each row As DataRow In dt.Rows
                    list.Items.Add(CStr(row("Name")))
                Next
                list.SelectedIndex = list.FindStringExact(If(ObjectID, ""))
                ok.Text = "OK"
                ok.DialogResult = DialogResult.OK
                ok.SetBounds(156, 266, 75, 25)
                cancel.Text = "Cancel"
                cancel.DialogResult = DialogResult.Cancel
                cancel.SetBounds(237, 266, 75, 25)
                dialog.AcceptButton = ok
                dialog.CancelButton = cancel
                AddHandler list.DoubleClick, AddressOf SelectionList_DoubleClick
                dialog.Controls.AddRange(New Control() {list, ok, cancel})
                If dialog.ShowDialog() = DialogResult.OK AndAlso list.SelectedItem IsNot Nothing Then
                    ObjectID = CStr(list.SelectedItem)
                    Return True
                End If
            End Using
            Return False
        End Function
#End Region

#Region " Events "
        ''' <summary>A double-click on an object of the selection list closes its dialog with OK.</summary>
        Private Sub SelectionList_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
            CType(sender, Control).FindForm().DialogResult = DialogResult.OK
        End Sub
#End Region

    End Class

End Namespace
