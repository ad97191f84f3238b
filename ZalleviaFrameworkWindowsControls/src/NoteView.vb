' Shows the notes attached to one record of one entity as a reply tree on the left, with the
' selected note's header and body in a rich text box on the right. Config stores the entity and
' record IDs and registers a message listener, and only then sets the flag that Refresh, LoadNotes
' and ShowNote check. Refresh clears the tree, rebuilds it recursively from vwNotes starting at
' parent 0, and shows the first top-level note. Toolbar and menu handlers open new, reply or
' existing note records through MyApplication. An "ENTITY|NOTES" message triggers a refresh that
' then reselects the note whose ID the message carries.
Imports Zallevia.Framework.Exceptions
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.ExceptionManagement

<System.ComponentModel.ToolboxItem(False)> _
Partial Public Class NoteView

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()


        ' The root wrapper is built over tvNotes only after InitializeComponent has created it;
        ' LoadNotes hangs every note node off it and ClearNotes empties it.
        m_TreeRoot = New RootNode(Me.tvNotes)


        'Add any initialization after the InitializeComponent() call


        Me.btnMain.ToolTipText = "Click here to create a new note."

    End Sub

    ''' <summary>
    ''' WithEvents wires MessageReceived; the object is registered with the global coordinator in
    ''' SetupEntityMessageObject and released in HandleDestroyed.
    ''' </summary>
    Private WithEvents m_EntityMessageObject As ZalleviaMessage
    Private m_lEntityID As Long, m_sEntityName As String
    Private m_lRecordID As Long
    Private m_Status As Integer, m_lNoteID As Long
    Private m_NoteGE As ZalleviaGenericEntityBase
    Private m_TreeRoot As RootNode

    ''' <summary>
    ''' Stays False until Config completes, so the loading and display routines do nothing on an
    ''' unconfigured view.
    ''' </summary>
    Private m_IsConfig As Boolean = False
    ''' <summary>
    ''' Holds pipe-separated key=value pairs built by AddParam; each handler resets it to an empty
    ''' string first, because AddParam reads its Length.
    ''' </summary>
    Private m_sParamString As String

    Friend ReadOnly Property TreeRoot() As RootNode
        Get
            Return m_TreeRoot
        End Get

    End Property

    Public Property EntityID() As Long
        Get
            Return m_lEntityID
        End Get
        Set(ByVal Value As Long)
            m_lEntityID = Value
        End Set
    End Property

    Public Property EntityName() As String
        Get
            Return m_sEntityName
        End Get
        Set(ByVal Value As String)
            m_sEntityName = Value
        End Set
    End Property

    Public Property RecordID() As Long
        Get
            Return m_lRecordID
        End Get
        Set(ByVal Value As Long)
            m_lRecordID = Value
        End Set
    End Property

    Public Property NoteID() As Long
        Get
            Return m_lNoteID
        End Get
        Set(ByVal Value As Long)
            m_lNoteID = Value
        End Set
    End Property

    Private Property NoteGE() As ZalleviaGenericEntityBase
        Get
            Return m_NoteGE
        End Get
        Set(ByVal Value As ZalleviaGenericEntityBase)
            m_NoteGE = Value
        End Set
    End Property

    ''' <summary>
    ''' Exits silently when no loaded node has this ID; otherwise scrolls the node into view,
    ''' selects it and shows it. Setting SelectedNode can also raise AfterSelect, which shows the
    ''' same note.
    ''' </summary>
    Private Sub AttemptSelectNode(ByVal ID As Long)
        'locate the node of the deleted note and select it
        If NodeCollection.Key(ID) Is Nothing Then
            Exit Sub
        End If

        NodeCollection.Key(ID).TreeNode.EnsureVisible()
        Me.tvNotes.SelectedNode = NodeCollection.Key(ID).TreeNode
        ShowNote(ID)
    End Sub
    ''' <summary>
    ''' Loads the Notes entity by ID through MyApplication and, when one comes back, records its
    ''' RecordID in NoteID. It writes a header of date, creator and subject, a dashed rule, and then
    ''' the body. Any error is published and leaves the previous text in place.
    ''' </summary>
    Private Sub ShowNote(ByVal ID As Long)
        If Not IsConfig Then Exit Sub


        Try
            NoteGE = MyApplication.GetEntityObject("Notes", ID)
            If Not NoteGE Is Nothing Then
                Me.NoteID = NoteGE.RecordID
                Dim sText As String
                sText = "Date:        " & vbTab & NoteGE.GetValue("DateCreated") & vbCrLf
                sText = sText & "Created By:  " & vbTab & NoteGE.GetValue("WhoCreated") & vbCrLf
                sText = sText & "Subject:     " & vbTab & NoteGE.GetValue("Subject") & vbCrLf
                sText = sText & "-------------------------------------" & vbCrLf
                sText = sText & NoteGE.GetValue("Body")
                rtNote.Text = sText
            Else
                rtNote.Text = "Notes detail note available."
            End If
        Catch ex As Exception
            Zallevia.Framework.ExceptionManagement.ExceptionManager.Publish(ex)
        End Try

    End Sub

    Private Property IsConfig() As Boolean
        Get
            Return m_IsConfig
        End Get
        Set(ByVal Value As Boolean)
            m_IsConfig = Value
        End Set
    End Property

    Public Overloads Sub Config(ByVal UserCredentials As UserCredentials, ByVal EntityID As Long, ByVal EntityName As String, ByVal RecordID As Long)
        Try
            Me.EntityID = EntityID
            Me.EntityName = EntityName
            Me.RecordID = RecordID
            SetupEntityMessageObject()
            ' Set last, so if message setup throws the view stays unconfigured and Refresh,
            ' LoadNotes and ShowNote do nothing.
            IsConfig = True

        Catch ex As Exception
            Zallevia.Framework.ExceptionManagement.ExceptionManager.Publish(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds from the top level (ParentID 0). When the tree has nodes, it shows the first child
    ''' of TreeRoot; MyBase.Refresh comes last to repaint.
    ''' </summary>
    Public Overrides Sub Refresh()
        If Not IsConfig Then Exit Sub


        ClearNotes()
        LoadNotes(0)
        If tvNotes.Nodes.Count > 0 Then
            tvNotes.Nodes(0).SelectedImageIndex = 0
            ShowNote(TreeRoot.Children(0).ID)
        End If
        MyBase.Refresh()
    End Sub

    Private Sub ClearNotes()

        TreeRoot.clear()

    End Sub

    ''' <summary>
    ''' Queries vwNotes in the user's entities database for rows matching EntityID, RecordID and
    ''' this ParentID, ordered by DateCreated, then recurses on each row's ID. This loads replies
    ''' depth-first, so a parent's node is already registered before its children look it up with
    ''' Key(ParentID). Example: note 5 with reply 9: LoadNotes(0) adds 5 under TreeRoot,
    ''' LoadNotes(5) adds 9 under node 5, and LoadNotes(9) finds no rows.
    ''' </summary>
    Private Sub LoadNotes(ByVal ParentID As Long)
        If Not IsConfig Then Exit Sub


        Dim data As DataTable
        Try
            Dim sSQL As String
            sSQL = "SELECT ID,ParentID,Subject,DateCreated " & _
              "from " & MyApplication.UserCredentials.EntitiesDatabase & ".dbo.vwNotes " & _
              "WHERE SourceEntityID=" & EntityID & _
              " AND SourceRecordID=" & RecordID & _
              " AND ParentID=" & ParentID & _
              " ORDER BY DateCreated"

            Dim db As DataAction
            db = New DataAction(MyApplication.UserCredentials)
            data = db.GetDataTable(sSQL)

            For Each dr As DataRow In data.Rows
                If ParentID > 0 Then
                    'Push New node under this parent with ID of this row's ID
                    Dim n As Node
                    n = NodeCollection.Key(ParentID)
                    n.Children.Add(New Node(dr("ID"), dr("Subject"), n))
                Else
                    'Root level nodes are added ot the Root Node's children 
                    TreeRoot.Children.Add(New Node(dr("ID"), dr("Subject"), TreeRoot))
                End If
                LoadNotes(dr("ID"))
                ' After each top-level note and all its replies are added, the first tree node is
                ' expanded fully.
                If ParentID <= 0 Then RootNode.tvNotes.Nodes(0).ExpandAll()
            Next

        Catch ex As Exception
            Zallevia.Framework.ExceptionManagement.ExceptionManager.Publish(ex)
        Finally
            ' Guarded because the query can fail before data is assigned.
            If Not data Is Nothing Then
                data.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Maps the selected TreeNode back to its Node through its hash code and returns that note's
    ''' ID, or -1 when nothing is selected; callers act only on IDs above 0.
    ''' </summary>
    Private ReadOnly Property SelectedNoteID() As Long
        Get
            If Not RootNode.tvNotes.SelectedNode Is Nothing Then
                Return NodeCollection.HashNode(RootNode.tvNotes.SelectedNode.GetHashCode).ID
            End If
            Return -1
        End Get
    End Property

    ''' <summary>
    ''' Example: after a reset, AddParam("SourceEntityID", 12) then AddParam("SourceRecordID", 40)
    ''' gives "SourceEntityID=12|SourceRecordID=40", which callers wrap as "PARAMS(...)".
    ''' </summary>
    Private Sub AddParam(ByVal sKey As String, ByVal sVal As String)
        If m_sParamString.Length > 0 Then
            m_sParamString &= "|"
        End If
        m_sParamString &= sKey & "=" & sVal
    End Sub

    Private Sub tbToolbar_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbToolbar.ButtonClick
        Try
            ' Buttons are told apart by image index: 1 refreshes, 0 opens a new note linked to the
            ' current entity and record, and any other index does nothing.
            Select Case e.Button.ImageIndex
                Case 1
                    Refresh()
                Case 0
                    m_sParamString = ""
                    AddParam("SourceEntityID", m_lEntityID)
                    AddParam("SourceRecordID", m_lRecordID)
                    Dim sParam As String
                    sParam = "PARAMS(" & Trim(m_sParamString) & ")"

                    MyApplication.DisplayNewEntityRecord("Notes", sParam)

            End Select
        Catch ex As Exception
            Zallevia.Framework.ExceptionManagement.ExceptionManager.Publish(ex)
        End Try
    End Sub

    Private Sub mnuNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNew.Click
        Try
            m_sParamString = ""
            AddParam("SourceEntityID", m_lEntityID)
            AddParam("SourceRecordID", m_lRecordID)
            Dim sParam As String
            sParam = "PARAMS(" & Trim(m_sParamString) & ")"

            MyApplication.DisplayNewEntityRecord("Notes", sParam)

        Catch ex As Exception
            Zallevia.Framework.ExceptionManagement.ExceptionManager.Publish(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the selected note for editing; with no selection SelectedNoteID is -1 and nothing
    ''' opens.
    ''' </summary>
    Private Sub mnuOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOpen.Click

        If Me.SelectedNoteID > 0 Then
            MyApplication.DisplayEntityRecord("Notes", Me.SelectedNoteID)
        End If

    End Sub

    ''' <summary>
    ''' A reply adds ParentID and a "RE: " subject taken from the selected node's Text. Example:
    ''' replying to note 9 whose node reads "Budget" gives
    ''' "SourceEntityID=12|SourceRecordID=40|ParentID=9|Subject=RE: Budget". Without a selected note
    ''' nothing opens.
    ''' </summary>
    Private Sub mnuReply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuReply.Click
        If Not IsConfig Then Exit Sub

        Try
            m_sParamString = ""
            AddParam("SourceEntityID", m_lEntityID)
            AddParam("SourceRecordID", m_lRecordID)
            Dim lNoteID As Long
            lNoteID = SelectedNoteID
            If lNoteID > 0 Then
                AddParam("ParentID", lNoteID)
                AddParam("Subject", "RE: " & NodeCollection.Key(lNoteID).Text)
                Dim sParam As String
                sParam = "PARAMS(" & Trim(m_sParamString) & ")"

                MyApplication.DisplayNewEntityRecord("Notes", sParam)
            End If

        Catch ex As Exception
            Zallevia.Framework.ExceptionManagement.ExceptionManager.Publish(ex)
        End Try

    End Sub

    ''' <summary>
    ''' The panel fills the client area below the toolbar, and the note box gets the same height and
    ''' the width left after the tree and the splitter.
    ''' </summary>
    Private Sub NoteView_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles MyBase.Layout
        pnlMain.Height = Me.ClientSize.Height - tbToolbar.Height
        rtNote.Height = Me.ClientSize.Height - tbToolbar.Height
        rtNote.Width = Me.ClientSize.Width - tvNotes.Width - spltNote.Width
        pnlMain.Width = Me.ClientSize.Width
    End Sub

    ''' <summary>
    ''' Keeps the note box just right of the splitter while it moves. Example: client width 600,
    ''' SplitX 200 and splitter width 4 put the box at x 204 with width 396.
    ''' </summary>
    Private Sub spltNote_SplitterMoving(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles spltNote.SplitterMoving
        rtNote.Location = New System.Drawing.Point(e.SplitX + spltNote.Width, 0)
        rtNote.Width = Me.ClientSize.Width - e.SplitX - spltNote.Width
    End Sub

    ''' <summary>
    ''' Repeats the layout sizing, then places the note box from the splitter's current
    ''' SplitPosition instead of the tree width.
    ''' </summary>
    Private Sub NoteView_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        pnlMain.Height = Me.ClientSize.Height - tbToolbar.Height
        rtNote.Height = Me.ClientSize.Height - tbToolbar.Height
        rtNote.Width = Me.ClientSize.Width - tvNotes.Width - spltNote.Width
        pnlMain.Width = Me.ClientSize.Width
        rtNote.Location = New System.Drawing.Point(spltNote.SplitPosition + spltNote.Width, 0)
        rtNote.Width = Me.ClientSize.Width - spltNote.SplitPosition - spltNote.Width
    End Sub

    ''' <summary>
    ''' Unregisters the listener so the coordinator stops delivering to this view; clearing the
    ''' field lets a later Config register a fresh one.
    ''' </summary>
    Private Sub NoteView_HandleDestroyed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.HandleDestroyed
        If m_EntityMessageObject IsNot Nothing Then
            MyApplication.GlobalMessageCoordinator.UnRegisterListener(m_EntityMessageObject)
            m_EntityMessageObject = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Creates and registers the listener only once, so repeated Config calls reuse the same
    ''' registration.
    ''' </summary>
    Private Sub SetupEntityMessageObject()
        If m_EntityMessageObject Is Nothing Then
            'to receive messages about People changed in other views, etc.,
            'make sure that we listen for messages added to the global coordinator
            m_EntityMessageObject = New ZalleviaMessage
            m_EntityMessageObject.AddFilter("ENTITY|NOTES")
            MyApplication.GlobalMessageCoordinator.RegisterListener(m_EntityMessageObject)
        End If
    End Sub

    ''' <summary>
    ''' Acts only on non-empty messages containing "|". It reads the number between the first and
    ''' second "|", so "ADDED|57|X" gives 57. With no second "|", or non-numeric text, Mid or CLng
    ''' throws, the exception is swallowed and lAdded stays 0. The view then refreshes but selects
    ''' nothing.
    ''' </summary>
    Private Sub m_EntityMessageObject_MessageReceived(ByVal Filter As String, ByVal Message As String) Handles m_EntityMessageObject.MessageReceived
        If Len(Message) > 0 Then

            If InStr(Message, "|") > 0 Then
                'we're expecting 2 Parts to the Message.
                'Part 1.  The string portion, and Part 2 the numeric portion (ID for a record or 1/0)
                Dim lAdded As Long
                Try
                    lAdded = CLng(Mid(Message, InStr(Message, "|") + 1, InStr(Mid(Message, InStr(Message, "|") + 1), "|") - 1))
                Catch ex As Exception

                End Try


                Refresh()

                If lAdded > 0 Then
                    AttemptSelectNode(lAdded)
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Only tree nodes registered in NodeCollection under their hash code are shown; any other
    ''' selection is ignored.
    ''' </summary>
    Private Sub tvNotes_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvNotes.AfterSelect
        If Not e Is Nothing Then
            If (Not e.Node Is Nothing) AndAlso (Not NodeCollection.HashNode(e.Node.GetHashCode) Is Nothing) Then
                ShowNote(NodeCollection.HashNode(e.Node.GetHashCode).ID)
            End If
        End If
    End Sub

End Class
