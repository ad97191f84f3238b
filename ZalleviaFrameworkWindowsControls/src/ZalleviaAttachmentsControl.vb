Imports Zallevia.Framework.Application
Imports Zallevia.Framework.WindowsControls.BoundControls
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.BusinessLogic.GenericEntity

''' <summary>
''' The toolbox bitmap is looked up as an embedded resource under this full name in the assembly of
''' the given type, so renaming the resource or its namespace loses the icon; ToolboxItem(True)
''' keeps the control on the designer toolbox.
''' </summary>
<System.Drawing.ToolboxBitmap(GetType(ZalleviaAttachmentsControl), "Zallevia.Framework.WindowsControls.ZalleviaAttachmentsControl.bmp"), System.ComponentModel.ToolboxItem(True)> _
Public Class ZalleviaAttachmentsControl

    ''' <summary>
    ''' Created only in FormComponentShow, and only for a record with an ID above zero;
    ''' PopulateListView and the menu and drop handlers expect it to exist by then. Declared
    ''' WithEvents so its StatusUpdate event reaches m_Attachments_StatusUpdate, and assigning a new
    ''' instance moves that handler to the new object.
    ''' </summary>
    Private WithEvents m_Attachments As ZalleviaAttachments

    ''' <summary>
    ''' Set once the first paint has loaded the data, so the paint handler loads only once and
    ''' Refresh reloads only after that first load has happened.
    ''' </summary>
    Private m_bPainted As Boolean = False
    ''' <summary>
    ''' Number of files in the current batch; the progress handler divides per-file percentages by
    ''' it when it is above one. It starts at 0 and EndStatusDisplay sets it to 1, and neither value
    ''' causes division.
    ''' </summary>
    Private m_iFilesBeingProcessed As Integer
    ''' <summary>
    ''' Bar value at the moment the current file began; BeginStatusDisplay sets it to 0 and the add
    ''' loop in ProcessNewAttachments re-reads it from the bar before each file, and the progress
    ''' handler adds the scaled percentage to it.
    ''' </summary>
    Private m_iPercentInProgress As Integer

    ''' <summary>
    ''' Category permission flags. All start False, so nothing is enabled until FormComponentShow
    ''' reads the "Attachment Categories" permissions; tvwCategory_BeforeSelect turns them into
    ''' enabled menu items and the tree's LabelEdit setting.
    ''' </summary>
    Private m_bCanViewCategories As Boolean = False
    Private m_bCanDeleteCategories As Boolean = False
    Private m_bCanCreateCategories As Boolean = False
    Private m_bCanEditCategories As Boolean = False

    ''' <summary>
    ''' Attachment permission flags, read from the "Attachments" permissions in FormComponentShow;
    ''' the list's context menu, the rename, open and add paths, and the in-place update check in
    ''' ProcessNewAttachments all test them.
    ''' </summary>
    Private m_bCanCreateAttachments As Boolean = False
    Private m_bCanViewAttachments As Boolean = False
    Private m_bCanEditAttachments As Boolean = False
    Private m_bCanDeleteAttachments As Boolean = False

#Region " Public Properties "

    ''' <summary>
    ''' InitializeComponent creates the tree, list, menus and status panel that every other member
    ''' uses, so it must run before the base class is pointed at this control.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Me.InternalControl = Me
    End Sub

    ''' <summary>
    ''' Returns -1 when either the form template context or its GE is Nothing, and otherwise passes
    ''' the GE's value through unchanged.
    ''' </summary>
    Public ReadOnly Property EntityID() As Long
        Get
            If Not Me.FormTemplateContext Is Nothing Then
                If Not Me.FormTemplateContext.GE Is Nothing Then
                    Return Me.FormTemplateContext.GE.EntityID
                Else
                    Return -1
                End If
            Else
                Return -1
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same pattern as EntityID, with an empty string when the context or its GE is missing.
    ''' </summary>
    Public ReadOnly Property EntityName() As String
        Get
            If Not Me.FormTemplateContext Is Nothing Then
                If Not Me.FormTemplateContext.GE Is Nothing Then
                    Return Me.FormTemplateContext.GE.EntityName
                Else
                    Return ""
                End If
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same pattern as EntityID; -1 here would also fail the RecordID &gt; 0 test that
    ''' FormComponentShow makes before loading anything.
    ''' </summary>
    Public ReadOnly Property RecordID() As Long
        Get
            If Not Me.FormTemplateContext Is Nothing Then
                If Not Me.FormTemplateContext.GE Is Nothing Then
                    Return Me.FormTemplateContext.GE.RecordID
                Else
                    Return -1
                End If
            Else
                Return -1
            End If
        End Get
    End Property


#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Empties both views only; m_Attachments and the permission flags are left as they are, so a
    ''' later PopulateListView still works against the same data.
    ''' </summary>
    Private Sub Clear()
        Me.lstMain.Clear()
        Me.tvwCategory.Nodes.Clear()
    End Sub

    ''' <summary>
    ''' The control takes nothing from the template context at configuration time; everything is
    ''' loaded later in FormComponentShow.
    ''' </summary>
    Protected Overrides Sub DoFormComponentConfig(ByVal FormTemplateContext As ZalleviaFormTemplateContext)
    End Sub

    ''' <summary>
    ''' The Refresh argument is not read. Each call re-reads both sets of permissions, replaces
    ''' m_Attachments and rebuilds the tree, so calling it again after the record changes picks up
    ''' the new record.
    ''' </summary>
    Protected Overrides Sub FormComponentShow(ByVal Refresh As Boolean)
        ' With no GE nothing happens at all; the tree and list keep whatever they showed before.
        If (Not Me.FormTemplateContext.GE Is Nothing) Then
            Dim perms As EntityPermissions
            With Me.FormTemplateContext.GE
                ' A record with an ID of zero or below loads nothing: the tree stays as it was and
                ' the flags keep their earlier values, which start False.
                If .RecordID > 0 Then
                    ' Populate categories
                    ' get perms
                    perms = Me.MyApplication.GetEntityPermissions("Attachment Categories")
                    ' A flag is true only when the permission is exactly Allow; every other
                    ' EntityPermissionType value denies.
                    m_bCanViewCategories = (perms.Read = EntityPermissionType.Allow)
                    m_bCanDeleteCategories = (perms.Delete = EntityPermissionType.Allow)
                    m_bCanCreateCategories = (perms.Create = EntityPermissionType.Allow)
                    m_bCanEditCategories = (perms.Edit = EntityPermissionType.Allow)
                    ' get perms
                    perms = Me.MyApplication.GetEntityPermissions("Attachments")
                    ' Read with the same rule as the category flags: only Allow counts.
                    m_bCanEditAttachments = (perms.Edit = EntityPermissionType.Allow)
                    m_bCanDeleteAttachments = (perms.Delete = EntityPermissionType.Allow)
                    m_bCanCreateAttachments = (perms.Create = EntityPermissionType.Allow)
                    m_bCanViewAttachments = (perms.Read = EntityPermissionType.Allow)
                    ' The new instance is built for the current entity name and record ID and
                    ' replaces any earlier one, together with its StatusUpdate wiring.
                    m_Attachments = New ZalleviaAttachments(Me.MyApplication, .EntityName, .RecordID)
                    ' RefreshCategories ends by selecting the root node, which raises AfterSelect
                    ' and fills the list, so no separate list refresh is needed here.
                    Me.RefreshCategories()
                End If
            End With
        End If
    End Sub
#End Region

#Region " Private Methods "


    ''' <summary>
    ''' Rebuilds the whole tree from the store: one root node whose Tag is Nothing, every category
    ''' beneath it, all expanded, with the root selected. Selecting the root raises AfterSelect, so
    ''' the list is refilled with category -1 as part of every rebuild.
    ''' </summary>
    Private Sub RefreshCategories()
        Dim node As TreeNode, strName As String
        Me.tvwCategory.Nodes.Clear()
        ' The root caption comes from the resource strings, so it follows the UI culture.
        strName = Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("AttachmentsRootCategory")
        ' get root level categories
        node = Me.tvwCategory.Nodes.Add(strName)
        ' tag null to denote virtual root
        node.Tag = Nothing
        ' Passing the root node makes top-level categories children of the root rather than extra
        ' roots, so the Nothing branch in LoadCategory is not taken from here.
        LoadCategory(node, Me.m_Attachments.GetAllCategories)
        ' Expanding everything means new or renamed nodes are visible without the user opening
        ' their parents.
        Me.tvwCategory.ExpandAll()
        Me.tvwCategory.SelectedNode = node
    End Sub
    ''' <summary>
    ''' Only reloads the data held in m_Attachments; the list view shows any change only after
    ''' PopulateListView runs.
    ''' </summary>
    Private Sub RefreshAttachments()
        Me.m_Attachments.Refresh()
    End Sub



    ''' <summary>
    ''' Depth-first and recursive: each category becomes a node with image 0 and selected image 1,
    ''' its Tag holds the category object, and its Children are loaded under it, so tree depth
    ''' follows category nesting. An empty collection adds nothing and ends that branch of the
    ''' recursion.
    ''' </summary>
    Private Sub LoadCategory(ByVal parentNode As TreeNode, ByVal categories As ZalleviaAttachmentCategories)
        Dim category As ZalleviaAttachmentCategory, node As TreeNode
        ' Create a new node from category, 
        For Each category In categories
            node = New TreeNode(category.Name, 0, 1)
            node.Tag = category
            If parentNode Is Nothing Then
                ' top level node
                Me.tvwCategory.Nodes.Add(node)
            Else
                parentNode.Nodes.Add(node)
            End If
            ' load children
            LoadCategory(node, category.Children)

        Next
    End Sub

    ''' <summary>
    ''' Maps the selected node to a category ID, points m_Attachments at it and refills the list.
    ''' Columns are built in a fixed order, Name as the item text and then date updated, who
    ''' updated, date created, who created, size and local file name, so SubItems(6) is the local
    ''' file name that the update and save handlers read.
    ''' </summary>
    Private Sub PopulateListView()
        Dim attachments() As DataRow, attachment As DataRow, idCategory As Long, lvwItem As ListViewItem
        ' Needs a selected node. The root's Tag is Nothing and maps to -1, the same value used as
        ' the filter and as the query argument below.
        If Me.tvwCategory.SelectedNode.Tag Is Nothing Then
            idCategory = -1
        Else
            idCategory = CType(Me.tvwCategory.SelectedNode.Tag, ZalleviaAttachmentCategory).ID
        End If

        Me.m_Attachments.CategoryFilter = idCategory
        Me.lstMain.Items.Clear()
        ' retrieve matching attachments for current category
        attachments = Me.m_Attachments.AttachmentsByCategory(idCategory)
        For Each attachment In attachments
            lvwItem = New ListViewItem()
            lvwItem.Text = attachment("Name").ToString()
            lvwItem.SubItems.Add(attachment("DateUpdated").ToString)
            lvwItem.SubItems.Add(attachment("WhoUpdated").ToString)
            lvwItem.SubItems.Add(attachment("DateCreated").ToString)
            lvwItem.SubItems.Add(attachment("WhoCreated").ToString)
            ' A DBNull size still adds an empty cell, so the column count stays fixed and the
            ' local file name stays at index 6. A size such as 1234567 shows as 1,234,567 when the
            ' culture groups with commas.
            If Not IsDBNull(attachment("BlobSize")) Then
                lvwItem.SubItems.Add(Format(attachment("BlobSize"), "#,##0"))
            Else
                lvwItem.SubItems.Add("")
            End If
            lvwItem.SubItems.Add(attachment("LocalFilename").ToString)
            ' The Tag holds the ID exactly as read from the row; later handlers convert it with
            ' CType to Long, and label editing and the context menu treat a Tag of zero or below
            ' as not a stored attachment.
            lvwItem.Tag = attachment("ID")
            Me.lstMain.Items.Add(lvwItem)
        Next
        ' Selecting the first item gives the menu handlers, which act on SelectedItems(0),
        ' something to work on straight after a refill.
        If Me.lstMain.Items.Count > 0 Then Me.lstMain.Items(0).Selected = True

    End Sub


#End Region

#Region " Treeview Event Handlers "

    ''' <summary>
    ''' The root, whose Tag is Nothing, and any category with an ID of zero or below cannot be
    ''' renamed.
    ''' </summary>
    Private Sub tvwCategory_BeforeLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles tvwCategory.BeforeLabelEdit
        ' only allow edit if it's a user-created category
        Dim idCategory As Long
        If e.Node.Tag Is Nothing Then
            ' root node
            e.CancelEdit = True
        Else
            ' category node
            idCategory = CType(e.Node.Tag, ZalleviaAttachmentCategory).ID
            If idCategory <= 0 Then
                ' "Unfiled" category
                e.CancelEdit = True
            End If
        End If
        ' if user is allowed to edit, don't let delete command proceed during edit

        If Not e.CancelEdit Then

            ' tvwCategory_AfterLabelEdit re-enables the delete item in its Finally block, so it is
            ' off only while the label is being edited.
            Me.mnuDeleteCat.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Saves a renamed category straight to the store. A Nothing label, which the tree gives when
    ''' the edit is cancelled, or an empty one keeps the old text.
    ''' </summary>
    Private Sub tvwCategory_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles tvwCategory.AfterLabelEdit
        Try

            If e.Label Is Nothing OrElse e.Label.Length = 0 Then
                ' cancel when there is no text provided
                e.CancelEdit = True
            Else

                If Not e.Node.Tag Is Nothing Then
                    ' The ID is taken from the selected node; mnuRenameCategory begins the edit on
                    ' the selected node, so the two are the same node on that path.
                    Dim idCategory As Long = CType(Me.tvwCategory.SelectedNode.Tag, ZalleviaAttachmentCategory).ID
                    If idCategory >= 0 Then
                        ' update category name
                        Dim gen As ZalleviaGenericEntityBase
                        ' The existing record is loaded by ID and only its Name is changed before
                        ' the save.
                        gen = Me.MyApplication.GetEntityObject("Attachment Categories", idCategory)
                        gen.SetValue("Name", e.Label)
                        ' A failed save cancels the edit so the node text stays in step with
                        ' the database; a saved name also goes into the cached category.
                        If Not gen.Save(True) Then
                            ' cancel if update fails
                            e.CancelEdit = True
                        Else
                            CType(e.Node.Tag, ZalleviaAttachmentCategory).Name = e.Label
                        End If
                    End If
                End If
            End If
        Finally
            ' Runs whether the edit was cancelled, the save failed or an exception was thrown,
            ' undoing what tvwCategory_BeforeLabelEdit did to the delete item.
            Me.mnuDeleteCat.Enabled = True
        End Try

    End Sub

    ''' <summary>
    ''' Every change of selection refills the list, including the root selection made at the end of
    ''' RefreshCategories.
    ''' </summary>
    Private Sub tvwCategory_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwCategory.AfterSelect
        PopulateListView()
    End Sub

    Private Sub BoundControl_HandleCreated(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.HandleCreated
        ' Runs only inside the designer; at run time creating the handle does nothing here.
        If Me.DesignMode Then
            DiscoverDataControl.SetDC(Me)
        End If
    End Sub

    Public Overrides Sub Refresh()
        ' Before the first paint the paint handler does the initial load, so the m_bPainted test
        ' keeps the data from being loaded twice; afterwards a Refresh reloads it unless
        ' EnablingRepaint() returns True. The base Refresh repaints in every case.
        If Not EnablingRepaint() AndAlso Me.m_bPainted Then
            FormComponentShow(True)
        End If
        MyBase.Refresh()
    End Sub


#End Region

#Region " Paint Event Handler "

    Private Sub ZalleviaAttachmentsControl_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint, tvwCategory.Paint
        ' Handles both the control's Paint and the tree's Paint, so whichever paints first
        ' triggers the load. m_bPainted is set only after FormComponentShow returns, so if that
        ' call throws, the next paint tries again.
        If Not Me.DesignMode AndAlso Not m_bPainted AndAlso Me.Visible AndAlso Not Me.FormTemplateContext.GE Is Nothing Then
            FormComponentShow(True)
            m_bPainted = True
        End If
    End Sub

#End Region

#Region " Category Menu "

    ''' <summary>
    ''' Creates a category under the selected node, or directly under the root when the root is
    ''' selected. The new node is added from the saved record's values without rebuilding the tree,
    ''' so expansion and selection elsewhere stay as they were.
    ''' </summary>
    Private Sub mnuNewCat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNewCat.Click
        If Not Me.tvwCategory.SelectedNode Is Nothing Then
            Dim idParent As Long, rec As ZalleviaGenericEntityBase, cat As ZalleviaAttachmentCategory, node As TreeNode

            If Not Me.tvwCategory.SelectedNode.Tag Is Nothing Then
                ' For example, with a category of ID 12 selected, the new record gets ParentID 12
                ' and its node goes under that category.
                idParent = CType(Me.tvwCategory.SelectedNode.Tag, ZalleviaAttachmentCategory).ID
            Else
                idParent = -1
            End If
            ' The record is requested with ID -1 and filled in by the dialog; the ParentID set
            ' here goes into the dialog with it.
            rec = Me.MyApplication.GetEntityObject("Attachment Categories", -1)
            rec.SetValue("ParentID", idParent)
            ' Cancelling the dialog leaves both the store and the tree unchanged.
            If Not (Me.MyApplication.DisplayEntityRecordDialog(rec, False, Me.ParentForm) = DialogResult.OK) Then
                Exit Sub
            Else
                ' create tree node for the new record
                node = New TreeNode(rec.GetValue("Name").ToString, 0, 1)
                ' create new attachment category and store in node tag
                cat = New ZalleviaAttachmentCategory(rec.RecordID, CLng(rec.GetValue("ParentID")), rec.GetValue("Name").ToString, rec.GetValue("Description").ToString, CBool(rec.GetValue("TrackVersions")))
                ' The category built from the saved values goes in the Tag just as for loaded
                ' nodes, so rename, open and delete later find its ID there.
                node.Tag = cat
                ' The root is found as Nodes(0), the single root that RefreshCategories creates.
                If Me.tvwCategory.SelectedNode.Tag Is Nothing Then
                    ' add to root
                    Me.tvwCategory.Nodes(0).Nodes.Add(node)
                Else
                    ' add to selected node
                    Me.tvwCategory.SelectedNode.Nodes.Add(node)
                End If

            End If
        End If
    End Sub

    Private Sub mnuOpenCat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOpenCat.Click
        Dim strCaption As String, strMessage As String
        ' The title joins the entity's display name and the localized "Attachments" string, for
        ' example "Customer Attachments"; the same caption pattern is used throughout this
        ' control.
        If Me.tvwCategory.SelectedNode Is Nothing Then
            strCaption = Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("Attachments")
            strMessage = Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("AttachmentsSelectCategoryMessage")
            MsgBox(strMessage, MsgBoxStyle.Information, Me.FormTemplateContext.GE.EntityDisplayName & " " & strCaption)
            Exit Sub
        End If

        ' The root and any category with ID -1 have no record to open, so nothing happens for
        ' them.
        If Not Me.tvwCategory.SelectedNode.Tag Is Nothing Then
            Dim rec As ZalleviaGenericEntityBase, idCategory As Long
            Dim cat As ZalleviaAttachmentCategory, node As TreeNode
            idCategory = CType(Me.tvwCategory.SelectedNode.Tag, ZalleviaAttachmentCategory).ID
            If idCategory <> -1 Then
                rec = Me.MyApplication.GetEntityObject("Attachment Categories", idCategory)
                ' Only an OK result copies the dialog's values back; Cancel leaves the node and
                ' the cached category as they were.
                If (Me.MyApplication.DisplayEntityRecordDialog(rec, False, Me.ParentForm) = DialogResult.OK) Then
                    ' edit category entry in tree view
                    node = Me.tvwCategory.SelectedNode
                    cat = CType(Me.tvwCategory.SelectedNode.Tag, ZalleviaAttachmentCategory)

                    ' The node text and the cached category are both updated from the record, so
                    ' the tree and the objects behind it match without a reload.
                    node.Text = rec.GetValue("Name").ToString
                    cat.Name = rec.GetValue("Name").ToString
                    cat.Description = rec.GetValue("Description").ToString
                    cat.TrackVersions = CBool(rec.GetValue("TrackVersions"))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Asks for confirmation naming the category, deletes it through the application object and, on
    ''' success, rebuilds the whole tree from the store, which also selects the root and refills the
    ''' list.
    ''' </summary>
    Private Sub mnuDeleteCat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteCat.Click
        Dim strCaption As String, strMessage As String
        If Me.tvwCategory.SelectedNode Is Nothing Then
            strCaption = Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("Attachments")
            strMessage = Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("AttachmentsSelectCategoryMessage")
            MsgBox(strMessage, MsgBoxStyle.Information, Me.FormTemplateContext.GE.EntityDisplayName & " " & strCaption)
            Exit Sub
        End If

        If Not Me.tvwCategory.SelectedNode.Tag Is Nothing Then
            Dim idCategory As Long, msgResult As MsgBoxResult, strCategory As String
            Dim strMsg As String, strCat As String, strDetail As String
            idCategory = CType(Me.tvwCategory.SelectedNode.Tag, ZalleviaAttachmentCategory).ID
            ' A category with ID -1 is never deleted and no message is shown for it.
            If idCategory <> -1 Then
                strCat = Me.FormTemplateContext.GE.EntityDisplayName & " " & Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("Attachments")
                strCategory = CType(Me.tvwCategory.SelectedNode.Tag, ZalleviaAttachmentCategory).Name
                strMsg = String.Format(Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("AttachmentsCategoryDeleteConfirmation"), strCategory)
                msgResult = MsgBox(strMsg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, strCat)
                If msgResult = MsgBoxResult.Yes Then
                    ' strDetail, as the call leaves it, is put into the failure message together
                    ' with the category name.
                    If Me.MyApplication.DeleteEntityRecord("Attachment Categories", idCategory, strDetail) Then
                        RefreshCategories()
                    Else
                        strDetail = String.Format(Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("AttachmentsCategoryDeleteFailed"), strCategory, strDetail)
                        MsgBox(strDetail, MsgBoxStyle.Information, strCat)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes every selected attachment after one confirmation, counting failures rather than
    ''' stopping at the first, then reports the count and refills the list.
    ''' </summary>
    Private Sub mnuDeleteAttachment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteAttachment.Click
        Dim strPrompt As String, strCaption As String, iFailed As Integer, strMsg As String
        If Me.lstMain.SelectedItems.Count > 0 Then
            strCaption = Me.FormTemplateContext.GE.EntityDisplayName & " " & Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("Attachments")
            If Me.lstMain.SelectedItems.Count > 1 Then
                ' The prompt gives the count for several items and the item's name for one.
                strPrompt = String.Format(Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("AttachmentsDeleteMultipleConfirmation"), Me.lstMain.SelectedItems.Count.ToString)
            Else
                strPrompt = String.Format(Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("AttachmentsDeleteSingleConfirmation"), Me.lstMain.SelectedItems(0).Text)
            End If
            If MsgBox(strPrompt, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, strCaption) = MsgBoxResult.Yes Then
                ' Set before any delete so StatusUpdate events are scaled: with 4 files, a file
                ' reported at 100 percent adds 25 to the bar.
                m_iFilesBeingProcessed = Me.lstMain.SelectedItems.Count
                iFailed = 0
                Try
                    If m_iFilesBeingProcessed > 1 Then
                        strMsg = Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("AttachmentsStatusBeginDeleteMultiple")
                    Else
                        strMsg = Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("AttachmentsStatusBeginDeleteSingle")
                    End If
                    BeginStatusDisplay(strMsg)
                    ' The selected items are not removed from the list until PopulateListView runs
                    ' in the Finally block, so the collection does not change while it is
                    ' iterated.
                    For Each lvwItem As ListViewItem In Me.lstMain.SelectedItems
                        If Not Me.m_Attachments.DeleteAttachment(CType(lvwItem.Tag, Long)) Then
                            iFailed = iFailed + 1
                        End If
                    Next
                    If iFailed > 0 Then
                        ' display error message
                        If iFailed = 1 Then
                            ' One failure gets its own message; two or more get the count
                            ' formatted into a second message.
                            strPrompt = Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("AttachmentsDeleteFailedSingle")
                        Else
                            strPrompt = String.Format(Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("AttachmentsDeleteFailedMultiple"), iFailed.ToString)
                        End If
                        MsgBox(strPrompt, MsgBoxStyle.Information, strCaption)
                    End If
                Catch ex As System.Exception
                    ' display error message
                    ExceptionManager.Publish(ex)
                    ' An exception stops the loop; attachments deleted before it stay deleted, and
                    ' the refill in Finally shows what remains.
                    MsgBox(Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("AttachmentsDeleteFailedSingle"), MsgBoxStyle.Information, strCaption)
                Finally
                    ' Runs after success, failure or exception, so the status panel is always
                    ' hidden and the list always matches the store.
                    EndStatusDisplay()
                    PopulateListView()
                End Try
            End If
        End If
    End Sub


#End Region

#Region " Attachment Menu "

    ''' <summary>
    ''' Lets the user pick one or more existing files and adds each as a new attachment; ForceNew
    ''' True skips the name matching in ProcessNewAttachments.
    ''' </summary>
    Private Sub mnuNewAttachment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNewAttachment.Click
        Dim objDlg As OpenFileDialog
        objDlg = New OpenFileDialog()

        objDlg.Title = Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("AttachmentsNewDialogCaption")
        objDlg.Filter = Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("AttachmentsDialogFilter")
        objDlg.CheckFileExists = True
        objDlg.CheckPathExists = True
        objDlg.ShowHelp = False
        objDlg.ShowReadOnly = False
        ' RestoreDirectory puts the process's current directory back after the dialog closes, so
        ' picking files elsewhere does not change relative paths for the rest of the application.
        objDlg.RestoreDirectory = True
        ' The dialog opens in the user's Documents folder each time.
        objDlg.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        objDlg.Multiselect = True
        If objDlg.ShowDialog(Me.ParentForm) = DialogResult.OK Then
            ' add the new attachments
            ProcessNewAttachments(objDlg.FileNames, True)
        End If
    End Sub


    ''' <summary>
    ''' Files is changed in place: entries that are updated in place are set to "", and the add loop
    ''' skips them. Callers that still need the paths afterwards pass a copy. Failures from in-place
    ''' updates and from adds go into one count and one message, and the list is refilled whatever
    ''' happens.
    ''' </summary>
    Private Sub ProcessNewAttachments(ByVal Files() As String, ByVal ForceNew As Boolean)

        ' match new attachment names against existing attachments;
        Dim iFailed As Integer, iFile As Integer, msgResult As MsgBoxResult, strMsg As String, strCaption As String, strFile As String
        ' Each potentialMatch pairs a file path with the existing attachment row whose name
        ' matches it.
        Dim candidate As potentialMatch, potentials As List(Of potentialMatch)
        Dim bCancelAdd As Boolean

        ' potentials is created here so that it's present to be kept in sync with the removal of 
        ' files being added from the files array if the user chooses to update files in place.

        If IsNumeric(Files.Length) AndAlso Files.Length > 0 Then

            ' The count includes files that will later be updated in place, so progress is scaled
            ' by the whole batch.
            m_iFilesBeingProcessed = Files.Length
            iFailed = 0

            ' Set only when the user answers Cancel; it then skips the add loop as well as the
            ' updates.
            bCancelAdd = False
            Try
                If m_iFilesBeingProcessed > 1 Then
                    strMsg = Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("AttachmentsStatusBeginNewMultiple")
                Else
                    strMsg = Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("AttachmentsStatusBeginNewSingle")
                End If
                BeginStatusDisplay(strMsg)
                ' The open-file dialog passes ForceNew True and always adds new attachments.
                ' Dropped files pass False and, when the user may edit attachments, are first
                ' checked against existing attachment names.
                If Not ForceNew AndAlso m_bCanEditAttachments Then

                    'get inplace updates for files known to be already present...
                    ' First, set-up a collection by which existing files present will be updated
                    ' in place rather than being added as new files.

                    potentials = New List(Of potentialMatch)

                    ' create list of files already present in DB
                    For Each fullFileName As String In Files
                        ' The name from GetFileNameFromFile is compared, ignoring case, with each
                        ' row's Name; only the first matching row is taken for each file, so two
                        ' rows with the same name give one match.
                        Dim justFileName As String = m_Attachments.GetFileNameFromFile(fullFileName)
                        For Each attachmentRow As DataRow In m_Attachments.Attachments.Rows
                            If String.Compare(attachmentRow("Name").ToString(), justFileName, True) = 0 Then
                                candidate = New potentialMatch(fullFileName, attachmentRow)
                                potentials.Add(candidate)
                                ' Leaves only the inner loop over rows; the next file is still
                                ' checked.
                                Exit For
                            End If
                        Next
                    Next

                    ' If any files have matching names,  they are asked whether to update those
                    ' with matching names, or to consider them as new files.

                    'Compile caption/message for 'update files in place?' answer...
                    msgResult = MsgBoxResult.No

                    ' With one match, the prompt names the attachment when a single file is being
                    ' added and shows the full path when several are, so the user can tell which
                    ' file is meant.
                    If potentials.Count = 1 Then
                        ' message and caption
                        strCaption = Me.FormTemplateContext.GE.EntityDisplayName & " " & Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("Attachments")
                        strMsg = "" ' flags that it isn't assigned yet
                        If Files.Length = 1 Then
                            strMsg = "The name of the file being added, " & potentials.Item(0).AttachmentName & ", matches an existing Attachment." & Environment.NewLine & _
                                "  Do you want to update the existing Attachment?" & Environment.NewLine & Environment.NewLine & _
                                "Click Yes to update the existing Attachment.  Click No to add the file as a new Attachment."
                        Else
                            strMsg = "One of the files being added, " & potentials.Item(0).FullPath & ", has a name that matches an existing Attachment." & Environment.NewLine & _
                                "  Do you want to update the existing Attachment?" & Environment.NewLine & Environment.NewLine & _
                                "Click Yes to update the existing Attachment.  Click No to add the file as a new Attachment."
                        End If

                        'Display message; action for response below
                        msgResult = Zallevia.Framework.Application.ZalleviaMessageBox.ShowMsgBox(strMsg, MsgBoxStyle.Question Or MsgBoxStyle.YesNoCancel, strCaption)

                        ' No empties the match list, so every file is added as new; Yes blanks the
                        ' matching entry so it is updated but not also added; Cancel empties the
                        ' list and sets bCancelAdd, so nothing is updated or added.
                        If msgResult = MsgBoxResult.No Then
                            ' no updates in place required
                            potentials.Clear()
                        ElseIf msgResult = MsgBoxResult.Yes Then
                            ' remove file from files array
                            ' Note: even though we may remove a file, we shouldn't see a zero length array
                            ' since we're doing an inspection of ALL of the files before we start.

                            For iFile = 0 To (Files.Length - 1)
                                strFile = Files(iFile)
                                ' The path is compared ignoring case, and only the first equal
                                ' entry is blanked; if the same path appears twice in Files, the
                                ' second copy is still added as new.
                                If String.Compare(strFile, potentials.Item(0).FullPath, True) = 0 Then
                                    Files(iFile) = ""
                                    Exit For
                                End If
                            Next

                        ElseIf msgResult = MsgBoxResult.Cancel Then
                            ' don't add any attachments at all...
                            potentials.Clear()
                            bCancelAdd = True

                        End If
                    ElseIf potentials.Count > 1 Then
                        ' message and caption
                        strCaption = Me.FormTemplateContext.GE.EntityDisplayName & " " & Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("Attachments")
                        strMsg = ""

                        ' match on file name, since that's what will be used (not ID) to
                        ' add the attachment when the time comes
                        strMsg = "The following files have names that match existing attachments: " & Environment.NewLine & Environment.NewLine

                        ' One line per match, name then path, for example "    report.pdf:
                        ' C:\Docs\report.pdf".
                        For Each candidate In potentials
                            strMsg &= "    " & candidate.AttachmentName & ":  " & candidate.FullPath & Environment.NewLine
                        Next

                        strMsg &= Environment.NewLine & "  Do you want to update the existing Attachments?" & Environment.NewLine & Environment.NewLine & _
                            "Click Yes to update the existing Attachments.  Click No to add the files as new Attachments."

                        'Display message; action for response below
                        msgResult = Zallevia.Framework.Application.ZalleviaMessageBox.ShowMsgBox(strMsg, MsgBoxStyle.Question Or MsgBoxStyle.YesNoCancel, strCaption)

                        If msgResult = MsgBoxResult.No Then
                            ' no updates in place required
                            potentials.Clear()
                        ElseIf msgResult = MsgBoxResult.Yes Then
                            ' remove those files from the 'files to add new' array, since they'll be updated in place...
                            For Each candidate In potentials
                                ' Each match blanks its own entry, found the same way as in the
                                ' single-match case.
                                For iFile = 0 To (Files.Length - 1)
                                    strFile = Files(iFile)
                                    If String.Compare(strFile, candidate.FullPath, True) = 0 Then
                                        Files(iFile) = ""
                                        Exit For
                                    End If
                                Next
                            Next
                        ElseIf msgResult = MsgBoxResult.Cancel Then
                            potentials.Clear()
                            bCancelAdd = True

                        End If
                    End If

                    ' update all 1 to n of the potential matches...
                    For Each candidate In potentials
                        ' Runs for every match left in the list, which is empty after No or
                        ' Cancel; a failed update adds to the same count as a failed add.
                        If Not Me.m_Attachments.UpdateFile(candidate.AttachmentID, candidate.FullPath) Then
                            iFailed = iFailed + 1
                        End If
                    Next

                End If

                'Process the files which are *not* in place updates...
                'Skip insert if user cancelled the addition of files
                If Not bCancelAdd Then

                    For Each strFullFileName As String In Files
                        ' The base is re-read from the bar before each file, so per-file progress
                        ' stacks; the first added file starts from wherever the in-place updates
                        ' left the bar.
                        m_iPercentInProgress = Me.pbarStatus.Value

                        ' Note: empty entries will keep array indexes valid and skip over 
                        ' entries which were not added from the array. Without the create
                        ' permission a file is not added and counts as failed.
                        If strFullFileName.Length > 0 Then
                            ' For example, with three files, one blanked by an in-place update and
                            ' no create permission, two failures are counted here.
                            If Not m_bCanCreateAttachments OrElse Not Me.m_Attachments.AddAttachment(strFullFileName, "") Then
                                iFailed = iFailed + 1
                            End If
                        End If

                    Next
                    ' Reached only when the user did not cancel, so a cancelled batch shows no
                    ' failure message even if the count is above zero.
                    If iFailed > 0 Then
                        ' display error message
                        strCaption = Me.FormTemplateContext.GE.EntityDisplayName & " " & Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("Attachments")
                        If iFailed = 1 Then
                            strMsg = Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("AttachmentNewFailedSingle")
                        Else
                            strMsg = String.Format(Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("AttachmentNewFailedMultiple"), iFailed.ToString)
                        End If
                        MsgBox(strMsg, MsgBoxStyle.Information, strCaption)
                    End If

                End If


            Catch ex As System.Exception
                ' display error message
                ExceptionManager.Publish(ex)
                ' A thrown exception is logged and reported with the single-file message, whatever
                ' the count; files handled before it stay handled.
                MsgBox(Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("AttachmentNewFailedSingle"), MsgBoxStyle.Information, Me.FormTemplateContext.GE.EntityDisplayName & " " & Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("Attachments"))

            Finally
                ' Runs after success, cancel or exception, so the status panel is hidden and the
                ' list shows what the store now holds.
                EndStatusDisplay()
                PopulateListView()
            End Try

        End If

    End Sub

#Region " Status Display "

    ''' <summary>
    ''' Every operation that shows progress calls this first; it resets the base to 0 and fixes the
    ''' bar's range, and m_Attachments_StatusUpdate writes to the bar only while the panel shown
    ''' here is visible.
    ''' </summary>
    Private Sub BeginStatusDisplay(ByVal InitialCaption As String)
        m_iPercentInProgress = 0
        Me.pbarStatus.Minimum = 0
        Me.pbarStatus.Maximum = 100
        Me.pbarStatus.Value = 0
        Me.lblStatus.Text = InitialCaption
        Me.pnlStatus.Visible = True
    End Sub

    ''' <summary>
    ''' The bar is filled before the panel is hidden, and the file count goes back to one for a
    ''' single-file operation; the next Begin starts from a reset value.
    ''' </summary>
    Private Sub EndStatusDisplay()
        Me.pbarStatus.Value = Me.pbarStatus.Maximum
        Me.pnlStatus.Visible = False
        m_iFilesBeingProcessed = 1
    End Sub


#End Region

    ''' <summary>
    ''' Replaces the content of the first selected attachment with a file the user picks. The dialog
    ''' starts at the stored local file name from column 6 when that file still exists; otherwise it
    ''' starts with an empty name and directory.
    ''' </summary>
    Private Sub mnuUpdateAttachment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuUpdateAttachment.Click
        Dim objDlg As OpenFileDialog, strFile As String, strDir As String = ""
        If Me.lstMain.SelectedItems.Count > 0 Then
            ' get current file name to use as initial filename in dialog
            strFile = Me.lstMain.SelectedItems(0).SubItems(6).Text
            Dim file As System.IO.FileInfo
            ' File.Exists returns False rather than throwing for an empty or invalid path, so a
            ' blank column simply clears the suggested name.
            If Not System.IO.File.Exists(strFile) Then
                strFile = ""
            Else
                ' derive path
                file = New System.IO.FileInfo(strFile)
                strDir = file.DirectoryName
            End If
            objDlg = New OpenFileDialog()

            objDlg.Title = Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("AttachmentsUpdateDialogCaption")
            objDlg.Filter = Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("AttachmentsDialogFilter")
            objDlg.CheckFileExists = True
            objDlg.CheckPathExists = True
            objDlg.ShowHelp = False
            objDlg.ShowReadOnly = False
            objDlg.RestoreDirectory = True
            ' An empty InitialDirectory leaves the choice of start folder to the dialog.
            objDlg.InitialDirectory = strDir
            objDlg.FileName = strFile
            objDlg.Multiselect = False
            If objDlg.ShowDialog(Me.ParentForm) = DialogResult.OK Then
                strFile = objDlg.FileName
                ' A single file leaves m_iFilesBeingProcessed at 0 or 1, so the progress handler
                ' adds percentages without dividing them.
                Try
                    ' display a status bar
                    BeginStatusDisplay(Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("AttachmentsStatusBeginUpdate"))
                    ' update with new file
                    If Me.m_Attachments.UpdateFile(CType(Me.lstMain.SelectedItems(0).Tag, Long), strFile) Then
                        ' refresh  list
                        PopulateListView()
                    End If
                Catch ex As System.Exception
                    ' display error message
                    ExceptionManager.Publish(ex)
                    Dim strCaption As String, strMsg As String
                    strCaption = Me.FormTemplateContext.GE.EntityDisplayName & " " & Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("Attachments")
                    ' The selected item is still in the list at this point, because the refill
                    ' only happens in the Finally block.
                    strMsg = String.Format(Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("AttachmentsUpdateFailed"), Me.lstMain.SelectedItems(0).Text)
                    MsgBox(strMsg, MsgBoxStyle.Information, strCaption)
                Finally
                    EndStatusDisplay()
                    PopulateListView()
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the first selected attachment's content to a path the user chooses, suggesting the
    ''' stored local file name and its folder when that file still exists.
    ''' </summary>
    Private Sub mnuSaveAttachment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSaveAttachment.Click
        Dim saveDlg As New SaveFileDialog
        Dim strFile As String, strDir As String = ""
        If Me.lstMain.SelectedItems.Count > 0 Then
            ' get current file name to use as initial filename in dialog
            strFile = Me.lstMain.SelectedItems(0).SubItems(6).Text
            If System.IO.File.Exists(strFile) Then
                Dim File As New System.IO.FileInfo(strFile)
                ' derive path
                strDir = File.DirectoryName
            End If
            With saveDlg
                .Title = Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("AttachmentsSaveDialogCaption")
                .Filter = Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("AttachmentsDialogFilter")
                .CheckPathExists = True
                .ShowHelp = False
                .RestoreDirectory = True
                .InitialDirectory = strDir
                .FileName = strFile
                If .ShowDialog = DialogResult.OK Then
                    Try
                        BeginStatusDisplay(Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("AttachmentsStatusBeginSave"))
                        strFile = saveDlg.FileName
                        ' An empty return from GetAttachmentFile is reported as a failure; any
                        ' other return counts as success and shows nothing.
                        If Me.m_Attachments.GetAttachmentFile(CType(Me.lstMain.SelectedItems(0).Tag, Long), strFile) = "" Then
                            Dim strCaption As String, strMsg As String
                            strCaption = Me.FormTemplateContext.GE.EntityDisplayName & " " & Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("Attachments")
                            strMsg = String.Format(Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("AttachmentsSaveFailed"), Me.lstMain.SelectedItems(0).Text)
                            MsgBox(strMsg, MsgBoxStyle.Information, strCaption)
                        End If
                    Catch ex As System.Exception
                        ' display error message
                        ExceptionManager.Publish(ex)
                        Dim strCaption As String, strMsg As String
                        strCaption = Me.FormTemplateContext.GE.EntityDisplayName & " " & Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("Attachments")
                        strMsg = String.Format(Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("AttachmentsSaveFailed"), Me.lstMain.SelectedItems(0).Text)
                        MsgBox(strMsg, MsgBoxStyle.Information, strCaption)
                    Finally
                        ' The list is not refilled here, as saving a copy does not change the
                        ' stored attachment.
                        EndStatusDisplay()
                    End Try
                End If
            End With
        End If
    End Sub

    Private Sub mnuOpenAttachment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOpenAttachment.Click
        ' The view permission is checked here, because a double-click in the list comes here
        ' without the menu.
        If m_bCanViewAttachments AndAlso Me.lstMain.SelectedItems.Count > 0 Then
            ' A False return from OpenAttachment is reported with the attachment's name in the
            ' message.
            If Not Me.m_Attachments.OpenAttachment(CType(Me.lstMain.SelectedItems(0).Tag, Long)) Then
                Dim strCaption As String, strMsg As String
                strCaption = Me.FormTemplateContext.GE.EntityDisplayName & " " & Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("Attachments")
                strMsg = String.Format(Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("AttachmentsOpenFailed"), Me.lstMain.SelectedItems(0).Text)
                MsgBox(strMsg, MsgBoxStyle.Information, strCaption)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Progress from the attachment store is per file, so with several files it is divided by
    ''' the count and added to the bar's value when the file began. For example, 80 percent
    ''' through the second of 4 files shows as 25 + 80 \ 4 = 45 on the bar. Integer division
    ''' rounds down. The bar's range is fixed at 0–100 by BeginStatusDisplay, and a value outside
    ''' that range makes the ProgressBar throw. The panel is repainted at once, as the work
    ''' runs on the user interface's thread.
    ''' </summary>
    Private Sub m_Attachments_StatusUpdate(ByVal Operation As AttachmentOperation, ByVal SubOperation As AttachmentSubOperation, ByVal PercentComplete As Integer) Handles m_Attachments.StatusUpdate
        If m_iFilesBeingProcessed > 1 Then
            PercentComplete = PercentComplete \ m_iFilesBeingProcessed
        End If
        ' Events that arrive while no status display is open change nothing.
        If Me.pnlStatus.Visible Then
            ' Math.Min caps the sum: a base of 90 plus a scaled 25 shows as 100.
            Me.pbarStatus.Value = Math.Min(m_iPercentInProgress + PercentComplete, Me.pbarStatus.Maximum)
            Me.pnlStatus.Refresh()
            Me.lblStatus.Refresh()
        End If
    End Sub

#End Region


#Region " List View Events "

    ''' <summary>
    ''' Only items whose Tag holds an ID above zero can be renamed; an empty Tag or an ID of zero or
    ''' below cancels the edit.
    ''' </summary>
    Private Sub lstMain_BeforeLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles lstMain.BeforeLabelEdit
        ' only allow edit of a stored attachment
        Dim idAttachment As Long
        If Me.lstMain.Items(e.Item).Tag Is Nothing Then
            e.CancelEdit = True
        Else
            idAttachment = CType(Me.lstMain.Items(e.Item).Tag, Long)
            If idAttachment <= 0 Then
                e.CancelEdit = True
            End If
        End If
        ' if user is allowed to edit, don't let delete command proceed during edit
        If Not e.CancelEdit Then

            ' lstMain_AfterLabelEdit re-enables the delete item in its Finally block.
            Me.mnuDeleteAttachment.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Saves a new attachment name and, when the old name appears in the stored local file name,
    ''' renames that too, then copies the changes into the list and into m_Attachments' table so
    ''' later name matching and file operations see them.
    ''' </summary>
    Private Sub lstMain_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles lstMain.AfterLabelEdit
        Try

            If e.Label Is Nothing OrElse e.Label.Length = 0 Then
                ' cancel when there is no text provided
                e.CancelEdit = True
            Else

                If Not Me.lstMain.Items(e.Item) Is Nothing Then
                    Dim idAttachment As Long = CType(Me.lstMain.Items(e.Item).Tag, Long)
                    If idAttachment >= 0 Then
                        ' update attachment name
                        Dim gen As ZalleviaGenericEntityBase
                        gen = Me.MyApplication.GetEntityObject("Attachments", idAttachment)
                        Dim strFlname As String = gen.GetValue("Name").ToString
                        Dim strLoclFilename As String = gen.GetValue("LocalFileName").ToString
                        Dim iFilenamePosit As Integer
                        ' Update filename if necessary...
                        iFilenamePosit = strLoclFilename.LastIndexOf(strFlname)

                        gen.SetValue("Name", e.Label)

                        If iFilenamePosit >= 0 Then
                            strLoclFilename = strLoclFilename.Substring(0, iFilenamePosit) + e.Label
                            gen.SetValue("LocalFileName", strLoclFilename)
                        End If

                        ' A failed save cancels the edit, so the list text stays in step with the
                        ' store and the table below is not touched.
                        If Not gen.Save(True) Then
                            ' cancel if update fails
                            e.CancelEdit = True
                        Else
                            ' update listview entry
                            If iFilenamePosit >= 0 Then
                                ' Column 6 is the local file name column built by
                                ' PopulateListView.
                                Me.lstMain.Items(e.Item).SubItems(6).Text = strLoclFilename
                            End If

                            ' Also update m_Attachments data table to ensure subsequent file ops work
                            Dim tbl As DataTable
                            ' The row is changed in memory only; DateUpdated takes the local clock
                            ' and WhoUpdated the current SQL login rather than values read back
                            ' from the store.
                            tbl = Me.m_Attachments.Attachments
                            For Each row As DataRow In tbl.Rows
                                If IsNumeric(row("ID")) AndAlso (CType(row("ID"), Long) = idAttachment) Then
                                    row("Name") = e.Label
                                    row("DateUpdated") = Now
                                    row("WhoUpdated") = Me.UserCredential.SQLLogin
                                    ' An empty local file name leaves that column as it was.
                                    If strLoclFilename.Length > 0 Then
                                        row("LocalFileName") = strLoclFilename
                                    End If
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If

            End If
        Finally
            ' Runs even when the edit is cancelled or the save throws, undoing what
            ' lstMain_BeforeLabelEdit did.
            Me.mnuDeleteAttachment.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' The handler ignores its arguments, so passing Nothing is enough. It checks the view
    ''' permission itself.
    ''' </summary>
    Private Sub lstMain_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstMain.DoubleClick
        ' open current attachment
        mnuOpenAttachment_Click(Nothing, Nothing)
    End Sub


    ''' <summary>
    ''' Runs the same open-file path as the list's new-attachment item.
    ''' </summary>
    Private Sub mnuAddAttachmentFromCategory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddAttachmentFromCategory.Click
        mnuNewAttachment_Click(Nothing, Nothing)
    End Sub

#End Region

#Region " Treeview Context Menu Events "

    ''' <summary>
    ''' Sets the category menu items for the node about to be selected: a category node follows the
    ''' permission flags, the root gets them disabled. Creating a category follows its flag on every
    ''' node, so new categories can be added under the root.
    ''' </summary>
    Private Sub tvwCategory_BeforeSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvwCategory.BeforeSelect
        If Not e.Node Is Nothing AndAlso Not e.Node.Tag Is Nothing Then
            ' set based on current permissions
            Me.mnuOpenCat.Enabled = m_bCanViewCategories
            Me.mnuDeleteCat.Enabled = m_bCanDeleteCategories
            Me.mnuAddAttachmentFromCategory.Enabled = m_bCanCreateAttachments
            Me.mnuRenameCategory.Enabled = m_bCanEditCategories
            ' LabelEdit is changed only for category nodes; after selecting the root it keeps its
            ' last value, and tvwCategory_BeforeLabelEdit still refuses to rename the root.
            Me.tvwCategory.LabelEdit = m_bCanEditCategories
        Else
            Me.mnuOpenCat.Enabled = False
            Me.mnuDeleteCat.Enabled = False
            Me.mnuAddAttachmentFromCategory.Enabled = False
            Me.mnuRenameCategory.Enabled = False
        End If
        Me.mnuNewCat.Enabled = m_bCanCreateCategories
    End Sub

#End Region

#Region " List View Context Menu Events "

    ''' <summary>
    ''' Handles both item activation and the opening of the list's context menu, so menu visibility
    ''' is recalculated each time the menu opens. An item counts as a stored attachment only when
    ''' its Tag is numeric and above zero.
    ''' </summary>
    Private Sub lstMain_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstMain.ItemActivate, cMnuList.Popup
        Dim bEnable As Boolean = False

        If Me.lstMain.SelectedItems.Count > 0 Then

            ' AndAlso makes sure the Tag is converted only after it passes the numeric test.
            If IsNumeric(Me.lstMain.SelectedItems(0).Tag) AndAlso CType(Me.lstMain.SelectedItems(0).Tag, Long) > 0 Then
                ' hide "Unfiled" attachments
                bEnable = True
            Else
                bEnable = False
            End If
        Else
            bEnable = False
        End If
        ' enable menu items as appropriate
        Me.mnuNewAttachment.Visible = m_bCanCreateAttachments
        Me.mnuOpenAttachment.Visible = bEnable And m_bCanViewAttachments
        ' Save needs only a stored attachment; the other items also need their own permission
        ' flag.
        Me.mnuSaveAttachment.Visible = bEnable
        Me.mnuUpdateAttachment.Visible = bEnable And m_bCanEditAttachments
        Me.mnuRenameAttachment.Visible = bEnable And m_bCanEditAttachments
        ' The list allows label editing only for a stored attachment and with the edit permission,
        ' which mnuRenameAttachment's BeginEdit relies on.
        Me.lstMain.LabelEdit = bEnable And m_bCanEditAttachments
        Me.mnuAttachmentSep1.Visible = bEnable And m_bCanDeleteAttachments
        Me.mnuDeleteAttachment.Visible = bEnable And m_bCanDeleteAttachments
    End Sub

    ''' <summary>
    ''' Starts an in-place rename of the selected category; tvwCategory_BeforeLabelEdit still
    ''' applies its own checks, and tvwCategory_AfterLabelEdit saves the result.
    ''' </summary>
    Private Sub mnuRenameCategory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRenameCategory.Click

        Dim strCaption As String, strMessage As String
        If Me.tvwCategory.SelectedNode Is Nothing Then
            strCaption = Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("Attachments")
            strMessage = Zallevia.Framework.WindowsControls.BoundControls.BoundControlResourceString.ResourceManager.GetString("AttachmentsSelectCategoryMessage")
            MsgBox(strMessage, MsgBoxStyle.Information, Me.FormTemplateContext.GE.EntityDisplayName & " " & strCaption)
            Exit Sub
        End If

        If Not Me.tvwCategory.SelectedNode.Tag Is Nothing Then
            ' The menu item is enabled in tvwCategory_BeforeSelect under the same flag that sets
            ' the tree's LabelEdit, which BeginEdit needs.
            Me.tvwCategory.SelectedNode.BeginEdit()
        End If

    End Sub

    Private Sub mnuRenameAttachment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRenameAttachment.Click

        ' Checks the edit permission itself, since the list's LabelEdit setting is changed only
        ' when the context menu opens or an item is activated.
        If m_bCanEditAttachments AndAlso Me.lstMain.SelectedItems.Count > 0 Then
            Me.lstMain.SelectedItems(0).BeginEdit()
        End If

    End Sub

#End Region

#Region "Drag Drop Handling"

    ''' <summary>
    ''' Accepts three kinds of dropped data in turn: plain file drops go straight to
    ''' ProcessNewAttachments; an "Object Descriptor" that names Outlook makes the messages selected
    ''' in Outlook be saved as .msg files; a "FileGroupDescriptor" gives one file name and its
    ''' contents, which are written to disk. The saved files are processed and then deleted, and any
    ''' exception is logged and reported with one message.
    ''' </summary>
    Private Sub lstMain_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lstMain.DragDrop
        Try
            ' Get data received by drag'n'drop (if there is a proper format in there that is supported by our controller)
            Dim typeName As String
            Dim strDropPath As String
            ' Both the message and descriptor paths write into this folder under the user's
            ' Documents folder and create it on demand.
            strDropPath = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\Outlook-Drop"
            Dim strAttachmentFile As String = ""
            ' The formats are tested in this order, so data offering several of them takes the
            ' first branch that matches.
            If e.Data.GetDataPresent(DataFormats.FileDrop) Then
                Dim newFiles() As String
                'it's a simple drop... treat it like the "Attach" button
                newFiles = CType(e.Data.GetData(DataFormats.FileDrop), String())

                ' The array comes from the drop and is used nowhere else, so it can be passed
                ' without a copy even though entries may be blanked.
                ProcessNewAttachments(newFiles, False)

            ElseIf e.Data.GetDataPresent("Object Descriptor") Then
                'We got sent a Microsoft Outlook Message(s)...
                Dim stmstrDrop As System.IO.MemoryStream
                stmstrDrop = CType(e.Data.GetData("Object Descriptor"), System.IO.MemoryStream)
                Dim bytes() As Byte = stmstrDrop.ToArray
                stmstrDrop.Close()

                ' Every non-zero byte is taken as one character and zero bytes are dropped; the
                ' result is searched below, ignoring case.
                For i As Integer = 0 To bytes.Length - 1
                    If bytes(i) <> 0 Then
                        typeName &= Convert.ToChar(bytes(i))
                    End If

                Next
                If LCase(typeName).IndexOf("outlook") > -1 Then
                    Dim applOutlook As Microsoft.Office.Interop.Outlook.ApplicationClass
                    Dim expOutlook As Microsoft.Office.Interop.Outlook.Explorer

                    ' The files are taken from the selection in Outlook's active explorer window,
                    ' not from the dropped data itself.
                    applOutlook = New Microsoft.Office.Interop.Outlook.ApplicationClass
                    expOutlook = applOutlook.ActiveExplorer

                    If Not System.IO.Directory.Exists(strDropPath) Then
                        System.IO.Directory.CreateDirectory(strDropPath)
                    End If

                    ' The array holds one slot per selected item; a selected item that is not a
                    ' MailItem fails the loop's conversion and ends in the outer Catch.
                    If expOutlook.Selection.Count > 0 Then
                        Dim aryzstrMsgFiles(expOutlook.Selection.Count - 1) As String
                        Dim intMsgCnt As Integer = 0
                        For Each itemMessage As Microsoft.Office.Interop.Outlook.MailItem In expOutlook.Selection
                            ' An empty subject gives "No Subject.msg"; otherwise characters that
                            ' Windows does not allow in file names become hyphens, so a subject of
                            ' Re: Q1/Q2? becomes "Re- Q1-Q2-.msg".
                            If itemMessage.Subject.Length = 0 Then
                                strAttachmentFile = "No Subject.msg"
                            Else
                                strAttachmentFile = itemMessage.Subject & ".msg"
                                strAttachmentFile = strAttachmentFile.Replace("\", "-")
                                strAttachmentFile = strAttachmentFile.Replace("/", "-")
                                strAttachmentFile = strAttachmentFile.Replace(":", "-")
                                strAttachmentFile = strAttachmentFile.Replace("?", "-")
                                strAttachmentFile = strAttachmentFile.Replace("*", "-")
                                strAttachmentFile = strAttachmentFile.Replace("<", "-")
                                strAttachmentFile = strAttachmentFile.Replace(">", "-")
                                strAttachmentFile = strAttachmentFile.Replace("|", "-")
                                strAttachmentFile = strAttachmentFile.Replace(ControlChars.Quote, "-")
                            End If
                            ' A name already saved in this drop gets the message's number, e.g.
                            ' "Hello (2).msg", so each message keeps its own file.
                            For Each strSaved As String In aryzstrMsgFiles
                                ' Names are compared, ignoring case, as full paths against the
                                ' files saved so far in this drop; slots not yet filled hold
                                ' Nothing and never match.
                                If String.Compare(strSaved, strDropPath & "\" & strAttachmentFile, True) = 0 Then
                                    ' The number is inserted four characters from the end, just
                                    ' before ".msg"; if the third message repeats the first one's
                                    ' subject, it becomes "Hello (3).msg". The new name is not
                                    ' compared again.
                                    strAttachmentFile = strAttachmentFile.Insert(strAttachmentFile.Length - 4, " (" & (intMsgCnt + 1).ToString & ")")
                                    Exit For
                                End If
                            Next

                            strAttachmentFile = strDropPath & "\" & strAttachmentFile
                            itemMessage.SaveAs(strAttachmentFile, Microsoft.Office.Interop.Outlook.OlSaveAsType.olMSG)
                            aryzstrMsgFiles(intMsgCnt) = strAttachmentFile
                            intMsgCnt += 1
                        Next
                        expOutlook = Nothing
                        applOutlook = Nothing

                        ' The .msg files go through the same name-matching path as dropped
                        ' files. A copy of the array is passed, as that path blanks the entries
                        ' it updates in place. The temporary copies are then deleted, and
                        ' failures to delete are ignored.
                        ProcessNewAttachments(CType(aryzstrMsgFiles.Clone(), String()), False)

                        ' The temporary copies have been handed to ProcessNewAttachments by now
                        ' and are no longer needed.
                        For Each strAttachmentFile In aryzstrMsgFiles
                            Try
                                System.IO.File.Delete(strAttachmentFile)
                            Catch
                            End Try
                        Next
                    End If 'a message is being dragged
                End If 'we were told the outlook application is providing the info
            ElseIf e.Data.GetDataPresent("FileGroupDescriptor") Then
                ' Only one file name is read from the descriptor, so only one file is written and
                ' processed per drop of this kind.
                Dim FileGroupDescription As System.IO.Stream, bytFileDescriptor() As Byte, sbAttachmentFile As New System.Text.StringBuilder
                Dim lngOffset As Long, strFiles(0) As String
                FileGroupDescription = CType(e.Data.GetData("FileGroupDescriptor"), System.IO.Stream)

                ' ReDim with 512 gives 513 elements while only 512 bytes are read, so the last
                ' element stays zero and the name loop below always stops.
                ReDim bytFileDescriptor(512)
                FileGroupDescription.Read(bytFileDescriptor, 0, 512)

                ' The name is read from this fixed offset up to the first zero byte, one character
                ' per byte.
                lngOffset = 76
                While bytFileDescriptor(lngOffset) <> 0
                    sbAttachmentFile.Append(Convert.ToChar(bytFileDescriptor(lngOffset)))
                    lngOffset += 1
                End While

                FileGroupDescription.Close()
                strAttachmentFile = sbAttachmentFile.ToString

                ' The same character replacements as for message subjects, so the name is usable
                ' as a file name in the drop folder.
                strAttachmentFile = strAttachmentFile.Replace("\", "-")
                strAttachmentFile = strAttachmentFile.Replace("/", "-")
                strAttachmentFile = strAttachmentFile.Replace(":", "-")
                strAttachmentFile = strAttachmentFile.Replace("?", "-")
                strAttachmentFile = strAttachmentFile.Replace("*", "-")
                strAttachmentFile = strAttachmentFile.Replace("<", "-")
                strAttachmentFile = strAttachmentFile.Replace(">", "-")
                strAttachmentFile = strAttachmentFile.Replace("|", "-")
                strAttachmentFile = strAttachmentFile.Replace(ControlChars.Quote, "-")

                strAttachmentFile = strDropPath & "\" & strAttachmentFile

                If Not System.IO.Directory.Exists(strDropPath) Then
                    System.IO.Directory.CreateDirectory(strDropPath)
                End If

                Dim stmFileContents As System.IO.MemoryStream
                ' The contents are requested with conversion allowed and taken as one
                ' MemoryStream.
                stmFileContents = CType(e.Data.GetData("FileContents", True), System.IO.MemoryStream)

                Dim Bytes() As Byte = System.Text.Encoding.ASCII.GetBytes(New Char() {})
                ' The buffer is sized to the stream's length; a stream longer than
                ' Integer.MaxValue bytes fails the conversion here and ends in the outer Catch.
                Array.Resize(Bytes, CType(stmFileContents.Length, Integer))

                ' The stream is rewound so the read starts at its first byte wherever it was left.
                stmFileContents.Position = 0

                ' The buffer holds exactly the content; an empty file reads nothing.
                stmFileContents.Read(Bytes, 0, Bytes.Length)

                Dim oFileStream As System.IO.FileStream
                ' FileMode.Create overwrites a file of the same name left in the drop folder.
                oFileStream = New System.IO.FileStream(strAttachmentFile, System.IO.FileMode.Create)
                oFileStream.Write(Bytes, 0, Bytes.Length)
                oFileStream.Close()
                strFiles(0) = strAttachmentFile
                ' strFiles keeps the written path for the delete loop below, whatever happens to
                ' the copy.
                ProcessNewAttachments(CType(strFiles.Clone(), String()), False)
                For Each strAttachmentFile In strFiles
                    Try
                        System.IO.File.Delete(strAttachmentFile)
                    Catch
                        ' may still be open, don't try and fail to delete it...
                    End Try
                Next

            End If

        Catch ex As System.Exception
            ' just in case something goes wrong with the dropped data
            ExceptionManager.Publish(ex)
            ' Any failure while reading the drop or saving files ends here, after being published
            ' to the exception log.
            MsgBox("An error occurred while attempting to process the Attachments drop.  Additional information can be found in the Exception Log.", MsgBoxStyle.Exclamation, Me.FormTemplateContext.GE.EntityDisplayName & " " & BoundControlResourceString.ResourceManager.GetString("Attachments"))
        End Try

    End Sub

    ''' <summary>
    ''' Offers Copy for the three formats that lstMain_DragDrop handles and None for anything else,
    ''' so other data cannot be dropped. An "Object Descriptor" is accepted from any source;
    ''' lstMain_DragDrop acts on it only when its text mentions Outlook.
    ''' </summary>
    Private Sub lstMain_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lstMain.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop, True) Then
            e.Effect = DragDropEffects.Copy
        ElseIf e.Data.GetDataPresent("Object Descriptor") OrElse e.Data.GetDataPresent("FileGroupDescriptor") Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ' Private class contains info from the ZalleviaAttachments data table which is 
    ' necessary to perform in-place updates 
    Private Class potentialMatch
        ''' <summary>
        ''' The full path of the file on disk that would replace the attachment's content.
        ''' </summary>
        Private m_sFullPath As String
        ''' <summary>
        ''' The row is held, not copied, so AttachmentID and AttachmentName read it each time and
        ''' see later changes to it.
        ''' </summary>
        Private m_rowAttachment As DataRow

        Public Sub New(ByVal sFullPath As String, ByVal rowAttachment As DataRow)
            MyBase.New()
            ' An empty or missing path throws ArgumentException and a missing row throws
            ' ArgumentNullException, so every instance has both.
            If sFullPath Is Nothing OrElse sFullPath.Length = 0 Then
                Throw New ArgumentException("sFullPath must contain a full path to a file.", "sFullPath")
            ElseIf rowAttachment Is Nothing Then
                Throw New ArgumentNullException("rowAttachment")
            End If
            m_sFullPath = sFullPath
            m_rowAttachment = rowAttachment
        End Sub

        Public ReadOnly Property FullPath() As String
            Get
                Return m_sFullPath
            End Get
        End Property

        Public ReadOnly Property AttachmentRow() As DataRow
            Get
                Return m_rowAttachment
            End Get
        End Property

        Public ReadOnly Property AttachmentID() As Long
            Get
                ' The ID column is converted to Long on each read; a DBNull ID would throw here.
                Return CType(m_rowAttachment("ID"), Long)
            End Get
        End Property

        Public ReadOnly Property AttachmentName() As String
            Get
                ' ToString turns a DBNull name into an empty string rather than throwing.
                Return m_rowAttachment("Name").ToString()
            End Get
        End Property

    End Class
#End Region

End Class
