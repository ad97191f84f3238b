Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices


'/ <summary>
'/ This is a class module put together to make selecting and adding to multiple lists easier.
'/</summary>

'/ <remarks>
'/ This module is quite simple to use.  Declare a global instance of it and from there you can call
'/ the single method - SelectMultipleLists.  When you do that, it opens up the frmEntityList form which
'/ is a basic multiple select list box with some extra features.  You pass in an arraylist of the
'/ ids you'd like selected when the form opens as well.  When the form closes, you can then call
'/ the SelectedList collection get to get a listing of the item that were selected.  We then
'/ simply build these into records in the List Details table if you call the _AddMultListsToMultRecords
'/  method (private mod level_).
'/
'/ This process was about 75% of the way through, so don't hesitate to add your own touches to it
'/</remarks>
Public NotInheritable Class SelMultLists

#Region "Declarations"

    'mods for settings selected items
    Private m_arSelected As New ArrayList

    'm_Application holds the DBParameters for access to the database as well
    'as the like (future hook) to a simplified Global.asa type configuration
    Private m_Application As ZalleviaApplication

#End Region
    '/ <summary>
    '/ The constructor is called with a valid dbparameters structure (see Zallevia
    '/ Global.ASA file and dataserver documentation for an explanation of these
    '/ params.  They go out and create the entire applicaiton object for the base.
    '/</summary>
    Public Sub New(ByVal UserCredentials As UserCredentials)
        ' Each instance builds its own application object from the credentials. It is used for
        ' the database name lookup and is passed to DataAction and the dialog.
        m_Application = New ZalleviaApplication(UserCredentials)
    End Sub

    ''' <summary>
    ''' The prefix is "EXEC &lt;Lists database&gt;.dbo.spCreateListDetail ". The database name is
    ''' looked up on every call, so it follows the current connection.
    ''' </summary>
    Private Function AddMultListsToMultRecords(
                            ByVal lEntityID As Long, _
                            ByVal arRecords As ArrayList, _
                            ByVal arLists As ArrayList) As Boolean
        '/
        '/ Purpose : This method takes in an entity (lEntityID) and multiple
        '/           records (arRecords) to add to the multiple lists
        '/           contains in arLists.  We call the one method that takes
        '/           in an pre-built sql statement or we build our own
        '/           list statement preceded by the spCreateListDetail
        '/           db stored procedure and call that method ourselves.
        '/

        Dim sListsDatabase As String, sSql As String
        'Get the lists databases name for the current data connection
        sListsDatabase = m_Application.GetEntityBaseDatabase("Lists")
        'define the statement
        sSql = "EXEC " + sListsDatabase + ".dbo.spCreateListDetail "
        Return ModifyMultLists(lEntityID, arRecords, arLists, sSql)
    End Function

    ''' <summary>
    ''' Appends into the StringBuilder the caller passes in, one statement a line. If either
    ''' ArrayList is empty, nothing is appended and False is returned.
    ''' </summary>
    Private Function IterateOutSQL( _
                        ByVal lEntityID As Long, _
                        ByVal sSql As String, _
                        ByVal arRecords As ArrayList, _
                        ByVal arLists As ArrayList, _
                        ByVal sBuildString As System.Text.StringBuilder) As Boolean
        '/
        '/ Purpose : This method is used to iterate out the sql to insert each record
        '/           in arRecords into arLists which is a multi value collection
        '/           of list ids.
        '/
        Dim i As Integer, x As Integer, sTmp As String

        ' Records form the outer loop and lists the inner loop. For example, 3 records and 2
        ' lists give 6 pieces, ordered record by record.
        For i = 0 To arRecords.Count - 1
            For x = 0 To arLists.Count - 1
                'add to the string
                sTmp = sSql & "@ListID=" & CStr(arLists.Item(x)) & _
                    ",@EntityID=" & CStr(lEntityID) & ",@RecordID=" & CStr(arRecords.Item(i))

                'append it
                sBuildString.Append(sTmp & ControlChars.NewLine)
            Next
        Next
        Return sBuildString.Length > 0

    End Function

    Private Function ModifyMultLists( _
                ByVal lEntityID As Long, _
                ByVal arRecords As ArrayList, _
                ByVal arLists As ArrayList, _
                ByVal sPrefix As String, _
                 Optional ByVal pbarProgress As System.Windows.Forms.ProgressBar = Nothing, _
                 Optional ByVal bShowProgress As Boolean = False) As Boolean
        '/
        '/ Purpose : This method takes in an array of primary keys for an entity
        '/           and a multiple set of lists.  The prefix is either an insert
        '/           or delete statement to be run which will either delete the items
        '/           in the arRecords arraylist from the lists in arLists or will insert
        '/           them into the lists.  The lists definition table stores this
        '/           multiple relationship in its details table as with an entity
        '/           id (the sRecordsID) and the list id itself.
        '/

        Dim dda As DataAction
        Dim sbSQL As System.Text.StringBuilder, ex As Exception

        'set the data action to be used
        dda = New DataAction(m_Application.UserCredentials)

        sbSQL = New System.Text.StringBuilder()

        'get the string returned
        If IterateOutSQL(lEntityID, sPrefix, arRecords, arLists, sbSQL) Then
            'execute the sql
            Try
                ' All the pieces run as one batch in a single call, not one call per record
                ' and list pair.
                dda.ExecuteNonQuery(sbSQL.ToString())
                'errors here...
            Catch ex
                ' Exit Function here leaves the return value at its default of False, so the
                ' caller sees the same result as when no SQL was built.
                MsgBox("Failed to execute sql for building multi lists.")
                Exit Function
            End Try


            ' The bar is touched only when it is requested and supplied. It jumps straight to
            ' 100 because the batch gives no intermediate progress.
            If bShowProgress And Not pbarProgress Is Nothing Then
                pbarProgress.Value = 100
                pbarProgress.Refresh()
            End If

            ModifyMultLists = True
        Else
            ModifyMultLists = False
        End If

    End Function

    Private Function GetSelectedCount() As Integer
        '/
        '/ Purpose : This method simply returns the total number of selected items
        '/           in the arSelected collection
        '/

        GetSelectedCount = m_arSelected.Count

    End Function

    ''' <summary>
    ''' An out-of-range index returns -1 instead of throwing, so callers can loop past the end
    ''' safely.
    ''' </summary>
    Private Function GetSelectedItem(ByVal iItem As Integer) As Long
        '/
        '/ Purpose : This method controls access to the arSelected collection by
        '/           returning the item at position iItem.
        '/
        If iItem >= 0 And iItem < GetSelectedCount() Then
            ' The items are Int64 keys added by SelectMultipleLists, so CLng only widens them
            ' to Long.
            GetSelectedItem = CLng(m_arSelected.Item(iItem))
        Else
            GetSelectedItem = -1
        End If

    End Function
    '/ <summary>
    '/ This method exposes m_arSelected an array list of selected
    '/ items that were preselected in the display and selected by the
    '/ user.  The key of the item being selected is the record id for
    '/ the item itself.
    '/</summary>
    Public ReadOnly Property SelectedList() As ArrayList
        Get
            ' This returns the live list, not a copy. The next call to SelectMultipleLists
            ' clears it, so callers that need to keep the keys must copy them first.
            SelectedList = m_arSelected
        End Get
    End Property

    '/ <summary>
    '/ This is the primary method for the collaboration of components to
    '/ display a multiselect listbox for the user to interact with in
    '/ the designation of list membership.
    '/</summary>
    Public Function SelectMultipleLists(ByVal EntityName As String, ByVal arPreselected As ArrayList, Optional ByVal sName As String = "", Optional ByVal lListTypeID As Long = -1, Optional ByVal lEntityID As Long = -1, Optional ByVal bEnableName As Boolean = True, Optional ByVal bEnableType As Boolean = True, Optional ByVal bEnableEntity As Boolean = True) As Boolean
        '/
        '/ Purpose : This method takes in an entity and a multiple oids of type
        '/           entityName and then presents the available lists and the
        '/           relationship of the object being passed in.
        '/

        Dim form As New frmMultipleSelectList(m_Application.UserCredentials)
        ' The previous selection is cleared before the dialog opens, so a cancelled dialog
        ' leaves SelectedList empty rather than stale.
        Dim lKey As Int64
        'clear the selected items...better make sure they want to do this
        m_arSelected.Clear()

        'one configures the form to show the items asked to show...assume
        'we are showing delta between stuff
        form.Config(EntityName, arPreselected, sName, lListTypeID)
        ' The Enable flags default to True, so every field stays editable unless the caller
        ' turns it off.
        form.ListNameEnabled = bEnableName
        form.ListTypeEnabled = bEnableType
        form.EntityEnabled = bEnableEntity

        'show the form
        form.ShowDialog()

        ' Only OK copies the selection. Closing the dialog or cancelling returns False with an
        ' empty list.
        If (form.DialogResult = Windows.Forms.DialogResult.OK) Then
            'form.ShowDialog() returns System.Windows.Forms.DialogResult.OK if the user clicks OK
            'ok was clicked...get the selected items and put them in the array...
            For Each lKey In form.SelectedItems
                ' Each key is stored as Int64, which is the type GetSelectedItem reads back.
                m_arSelected.Add(lKey)
            Next
            form.Dispose()
            Return True
        Else
            form.Dispose()
            Return False
        End If
    End Function


End Class
