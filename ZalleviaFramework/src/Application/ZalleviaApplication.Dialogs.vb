Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DataServices

Namespace Application

    Partial Public Class ZalleviaApplication

#Region " Public Methods "
        ''' <summary>Shows the record form of an existing record.</summary>
        Public Sub DisplayEntityRecord(ByVal EntityName As String, ByVal RecordID As Long)
            Dim form As RecordForm = RecordForm.Create(Me, EntityName & "|OPEN:" & RecordID)
            If form IsNot Nothing Then form.Show()
        End Sub

        ''' <summary>Shows the record form of a new record, filled from a PARAMS(...) string.</summary>
        Public Sub DisplayNewEntityRecord(ByVal EntityName As String, ByVal ParameterString As String)
            Dim form As RecordForm = RecordForm.Create(Me, EntityName & "|" & ParameterString)
            If form IsNot Nothing Then form.Show()
        End Sub

        ''' <summary>
        ''' Shows the record form of the record as a dialog: OK keeps the changes, Cancel undoes them. OK also saves a record
        ''' of its own; a sub-type record (SubType) is saved with its parent record.
        ''' </summary>
        Public Function DisplayEntityRecordDialog(ByVal GE As ZalleviaGenericEntityBase, ByVal SubType As Boolean, ByVal Owner As IWin32Window) As DialogResult
            Using form As RecordForm = RecordForm.CreateDialog(Me, GE, Not SubType)
                Return If(form Is Nothing, DialogResult.Cancel, form.ShowDialog(Owner))
            End Using
        End Function

        ''' <summary>Shows the record form of a sub-type record as a dialog: OK keeps the changes, Cancel undoes them.</summary>
        Public Function DisplaySubTypeEntityRecordDialog(ByVal GE As ZalleviaGenericEntityBase, ByVal Caption As String, ByVal Owner As IWin32Window) As DialogResult
            Using form As RecordForm = RecordForm.CreateDialog(Me, GE, False)
                If form Is Nothing Then Return DialogResult.Cancel
                form.Text = Caption
                Return form.ShowDialog(Owner)
            End Using
        End Function

        ''' <summary>Lets the user find a record of the entity; its ID, or 0 or less when none was chosen.</summary>
        Public Function DisplayEntityFindDialog(ByVal EntityName As String) As Long
            Return DisplayEntityFindDialog(EntityName, "", "", Nothing)
        End Function

        Public Function DisplayEntityFindDialog(ByVal EntityName As String, ByVal HiddenFilter As String) As Long
            Return DisplayEntityFindDialog(EntityName, "", HiddenFilter, Nothing)
        End Function

        ''' <summary>
        ''' Finds a record of the entity whose name starts with SearchText among those the hidden filter (an SQL condition)
        ''' lets through. A search text that only one record matches picks it at once, one that none matches gives -1;
        ''' otherwise the user picks from the matches, and cancelling gives 0. RecordName gets the chosen record's name.
        ''' </summary>
        Public Function DisplayEntityFindDialog(ByVal EntityName As String, ByVal SearchText As String, ByVal HiddenFilter As String, ByRef RecordName As String) As Long
            Dim md As EntityLevelMetaData = Entity(EntityName).EntityMetaData
            Dim search As New EntityFindSearch(Me, md, HiddenFilter)
            Dim chosen As DataRow = Nothing
            If Not String.IsNullOrEmpty(SearchText) Then
                Dim matches As DataTable = search.Search(SearchText)
                If matches.Rows.Count = 0 Then Return -1
                If matches.Rows.Count = 1 Then chosen = matches.Rows(0)
            End If
            If chosen Is Nothing Then
                Using dialog As New FindDialog("Find " & md.DisplayName, Nothing, AddressOf search.Search, SearchText, True)
                    If dialog.ShowDialog() <> DialogResult.OK OrElse dialog.SelectedRow Is Nothing Then
                        RecordName = ""
                        Return 0
                    End If
                    chosen = dialog.SelectedRow
                End Using
            End If
            RecordName = Convert.ToString(chosen("Name"))
            Return CLng(chosen("ID"))
        End Function

        ''' <summary>The records of other entities that refer to this one through their link fields (sub-type records excepted).</summary>
        Public Function GetEntityDependencies(ByVal EntityName As String, ByVal RecordID As Long) As EntityDependenciesBase
            Dim result As New EntityDependenciesBase(EntityName, RecordID)
            Dim da As New DataAction(UserCredentials)
            For Each md As EntityLevelMetaData In MetadataSingleton.Instance.Entities(UserCredentials)
                For Each f As EntityFieldMetaData In md.Fields
                    If Not f.InTable OrElse f.ParentLinkedValue <> "" OrElse Not String.Equals(f.LinkedEntity, EntityName, StringComparison.OrdinalIgnoreCase) Then Continue For
                    For Each row As DataRow In ZalleviaGenericEntityBase.Query(da, "SELECT ID FROM " & ZalleviaGenericEntityBase.Target(md) & " WHERE [" & f.Name & "] = @ID ORDER BY ID", "@ID", RecordID).Rows
                        result.Add(GetEntityObject(md.Name, CLng(row("ID"))))
                    Next
                Next
            Next
            Return result
        End Function

        Public Sub ShowEntityDependencies(ByVal EntityName As String, ByVal RecordID As Long)
            ShowEntityDependencies(GetEntityDependencies(EntityName, RecordID))
        End Sub

        ''' <summary>Lists the records that refer to a record.</summary>
        Public Sub ShowEntityDependencies(ByVal Dependencies As EntityDependenciesBase)
            Dim rows As New DataTable
            rows.Columns.Add("Entity")
            rows.Columns.Add("ID", GetType(Long))
            rows.Columns.Add("Name")
            For Each ge As ZalleviaGenericEntityBase In Dependencies
                rows.Rows.Add(ge.EntityDisplayNameWCulture, ge.RecordID, ge.RecordName)
            Next
            Dim info As EntityInfo = Entity(Dependencies.EntityName)
            Dim displayName As String = Nothing
            If info IsNot Nothing Then displayName = info.EntityMetaData.DisplayName
            Dim title As String = String.Format("Records that refer to {0} {1} ({2})", displayName,
                                                Dependencies.RecordID, GetEntityRecordName(Dependencies.EntityName, Dependencies.RecordID))
            Using dialog As New FindDialog(title, rows, Nothing, "", False)
                dialog.ShowDialog()
            End Using
        End Sub

        ''' <summary>Shows the changes recorded for the record, newest first; False when the user cancelled.</summary>
        Public Function ShowRecordHistory(ByVal EntityName As String, ByVal RecordID As Long) As Boolean
            Dim rows As DataTable = ZalleviaGenericEntityBase.Query(New DataAction(UserCredentials),
                "SELECT ChangeDate AS [Date], UserID AS [User], Action, ChangeText AS Changes FROM " & UserCredentials.EntitiesDatabase &
                "..RecordHistory WHERE EntityID = @EntityID AND RecordID = @RecordID ORDER BY ChangeDate DESC", "@EntityID", CInt(GetEntityID(EntityName)), "@RecordID", CInt(RecordID))
            Using dialog As New FindDialog(String.Format("History of {0} {1}", Entity(EntityName).EntityMetaData.DisplayName, RecordID), rows, Nothing, "", True)
                Return dialog.ShowDialog() = DialogResult.OK
            End Using
        End Function
#End Region

#Region " Private Classes "
        ''' <summary>
        ''' The search of the entity find dialog: the records of the entity whose name starts with the text, among those
        ''' the hidden filter (an SQL condition) lets through, by name.
        ''' </summary>
        Private Class EntityFindSearch

            Private ReadOnly m_App As ZalleviaApplication
            Private ReadOnly m_MetaData As EntityLevelMetaData
            Private ReadOnly m_HiddenFilter As String

            Public Sub New(ByVal App As ZalleviaApplication, ByVal MetaData As EntityLevelMetaData, ByVal HiddenFilter As String)
                m_App = App
                m_MetaData = MetaData
                m_HiddenFilter = HiddenFilter
            End Sub

            ''' <summary>The ID and Name of the matching records.</summary>
            Public Function Search(ByVal Text As String) As DataTable
                Dim md As EntityLevelMetaData = m_MetaData
                Return ZalleviaGenericEntityBase.Query(New DataAction(m_App.UserCredentials),
                    "SELECT ID, " & md.NameField & " AS Name FROM " & ZalleviaGenericEntityBase.Source(md) & " WHERE " & md.NameField & " LIKE @Text" &
                    If(String.IsNullOrEmpty(m_HiddenFilter), "", " AND (" & m_HiddenFilter & ")") & " ORDER BY " & md.NameField, "@Text", Text & "%")
            End Function

        End Class
#End Region

    End Class

End Namespace
