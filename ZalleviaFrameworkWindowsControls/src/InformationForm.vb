' Shows details of a "Script Types" entity (its references, its available objects, or example code
' for each language) and returns a chosen value to the caller through the clipboard. A caller
' first runs one of the ConfigFor methods, each of which checks the entity, resets the grid with a
' hidden Data column and stores the entity. It then calls GetData, which clears the clipboard,
' shows the form modally and returns the clipboard text once the form closes. Copy and
' double-click place the sample code or the selected row's Data cell on the clipboard and close.
' Exit clears the clipboard, so GetData returns an empty string.
Imports C1.Win.C1FlexGrid.C1FlexGrid
Imports Zallevia.Framework.BusinessLogic.GenericEntity

Public Class InformationForm

    Dim m_oScriptTypeGE As ZalleviaGenericEntityBase

    Public Function GetData(ByVal Parent As Form) As String
        ' The clipboard is cleared before showing the dialog, so text copied before it opened can
        ' never be returned when the user closes without copying.
        Clipboard.SetDataObject("")
        Me.ShowDialog(Parent)
        Dim data As IDataObject = Clipboard.GetDataObject()
        If (Not (data Is Nothing)) AndAlso data.GetDataPresent(DataFormats.Text) Then
            Return data.GetData(DataFormats.Text).ToString()
        End If
        Return String.Empty
    End Function

    Public Sub ClearGrid()
        ' All columns go, including fixed ones, but row 0 stays as the header row, so later
        ' AddItem rows start at index 1.
        If grdInformation.Cols.Count > 0 Then
            grdInformation.Cols.RemoveRange(0, grdInformation.Cols.Count)
        End If
        If grdInformation.Rows.Count > 1 Then
            grdInformation.Rows.RemoveRange(1, grdInformation.Rows.Count - 1)
        End If
        ' For AddItem strings, "|" splits columns and ";" splits rows.
        grdInformation.ClipSeparators = "|;"
    End Sub

    Public Sub ConfigForReferences(ByVal ScriptType As ZalleviaGenericEntityBase)
        ' Kept only once validated, so a rejected entity leaves the stored one. It must be set
        ' before the combo's SelectedIndex changes, because that handler reads it.
        Me.Validate(ScriptType)
        m_oScriptTypeGE = ScriptType
        grdInformation.Show()
        pnlSampleCode.Hide()
        Me.Text = "All References"
        Dim subGE As ZalleviaGenericEntityBase
        Dim subRepositoryReference As ZalleviaGenericEntityBase

        Dim colGAC As Global.C1.Win.C1FlexGrid.Column = grdInformation.Cols.Add()
        colGAC.Caption = "GAC Reference"
        colGAC.DataType = GetType(Boolean)
        colGAC = Nothing

        Dim colRepository As Global.C1.Win.C1FlexGrid.Column = grdInformation.Cols.Add()
        colRepository.Caption = "Repository Reference"
        colRepository.DataType = GetType(Boolean)
        colRepository = Nothing

        Dim col As Global.C1.Win.C1FlexGrid.Column = grdInformation.Cols.Add()
        col.Caption = "Name"
        col.DataType = GetType(String)
        col = Nothing

        ' add GAC references to grid
        For Each subGE In ScriptType.SubTypes("ScriptTypeGACReferences")
            ' The first field fills the hidden Data column at index 0, which Validate added. For
            ' an assembly named "System.Xml" the row reads "System.Xml|True|False|System.Xml", so
            ' the name is both the copied value and the shown value.
            grdInformation.AddItem(subGE.GetValue("AssemblyName") & "|" & True & "|" & False & "|" & subGE.GetValue("AssemblyName"))
        Next


        ' add Zallevia Repository references (BusinessEntities, etc.) to grid
        For Each subRepositoryReference In ScriptType.SubTypes("ScriptTypeRepositoryReferences")
            grdInformation.AddItem(subRepositoryReference.GetValue("ObjectName") & "|" & False & "|" & True & "|" & subRepositoryReference.GetValue("ObjectName"))
        Next

        ' With Copy hidden, PutDataOnClipBoard copies nothing in this mode, so a double-click only
        ' closes the form and GetData returns an empty string.
        btnCopy.Visible = False
    End Sub

    Public Sub ConfigForExamples(ByVal ScriptType As ZalleviaGenericEntityBase)
        txtSampleCode.Enabled = False
        Me.Validate(ScriptType)
        m_oScriptTypeGE = ScriptType
        Me.Text = "Examples"
        grdInformation.Hide()
        pnlSampleCode.Show()
        cmbLanguage.Items.Clear()
        Dim subScriptLanguage As ZalleviaGenericEntityBase
        For Each subScriptLanguage In ScriptType.SubTypes("ScriptTypeLanguages")
            cmbLanguage.Items.Add(subScriptLanguage.GetValue("ScriptLanguageID_Name"))
        Next
        If cmbLanguage.Items.Count > 0 Then
            ' Setting the index raises SelectedIndexChanged, which fills the sample text from
            ' m_oScriptTypeGE. The entity therefore has to be stored above first.
            cmbLanguage.SelectedIndex = 0
        End If

        btnCopy.Visible = True
    End Sub

    Public Sub ConfigForObjects(ByVal ScriptType As ZalleviaGenericEntityBase)
        Me.Validate(ScriptType)
        m_oScriptTypeGE = ScriptType
        Me.Text = "Available Objects"
        grdInformation.Show()
        pnlSampleCode.Hide()
        Dim subGE As ZalleviaGenericEntityBase

        Dim colName As Global.C1.Win.C1FlexGrid.Column = grdInformation.Cols.Add()
        colName.Caption = "Object Name"
        colName.DataType = GetType(String)
        colName = Nothing

        Dim colType As Global.C1.Win.C1FlexGrid.Column = grdInformation.Cols.Add()
        colType.Caption = "Object Type"
        colType.DataType = GetType(String)
        colType = Nothing

        ' add available objects to grid
        For Each subGE In ScriptType.SubTypes("ScriptTypeAvailableObjects")
            ' Data holds the object name, followed by the visible Name and ObjectType columns.
            grdInformation.AddItem(subGE.GetValue("Name") & "|" & subGE.GetValue("Name") & "|" & subGE.GetValue("ObjectType"))
        Next

        btnCopy.Visible = True
    End Sub

    Private Sub Validate(ByVal ScriptType As ZalleviaGenericEntityBase)
        If ScriptType Is Nothing Then
            Throw New ArgumentNullException("ScriptType")
        End If

        ' The comparison ignores case, so "script types" is also accepted.
        If String.Compare(ScriptType.EntityName, "Script Types", True) <> 0 Then
            Throw New ZalleviaGenericEntityException("This form can only be used with [Script Types] entities.")
        End If
        ' Every ConfigFor call passes through here, so a reused form is reset and no columns pile
        ' up from an earlier mode.
        Me.ClearGrid()
        Dim col As Global.C1.Win.C1FlexGrid.Column = grdInformation.Cols.Add()
        col.Caption = "Data"
        col.DataType = GetType(String)
        col.Visible = False
        col.Name = "Data"
        col = Nothing
    End Sub

    Private Sub btnExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Try
            Clipboard.SetDataObject("")
            Me.Close()
        Catch ex As Exception
            Zallevia.Framework.ExceptionManagement.ExceptionManager.PublishAndDisplayException(Me, ex)
        End Try
    End Sub

    Private Sub grdInformation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdInformation.Click
        Try
            ' Row 0 is the header, so Copy is enabled only while a data row is selected.
            btnCopy.Enabled = grdInformation.Row > 0
        Catch ex As Exception
            Zallevia.Framework.ExceptionManagement.ExceptionManager.PublishAndDisplayException(Me, ex)
        End Try
    End Sub

    Private Sub grdInformation_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdInformation.DoubleClick
        Call PutDataOnClipBoard()
        Me.Close()
    End Sub

    Private Sub btnCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCopy.Click
        Call PutDataOnClipBoard()
        Me.Close()
    End Sub

    Private Sub PutDataOnClipBoard()
        Try
            ' The text box reports Visible as False while its panel is hidden, which separates the
            ' examples mode from the grid modes.
            If txtSampleCode.Visible Then
                ' Comparing a string with Nothing in VB treats Nothing as an empty string, so
                ' empty sample text is not copied.
                If btnCopy.Visible AndAlso txtSampleCode.Text <> Nothing Then
                    Clipboard.SetDataObject(txtSampleCode.Text)
                End If
            Else
                If grdInformation.Row > 0 AndAlso btnCopy.Visible Then
                    ' The cell is read by column name from the hidden Data column that Validate
                    ' added.
                    Clipboard.SetDataObject(grdInformation(grdInformation.Row, "Data"))
                End If
            End If
        Catch ex As System.Exception
            Zallevia.Framework.ExceptionManagement.ExceptionManager.PublishAndDisplayException(Me, ex)
        End Try
    End Sub

    Private Sub cmbLanguage_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbLanguage.SelectedIndexChanged
        Dim subScriptLanguage As ZalleviaGenericEntityBase
        For Each subScriptLanguage In m_oScriptTypeGE.SubTypes("ScriptTypeLanguages")
            ' Each language entry is matched against the combo text without regard to case. The
            ' loop does not stop at the first match, so with duplicate names the last one wins.
            If String.Compare(subScriptLanguage.GetValue("ScriptLanguageID_Name").ToString(), cmbLanguage.Text, True) = 0 Then
                txtSampleCode.Text = subScriptLanguage.GetValue("ExampleCode").ToString()
            End If
        Next
    End Sub
End Class
