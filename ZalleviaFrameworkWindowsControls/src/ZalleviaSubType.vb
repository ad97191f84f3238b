' A Windows Forms control that shows the records of one sub-type collection in a FlexGrid and lets
' the user create, open, clone, delete, reorder and find them, and, when permitted, edit them in
' place. SubTypeName selects the collection through FormTemplateContext.GE; it is set directly or
' read from the form template in DoFormComponentConfig. Grid actions are mirrored on that
' collection, and grid data row n pairs with collection item n - 1 because row 0 is the header and
' column 0 a narrow bar. The first qualifying paint sets m_bPainted and calls SetSubType, which
' runs LoadGrid (BeforeLoad, SetupColumns, fill, AfterLoad) and then SetupPermissions to set
' button and menu states. In-place edits are queued in PendingChanges by the edit events and
' written to the record when the row changes, on double-click, on toggling edit mode or in
' TransferDataToObject.
Imports System.ComponentModel
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.WindowsControls.BoundControls
Imports Zallevia.Framework.Utility
Imports C1.Win.C1FlexGrid

<ToolboxBitmap(GetType(ZalleviaSubType), "Zallevia.Framework.WindowsControls.ZalleviaSubType.bmp"), _
ToolboxItem(True)> _
Public Class ZalleviaSubType
    Inherits ZalleviaControlBase

#Region "InPlace Edit Types"
    ''' <summary>
    ''' Defines whether or not the InPlace Editing in the subtype is turned on or off
    ''' </summary>
    Public Enum STInPlaceEditMode
        ''' <summary>
        ''' NoEditMode is 0, so it is also the value of an unset STInPlaceEditMode; the first
        ''' LoadGrid forces it.
        ''' </summary>
        NoEditMode = 0
        AllowEditMode
    End Enum
#End Region

    ''' <summary>
    ''' Either "SubType" or "Field.SubType"; ParseSubTypeName splits it at the first dot, and most
    ''' members that use it assume it has been set.
    ''' </summary>
    Private m_sSubTypeName As String
    ''' <summary>
    ''' Filled by SetupPermissions; DoNew, DoOpen, DoDelete, DoDeleteAll and Clone read it before
    ''' acting.
    ''' </summary>
    Private m_Permissions As EntityPermissions
    Private m_bAllowSort As Boolean = False
    Private m_AllowMove As Boolean = True
    Private m_AllowFind As Boolean = True
    ''' <summary>
    ''' Backs the shadowing Enabled property below, which buttons and handlers read instead of the
    ''' base Control.Enabled.
    ''' </summary>
    Private m_bControlEnabled As Boolean = True
    ''' <summary>
    ''' Recomputed by SetupPermissions: True only when the resolved sub-type has a non-empty
    ''' SequenceField. Move buttons and menus need it.
    ''' </summary>
    Private m_bSubTypeHasSequenceField As Boolean = False
    ''' <summary>
    ''' Overwritten by LoadGrid from the entity's AllowInPlaceEditing permission, so a value set
    ''' through the property lasts only until the next load.
    ''' </summary>
    Private m_bAllowInPlaceEditing As Boolean
    ''' <summary>
    ''' The current mode; SetInPlaceEditMode forces NoEditMode here whenever m_bAllowInPlaceEditing
    ''' is False.
    ''' </summary>
    Private m_bInPlaceEditMode As ZalleviaSubType.STInPlaceEditMode = ZalleviaSubType.STInPlaceEditMode.NoEditMode
    ''' <summary>
    ''' False until the first LoadGrid, which then starts in NoEditMode; later loads keep the
    ''' current mode.
    ''' </summary>
    Private m_bInitialized As Boolean = False
    ''' <summary>
    ''' Cell value captured by BeforeEdit and compared in AfterEdit to decide whether a change is
    ''' queued.
    ''' </summary>
    Private m_sOldValue As String
    ''' <summary>
    ''' Created on first use by PendingChanges; holds field and value pairs with no row, so it must
    ''' be committed before the current row changes.
    ''' </summary>
    Private m_PendingChanges As STPendingDataChanges
    ''' <summary>
    ''' Empty means GetFieldCurrencyFormat works the format out per field; a non-empty value is used
    ''' for every currency column.
    ''' </summary>
    Private m_sCurrencyFormat As String = ""
    ''' <summary>
    ''' DateTime columns of the current layout, refilled by SetupColumns and matched by reference
    ''' when cells are filled.
    ''' </summary>
    Private m_lstDateTimeColumns As System.Collections.Generic.IList(Of Column) = New System.Collections.Generic.List(Of Column)
    ''' <summary>
    ''' CommandInfo entries in the order added; RemoveCustomCommand(Index) uses this order.
    ''' </summary>
    Private m_oCustomCommands As New ArrayList()

    ''' <summary>
    ''' Tracks whether or not the control has painted initially
    ''' </summary>
    ''' <remarks></remarks>
    Private m_bPainted As Boolean = False

    ''' <summary>
    ''' Kept between calls so F3 can repeat the last field, value, comparison and start position.
    ''' </summary>
    Private m_LastDoFindData As DoFindData
    ''' <summary>
    ''' Pairs a custom command's key and text with the toolbar button made for it;
    ''' VisibleWithNoRecords decides whether ShowHideCustomCommands hides the button when the
    ''' collection is empty.
    ''' </summary>
    Private Class CommandInfo
        Public CommandText As String
        Public CommandKey As String
        Public btnCommand As ToolStripButton
        Public VisibleWithNoRecords As Boolean = False
    End Class
    ''' <summary>
    ''' Last find criteria. bFirst marks that defaults were applied, since a new structure has every
    ''' member False, 0 or Nothing.
    ''' </summary>
    Private Structure DoFindData
        Public sField As String
        Public sValue As String
        Public iStartPosition As Integer
        Public bCaseSensitive As Boolean
        Public bFirst As Boolean
        Public iCompare As ZalleviaCompare
    End Structure
    ''' <summary>
    ''' Raised by tbar_ItemClicked with the key upper-cased, so a command added with key "save"
    ''' arrives as "SAVE".
    ''' </summary>
    Public Event CustomCommandClicked(ByVal CommandKey As String)
    Public Overridable Sub AddCustomCommand(ByVal CommandText As String, ByVal CommandKey As String, ByVal VisibleWithNoRecords As Boolean)
        ' CType(Nothing, Image) selects the Image overload; a bare Nothing would match both the
        ' String and the Image overloads. The Nothing image then gets the default toolbar image.
        AddCustomCommand(CommandText, CommandKey, VisibleWithNoRecords, CType(Nothing, Image))
    End Sub
    Public Overridable Sub AddCustomCommand(ByVal CommandText As String, ByVal CommandKey As String, ByVal VisibleWithNoRecords As Boolean, ByVal RepositoryImageLocation As String)
        ' A missing or blank location is rejected here, but a location the repository cannot
        ' resolve only yields a Nothing image, which the Image overload replaces with the default.
        If RepositoryImageLocation Is Nothing OrElse RepositoryImageLocation.Trim.Length = 0 Then
            Throw New ArgumentNullException("RepositoryImageLocation")
        End If
        Dim img As Image = GetRepositoryImage(RepositoryImageLocation)

        AddCustomCommand(CommandText, CommandKey, VisibleWithNoRecords, img)
    End Sub
    Private m_oObjRep As Zallevia.Framework.ObjectRepository.ZalleviaObjectRepository = Nothing
    ''' <summary>
    ''' Created on first use with the current UserCredential and reused after that.
    ''' </summary>
    Public Overridable ReadOnly Property ObjectRepository() As Zallevia.Framework.ObjectRepository.ZalleviaObjectRepository
        Get
            If m_oObjRep Is Nothing Then
                m_oObjRep = New Zallevia.Framework.ObjectRepository.ZalleviaObjectRepository(UserCredential)
            End If
            Return m_oObjRep

        End Get

    End Property
    ''' <summary>
    ''' Asks the repository for a file path by object name and loads the image from that path. An
    ''' empty path gives Nothing, and any failure is published through ExceptionManager and also
    ''' gives Nothing instead of throwing.
    ''' </summary>
    Protected Overridable Function GetRepositoryImage(ByVal RepositoryObject As String) As Image
        Try
            Dim url As String
            url = Me.ObjectRepository.RetrieveObjectByName(RepositoryObject)
            If Not url Is Nothing AndAlso url.Trim.Length > 0 Then
                Return Image.FromFile(url)
            End If
            Return Nothing
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the toolbar button for a command. The tag "CUSTOMCMD_" plus the key lets
    ''' tbar_ItemClicked recognise custom commands, and the button starts enabled only if the
    ''' control is. Image 11 of imageList stands in when no image is given. Keys are not checked
    ''' against existing ones, so the same key can be added twice.
    ''' </summary>
    Public Sub AddCustomCommand(ByVal CommandText As String, ByVal CommandKey As String, ByVal VisibleWithNoRecords As Boolean, ByVal Image As Image)
        If Image Is Nothing Then
            Image = Me.imageList.Images.Item(11)
        End If
        Dim c As New CommandInfo
        c.CommandKey = CommandKey
        c.CommandText = CommandText
        c.VisibleWithNoRecords = VisibleWithNoRecords
        m_oCustomCommands.Add(c)
        c.btnCommand = New ToolStripButton
        c.btnCommand.ImageTransparentColor = Color.Magenta
        c.btnCommand.DisplayStyle = ToolStripItemDisplayStyle.Image
        c.btnCommand.ToolTipText = CommandText
        c.btnCommand.Image = Image
        c.btnCommand.Tag = "CUSTOMCMD_" + CommandKey
        c.btnCommand.Enabled = Me.Enabled
        Me.tbar.Items.Add(c.btnCommand)
        ' The separator appears once any custom command exists; RemoveCustomCommand hides it again
        ' when the last one goes.
        Me.tbarCustomCommandSep.Visible = True
    End Sub
    ''' <summary>
    ''' Called from UpdateCountLabel, so visibility follows every recount: with 0 records only
    ''' commands added with VisibleWithNoRecords stay visible.
    ''' </summary>
    Private Sub ShowHideCustomCommands()
        Dim bNonZeroRecords As Boolean = Me.ZalleviaSubTypeBase.Count > 0
        For Each c As CommandInfo In m_oCustomCommands
            If c.VisibleWithNoRecords = False Then
                c.btnCommand.Visible = bNonZeroRecords
            Else
                c.btnCommand.Visible = True
            End If
        Next
    End Sub
    Public Sub ClearCustomCommands()
        ' Removing index 0 repeatedly works because each removal shifts the rest down; the loop
        ' ends when the count reaches 0.
        Do While Me.CustomCommandCount > 0
            Me.RemoveCustomCommand(0)
        Loop
    End Sub
    Public Function CustomCommandCount() As Integer
        Return m_oCustomCommands.Count
    End Function
    Public Sub RemoveCustomCommand(ByVal Index As Integer)
        ' Out-of-range indexes are ignored without error. The button is taken off the toolbar and
        ' disposed before its entry is dropped from the list.
        If Index >= 0 And Index < m_oCustomCommands.Count Then
            Dim c As CommandInfo = CType(m_oCustomCommands(Index), CommandInfo)
            Me.tbar.Items.Remove(c.btnCommand)
            c.btnCommand.Dispose()
            c = Nothing
            Me.m_oCustomCommands.RemoveAt(Index)
            Me.tbarCustomCommandSep.Visible = Me.CustomCommandCount > 0
        End If
    End Sub
    Public Sub RemoveCustomCommand(ByVal CommandKey As String)
        Dim i As Integer = 0
        ' Matches the key case-insensitively and removes only the first match. Returning right
        ' after the removal also ends the For Each before the changed ArrayList would make its
        ' enumerator throw.
        For Each c As CommandInfo In m_oCustomCommands
            If String.Compare(c.CommandKey, CommandKey, True) = 0 Then
                Me.RemoveCustomCommand(i)
                Return
            End If
            i += 1
        Next
    End Sub
    ''' <summary>
    ''' Container for all Pending changes for a SubType or a 
    ''' SubType contained witin an array being populated in cell at a time
    ''' manner
    ''' </summary>
    <Browsable(False), Category("Zallevia"), [ReadOnly](True)> _
    Public ReadOnly Property PendingChanges() As STPendingDataChanges
        Get
            ' Created lazily so callers never get Nothing; CommitPendingChanges clears this
            ' instance rather than replacing it.
            If Me.m_PendingChanges Is Nothing Then

                m_PendingChanges = New STPendingDataChanges
            End If

            Return m_PendingChanges
        End Get
    End Property

    <Category("Zallevia"), Browsable(True)> _
    Public Property AllowInPlaceEditing() As Boolean
        Get
            Return m_bAllowInPlaceEditing
        End Get
        Set(ByVal bAllow As Boolean)
            ' LoadGrid replaces this value from the entity permission on every load.
            m_bAllowInPlaceEditing = bAllow
        End Set
    End Property

    <Category("Zallevia")> _
    Public Property InPlaceEditMode() As ZalleviaSubType.STInPlaceEditMode
        Get
            Return m_bInPlaceEditMode
        End Get
        Set(ByVal Mode As ZalleviaSubType.STInPlaceEditMode)
            ' Goes through SetInPlaceEditMode, so a request for AllowEditMode becomes NoEditMode
            ' when editing is not allowed.
            SetInPlaceEditMode(Mode)
        End Set
    End Property
    Private Property Permissions() As EntityPermissions
        Get
            Return m_Permissions
        End Get
        Set(ByVal Value As EntityPermissions)
            m_Permissions = Value
        End Set
    End Property
    ''' <summary>
    ''' Splits m_sSubTypeName at its first dot: "Items.OrderLine" gives FieldName "Items" and
    ''' SubTypeName "OrderLine", "OrderLine" gives "" and "OrderLine", and "A.B.C" gives "A" and
    ''' "B.C". A dot at position 0 is not a split, so ".X" stays whole as the sub-type name.
    ''' m_sSubTypeName must not be Nothing when this runs.
    ''' </summary>
    Private Sub ParseSubTypeName(ByRef FieldName As String, ByRef SubTypeName As String)
        Dim lngPosition As Integer
        lngPosition = m_sSubTypeName.IndexOf(".")
        FieldName = ""
        SubTypeName = ""

        If lngPosition > 0 Then
            FieldName = m_sSubTypeName.Substring(0, lngPosition)
            SubTypeName = m_sSubTypeName.Substring(lngPosition + 1)
        Else
            SubTypeName = m_sSubTypeName
        End If
    End Sub
    ''' <summary>
    ''' Resolves the live collection on every access. Without a field part it comes from
    ''' FormTemplateContext.GE.SubTypes by name; with one it is the sub-type of that field's
    ''' EmbeddedObject. It returns Nothing in design mode or when the name, FormTemplateContext or
    ''' its GE is missing, and throws ZalleviaBoundControlException when the name does not resolve.
    ''' </summary>
    Private ReadOnly Property ZalleviaSubTypeBase() As Zallevia.Framework.BusinessLogic.GenericEntity.ZalleviaSubTypeBase
        Get
            Dim oSTBase As Zallevia.Framework.BusinessLogic.GenericEntity.ZalleviaSubTypeBase

            If Not Me.DesignMode AndAlso Not m_sSubTypeName Is Nothing AndAlso Not Me.FormTemplateContext Is Nothing AndAlso Not Me.FormTemplateContext.GE Is Nothing Then
                Dim sFieldName As String
                Dim sSubTypeName As String

                ParseSubTypeName(sFieldName, sSubTypeName)
                If sFieldName.Length > 0 Then
                    If Me.FormTemplateContext.GE.Fields.IndexOf(sFieldName) >= 0 Then
                        ' For an embedded link the sub-type name must still be a known entity; a
                        ' GetEntityID of 0 or less blanks it, which leads to the exception below.
                        If Me.FormTemplateContext.GE.Fields.Item(sFieldName).LinkType = FieldLinkType.Embedded Then
                            'If the entity associated with the embedded link was changed, then
                            'the subtype name may no longer be valid, so check for this and return nothing
                            'if the entity is not valid.
                            If ZalleviaApplication.GetEntityID(sSubTypeName) <= 0 Then
                                sSubTypeName = ""
                            End If
                        End If
                    End If

                    If sSubTypeName.Length = 0 Then
                        Throw New ZalleviaBoundControlException("The Sub-Type name [" & m_sSubTypeName & "] that was provided does not correspond to an existing entity or to the Sub-Type of an Entity that is linked to a field as an Embedded Link.")
                    End If
                    oSTBase = Me.FormTemplateContext.GE.Fields.Item(sFieldName).EmbeddedObject.SubTypes.Item(sSubTypeName)
                Else
                    oSTBase = Me.FormTemplateContext.GE.SubTypes.Item(sSubTypeName)
                End If

                If oSTBase Is Nothing Then
                    Throw New ZalleviaBoundControlException("The Sub-Type name [" & m_sSubTypeName & "] that was provided does not correspond to an existing entity, please verify the spelling or contact a system administrator.")
                Else
                    Return (oSTBase)
                End If
            Else
                Return Nothing
            End If
        End Get
    End Property
    ''' <summary>
    ''' The FlexGrid holding the rows; row 0 is the header and column 0 the bar column kept by
    ''' SetupColumns.
    ''' </summary>
    Protected ReadOnly Property InnerControl() As C1FlexGrid
        Get
            Return Me.flexSubType
        End Get
    End Property


    ''' <summary>
    ''' Shadows the base Enabled. Setting it recomputes buttons, grid text colour and permission
    ''' states through SetupControlState, and user actions test this value.
    ''' </summary>
    <Category("Zallevia"), Browsable(True)> _
    Public Overloads Property Enabled() As Boolean
        Get
            Return m_bControlEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_bControlEnabled = Value
            Me.SetupControlState()
        End Set
    End Property
    <Category("Zallevia"), Browsable(True), DefaultValue("")> _
    Public Property SubTypeName() As String
        Get
            Return m_sSubTypeName
        End Get
        Set(ByVal Value As String)
            m_sSubTypeName = Value
        End Set
    End Property
    <Category("Zallevia"), Browsable(True)> _
    Property AllowFind() As Boolean
        Get
            Return m_AllowFind
        End Get
        Set(ByVal Value As Boolean)
            m_AllowFind = Value
        End Set
    End Property
    ''' <summary>
    ''' Setting it updates the move menus at once. DoFormComponentConfig writes the field directly,
    ''' and the later SetupPermissions call applies it.
    ''' </summary>
    <Category("Zallevia"), Browsable(True)> _
    Property AllowMove() As Boolean
        Get
            Return m_AllowMove
        End Get
        Set(ByVal Value As Boolean)
            m_AllowMove = Value
            SetMoveMenus()
        End Set
    End Property
    ''' <summary>
    ''' Read by SetupColumns for each column's AllowSorting, so a change takes effect at the next
    ''' column rebuild.
    ''' </summary>
    <Category("Zallevia"), Browsable(True), DefaultValue(False)> _
    Property AllowSort() As Boolean
        Get
            Return m_bAllowSort
        End Get
        Set(ByVal Value As Boolean)
            m_bAllowSort = Value
        End Set
    End Property
    ''' <summary>
    ''' The grid's current row. Data rows start at 1, so callers treat anything below 1 as no record
    ''' selected.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property RowSelected() As Integer
        Get
            Return InnerControl.Row
        End Get
    End Property
    ''' <summary>
    ''' Returns grid row indexes, not collection positions, or an empty array (ReDim to -1) when
    ''' Rows.Selected is Nothing.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property RowsSelected() As Integer()
        Get
            Dim rows As Int32()
            If Me.InnerControl.Rows.Selected Is Nothing Then
                ReDim rows(-1)
            Else
                Dim i As Integer
                With Me.InnerControl.Rows.Selected
                    ReDim rows(.Count - 1)

                    For i = 0 To UBound(rows)
                        rows(i) = .Item(i).Index
                    Next
                End With
            End If
            Return rows
        End Get
    End Property
    ''' <summary>
    ''' Events that carry a sequence receive the zero-based collection position, one less than the
    ''' grid row; handlers that set Cancel stop the matching action.
    ''' </summary>
    Public Event AfterDelete(ByRef iSequence As Integer)
    Public Event AfterDeleteAll()
    Public Event AfterNew()
    Public Event AfterOpen()
    Public Event BeforeLoad(ByRef Cancel As Boolean)
    Public Event AfterLoad()
    Public Event BeforeDelete(ByRef iSequence As Integer, ByRef Cancel As Boolean, ByRef DispMsg As Boolean)
    Public Event BeforeDeleteAll(ByRef Cancel As Boolean, ByRef DispMsg As Boolean)
    Public Event BeforeNew(ByRef Cancel As Boolean)
    Public Event BeforeOpen(ByRef iSequence As Integer, ByRef Cancel As Boolean)
    ''' <summary>
    ''' Raised by SetupColumns for each added column. Handlers may change Caption and ColumnWidth;
    ''' an empty Caption is replaced by the field's display name, and a ColumnWidth of -1 on a text
    ''' column lets the SQL size decide the width.
    ''' </summary>
    Public Event SizeColumn(ByRef Index As Integer, ByVal Name As String, ByRef Caption As String, ByRef ColumnWidth As Integer)
    ''' <summary>
    ''' InitializeComponent creates flexSubType, so the grid can only be handed to InternalControl
    ''' after it.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        InternalControl = Me.InnerControl

    End Sub
    ''' <summary>
    ''' Public entry that goes through the full DoOpen permission check and events.
    ''' </summary>
    Public Sub ShowSubtypeForm(ByVal iRow As Integer)
        DoOpen(iRow)
    End Sub
    Public Sub Clone(ByVal iRow As Integer)
        ' Only data rows 1 to Rows.Count - 1 can be copied; anything else, including the header
        ' row 0 and a missing selection, is ignored.
        If iRow <= 0 Or iRow > Me.InnerControl.Rows.Count - 1 Then
            Exit Sub
        End If
        ' A copy is a new record, so it needs the Create permission, as DoNew does; the
        ' keyboard shortcut comes here without the menu.
        With Me.Permissions
            If Not (.Create = EntityPermissionType.Allow) Then
                MsgBox(BoundControlResourceString.ResourceManager.GetString("SubTypeCreatePermission"), MsgBoxStyle.Information, BoundControlResourceString.ResourceManager.GetString("DataBrowser"))
                Exit Sub
            End If
        End With
        Dim oGE As ZalleviaGenericEntityBase
        Dim crPrev As Cursor
        Dim iCol As Integer

        crPrev = Me.ParentForm.Cursor
        Cursor.Current = Cursors.WaitCursor

        ' The copy takes its values from item iRow - 1 and is appended to the end of the
        ' collection, and a new grid row is appended too, so row and item stay paired. No dialog
        ' is shown and no BeforeNew or AfterNew event is raised.
        oGE = Me.ZalleviaSubTypeBase.NewSubTypeRecord()
        oGE.Clone(Me.ZalleviaSubTypeBase.Item(iRow - 1))
        Me.ZalleviaSubTypeBase.Add(oGE)

        Me.InnerControl.Redraw = False
        With Me.InnerControl.Rows.Add()
            For iCol = 1 To Me.InnerControl.Cols.Count - 1
                .Item(iCol) = oGE.GetValue(Me.InnerControl.Cols(iCol).Name)
            Next
        End With
        Me.InnerControl.Redraw = True
        Me.UpdateCountLabel()
        Cursor.Current = crPrev
    End Sub
    ''' <summary>
    ''' Shows the record dialog for an existing row (iRow of 1 or more, item iRow - 1) or for a new
    ''' record (iRow of 0 or less). Only DialogResult.OK touches the grid: DoNew's -1 adds the
    ''' record to the collection and appends a row, while an existing row is rewritten in place. It
    ''' returns True only on OK, which DoNew and DoOpen need before raising their After events.
    ''' </summary>
    Private Function InnerShowSubtypeForm(ByVal iRow As Integer) As Boolean
        Dim oGE As ZalleviaGenericEntityBase
        Dim crPrev As Cursor
        Dim iCol As Integer
        Dim row As C1.Win.C1FlexGrid.Row

        crPrev = Me.ParentForm.Cursor
        Cursor.Current = Cursors.WaitCursor

        If iRow <= 0 Then
            oGE = Me.ZalleviaSubTypeBase.NewSubTypeRecord()
        Else
            oGE = Me.ZalleviaSubTypeBase.Item(iRow - 1)
        End If

        ' A new record is added to the collection only after OK, so cancelling the dialog leaves
        ' no trace of it.
        Select Case Me.GetSubTypeForm(oGE)
            Case DialogResult.OK
                Me.InnerControl.Redraw = False
                If iRow < 0 Then
                    ' When the grid has no rows, columns and a single header row are set up first
                    ' so the appended row lands at index 1.
                    If Me.InnerControl.Rows.Count <= 0 Then
                        Me.SetupColumns()
                        Me.InnerControl.Rows.Count = 1
                    End If
                    Me.ZalleviaSubTypeBase.Add(oGE)
                    row = Me.InnerControl.Rows.Add()
                    Me.UpdateCountLabel()
                Else
                    row = Me.InnerControl.Rows.Item(iRow)
                End If

                ' Linked display fields are refreshed before the copy, so joined columns show
                ' values for any foreign key the dialog changed.
                UpdateLinkedFields(oGE)

                Dim obj As Object
                Dim DateTimeVal As String
                For iCol = 1 To Me.InnerControl.Cols.Count - 1
                    obj = oGE.GetValue(Me.InnerControl.Cols(iCol).Name)

                    ' Nothing and DBNull show as empty cells. In DateTime columns a value whose
                    ' text is empty or contains "1/1/1900" is also blanked; a value printing as
                    ' "1/1/1900 12:00:00 AM" becomes an empty cell. The test is on the string
                    ' form, so it follows how the value formats in the current culture.
                    If obj IsNot Nothing AndAlso Not obj.Equals(DBNull.Value) Then
                        If m_lstDateTimeColumns.Contains(flexSubType.Cols(iCol)) Then
                            DateTimeVal = obj.ToString()
                            If DateTimeVal.Equals("") OrElse DateTimeVal.Contains("1/1/1900") = True Then
                                obj = Nothing
                            End If
                            DateTimeVal = Nothing
                        End If
                    Else
                        obj = Nothing
                    End If

                    row.Item(iCol) = obj
                Next
                Cursor.Current = crPrev
                Me.InnerControl.Redraw = True
                Return True
            Case Else
                Cursor.Current = crPrev
                Return False
        End Select
    End Function

#Region "Changes made for update linked fields"
    ''' <summary>
    ''' Updates all fields of the subtype record that are linked to foreign keys.
    ''' </summary>
    Private Sub UpdateLinkedFields(ByRef SubTypeGE As ZalleviaGenericEntityBase)
        ' For each grid column whose field is a virtual Joined field, it checks the field's
        ' foreign key: the key must have NoLink, a LinkedEntity and NeedToRefreshLinkedFields, and
        ' the joined field must not be that entity's NameField. When all this holds, every column
        ' joined through the key is refreshed. arrList collects the fields already handled, so a
        ' key with three joined columns runs one query, not three.
        Dim arrList As New ArrayList
        For i As Integer = 1 To Me.InnerControl.Cols.Count - 1
            Dim oField As ZalleviaDataFieldBase = SubTypeGE.Fields.Item(Me.InnerControl.Cols(i).Name)
            If oField IsNot Nothing AndAlso Not oField.InTable AndAlso Not arrList.Contains(oField) Then
                If String.Compare(oField.VirtualFieldType, "Joined", True) = 0 Then
                    Dim oFKeyField As ZalleviaDataFieldBase = SubTypeGE.Fields(oField.JoinForeignKey)
                    If oFKeyField IsNot Nothing Then
                        If oFKeyField.LinkType = FieldLinkType.NoLink AndAlso oFKeyField.LinkedEntity <> "" Then
                            If ZalleviaApplication.Entity(oFKeyField.LinkedEntity).NameField <> oField.JoinedField Then
                                If oFKeyField.NeedToRefreshLinkedFields Then
                                    RefreshLinkedFields(SubTypeGE, oFKeyField, arrList)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next

    End Sub
    ''' <summary>
    ''' This function refreshes the the displayfield value for foreign key fields
    ''' </summary>
    ''' <param name="SubTypeGE"></param>
    ''' <param name="oFKeyField"></param>
    ''' <param name="arrFieldList"></param>
    ''' <remarks></remarks>
    Protected Sub RefreshLinkedFields(ByRef SubTypeGE As ZalleviaGenericEntityBase, ByRef oFKeyField As ZalleviaDataFieldBase, ByRef arrFieldList As ArrayList)
        Try
            Dim arrList As New ArrayList
            'get all fields linked to the FKey--only fields shown in subtype grid
            GetAllColumnsLinkedToFKey(SubTypeGE, oFKeyField, arrList)

            ' A key of 0 or less means no linked record, so the joined columns are blanked without
            ' a query. A value CLng cannot convert throws, and the empty Catch ends the refresh
            ' silently, leaving arrFieldList unchanged.
            If CLng(oFKeyField.Value) < 1 Then
                For Each oField As ZalleviaDataFieldBase In arrList
                    oField.SetValue("")
                Next
                Exit Sub
            End If
            Dim da As New DataAction(UserCredential) 'reuse DA to save object creation
            Dim oJoinEntityMetaData As Zallevia.Framework.BusinessLogic.EntityLevelMetaData = ZalleviaApplication.Entity(oFKeyField.LinkedEntity).EntityMetaData
            ' Each joined column is selected under its own field name so the result can be written
            ' back by column name. For two columns joined through key 42 the text becomes "SELECT
            ' Name AS CustName,City AS CustCity FROM db..view WHERE ID=42" once the trailing comma
            ' is cut.
            Dim sSQL As String = "SELECT "
            For Each oField As ZalleviaDataFieldBase In arrList
                sSQL &= oField.JoinedField & " AS " & oField.Name & ","
            Next
            sSQL = sSQL.Substring(0, sSQL.Length - 1)
            sSQL &= " FROM " & oJoinEntityMetaData.BaseDatabase & ".." & oJoinEntityMetaData.BaseView & " WHERE ID=" & CLng(oFKeyField.Value).ToString
            Dim dt As DataTable = da.GetDataTable(sSQL, IZalleviaDataAction.DSLCacheSetting.BypassCache)
            ' The query bypasses the cache, and values are written only when exactly one row comes
            ' back; no row or several rows leave the fields as they were. Each value is stored as
            ' trimmed text.
            If dt IsNot Nothing AndAlso dt.Rows.Count = 1 Then
                For i As Integer = 0 To dt.Columns.Count - 1
                    SubTypeGE.Fields(dt.Columns(i).ColumnName).Value = dt.Rows(0)(i).ToString.Trim
                Next
            End If
            ' Marks these fields as handled for the loop in UpdateLinkedFields.
            arrFieldList.AddRange(arrList)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    '''This function gets all the columns which are linked to fkey
    ''' </summary>
    ''' <param name="SubTypeGE"></param>
    ''' <param name="oFKeyField"></param>
    ''' <param name="arrList"></param>
    ''' <remarks></remarks>
    Private Sub GetAllColumnsLinkedToFKey(ByRef SubTypeGE As ZalleviaGenericEntityBase, ByRef oFKeyField As ZalleviaDataFieldBase, ByRef arrList As ArrayList)
        ' The list is cleared first, so it ends up holding only the grid columns joined through
        ' this key (compared case-insensitively), never the key itself.
        arrList.Clear()
        For i As Integer = 1 To Me.InnerControl.Cols.Count - 1
            Dim oField As ZalleviaDataFieldBase = SubTypeGE.Fields.Item(Me.InnerControl.Cols(i).Name)
            If String.Compare(oField.Name, oFKeyField.Name, True) <> 0 AndAlso _
                String.Compare(oField.VirtualFieldType, "Joined", True) = 0 AndAlso _
                String.Compare(oField.JoinForeignKey, oFKeyField.Name, True) = 0 Then
                arrList.Add(oField)
            End If
        Next

    End Sub

#End Region


    Public Sub DoNew()
        Dim bCancel As Boolean

        'Permission checking so if new is disallowed
        'the proper error message is displayed
        With Me.Permissions
            If Not (.Create = EntityPermissionType.Allow) Then
                MsgBox(BoundControlResourceString.ResourceManager.GetString("SubTypeCreatePermission"), MsgBoxStyle.Information, BoundControlResourceString.ResourceManager.GetString("DataBrowser"))
                Exit Sub
            End If
        End With

        'Fired before new event occurs, setting args.Cancel to true can
        'be used to skip the new operation
        RaiseEvent BeforeNew(bCancel)

        If Not bCancel Then
            ' -1 tells InnerShowSubtypeForm to create and append a new record; AfterNew is raised
            ' only if the user confirmed the dialog.
            If Me.InnerShowSubtypeForm(-1) Then
                Me.EnableButtons()
                Me.UpdateCountLabel()
                RaiseEvent AfterNew()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the current row; with no data row selected the range check in the overload does
    ''' nothing.
    ''' </summary>
    Public Sub DoOpen()
        DoOpen(RowSelected)
    End Sub

    Public Sub DoOpen(ByVal iRow As Integer)
        Dim bCancel As Boolean

        'Permission checking so if edit is disallowed
        'the proper error message is displayed
        With Me.Permissions
            If Not (.Edit = EntityPermissionType.Allow) Then
                MsgBox(BoundControlResourceString.ResourceManager.GetString("SubTypeEditPermission"), MsgBoxStyle.Information, BoundControlResourceString.ResourceManager.GetString("DataBrowser"))
                Exit Sub
            End If
        End With

        ' Rows outside 1 to Rows.Count - 1, such as the header row 0 or -1 for no selection, are
        ' ignored silently after the permission check.
        If iRow >= 1 AndAlso iRow < Me.InnerControl.Rows.Count Then
            'Fired before open event occurs, setting args.Cancel to true can
            'be used to skip the open operation
            RaiseEvent BeforeOpen(iRow - 1, bCancel)
            If Not bCancel Then
                If Me.InnerShowSubtypeForm(iRow) Then
                    Me.EnableButtons()
                    RaiseEvent AfterOpen()
                End If
            End If
        End If
    End Sub


    Public Function DoDelete() As Boolean
        Return DoDelete(True)
    End Function

    Public Function DoDelete(ByVal VerifyWithUser As Boolean) As Boolean
        Dim bCancel As Boolean
        Dim arrSorted As System.Collections.Generic.SortedList(Of Integer, Integer)
        Dim iRow As Integer
        Dim iVal As Integer
        Dim v As C1.Win.C1FlexGrid.Row

        With Me.Permissions
            If Not (.Delete = EntityPermissionType.Allow) Then
                MsgBox(BoundControlResourceString.ResourceManager.GetString("SubTypeDeletePermission"), MsgBoxStyle.Information, BoundControlResourceString.ResourceManager.GetString("DataBrowser"))
                Return False
            End If
        End With

        ' Selected grid indexes go into a SortedList so they can be walked from highest to lowest.
        ' With rows 2 and 5 selected, row 5 is removed first; removing row 2 first would shift the
        ' record at 5 up to 4.
        If Me.RowsSelected.Length > 0 Then
            arrSorted = New Generic.SortedList(Of Integer, Integer)(Me.RowsSelected.Length)
            For Each v In Me.InnerControl.Rows.Selected
                arrSorted.Add(v.Index, v.Index)
            Next

            'Resort the list of row indexes from the end to the beginning of the list
            'to deal with the shifting of records underneath the user between delete
            'if user requested multiple row delete.
            Try
                For iRow = arrSorted.Keys.Count - 1 To 0 Step -1
                    iVal = arrSorted.Keys(iRow)
                    'fire off event to let controls that are built around this one fire
                    'before the actual deletion of the record occurs; a handler's Cancel
                    'keeps this row
                    bCancel = False
                    ' VerifyWithUser is passed by reference, so a handler can clear it and
                    ' suppress the confirmation for this call.
                    RaiseEvent BeforeDelete(iVal - 1, bCancel, VerifyWithUser)
                    ' The question is asked once, on the first pass, which is the highest selected
                    ' row, after that row's BeforeDelete. Answering anything but OK returns False
                    ' before any row is removed, and the Finally still restores redraw, the count
                    ' and the buttons.
                    If iRow = arrSorted.Keys.Count - 1 AndAlso VerifyWithUser Then
                        Dim msg As String
                        If arrSorted.Count > 1 Then
                            msg = BoundControlResourceString.ResourceManager.GetString("SubTypeDeleteMultipleRowsQuestion")
                        Else
                            msg = BoundControlResourceString.ResourceManager.GetString("SubTypeDeleteQuestion")
                        End If
                        If MsgBoxResult.Ok <> MsgBox(msg, MsgBoxStyle.Question Or MsgBoxStyle.OkCancel, BoundControlResourceString.ResourceManager.GetString("DataBrowser")) Then
                            Return False
                        End If
                        Me.InnerControl.Redraw = False
                    End If

                    If Not bCancel Then
                        ' Item and grid row are removed together so grid row n keeps pairing with
                        ' item n - 1.
                        Me.ZalleviaSubTypeBase.RemoveAt(iVal - 1)
                        Me.InnerControl.RemoveItem(iVal)

                        'fire off event to let controls that are built around this one fire
                        'after the actual deletion of the record occurs as a matter of cleanup
                        RaiseEvent AfterDelete(iVal - 1)
                    End If
                Next
            Finally
                Me.InnerControl.Redraw = True
                Me.UpdateCountLabel()
                Me.EnableButtons()
            End Try
        Else
            ' With nothing selected the user is told so and False is returned; otherwise True is
            ' returned, even when a handler's Cancel kept every row.
            MsgBox("You must first select a row to delete", MsgBoxStyle.Information, "Zallevia")
            Return False
        End If
        'Return Dialog result
        Return True
    End Function

    Public Sub DoDeleteAll()
        DoDeleteAll(True)
    End Sub

    Public Sub DoDeleteAll(ByVal VerifyWithUser As Boolean)
        Dim bCancel As Boolean

        With Me.Permissions
            If Not (.Delete = EntityPermissionType.Allow) Then
                MsgBox(BoundControlResourceString.ResourceManager.GetString("SubTypeDeletePermission"), MsgBoxStyle.Information, BoundControlResourceString.ResourceManager.GetString("DataBrowser"))
                Exit Sub
            End If
        End With

        ' Rows.Count above 1 means at least one data row beyond the header; an empty grid does
        ' nothing and raises no events.
        If Me.InnerControl.Rows.Count > 1 Then
            'fire off event to let controls that are built around this one fire
            'before the actual deletion of the record occurs
            RaiseEvent BeforeDeleteAll(bCancel, VerifyWithUser)
            'If not canceling the deletion of the record, then remove it from the
            'VIG it is bound to.
            If Not bCancel Then
                If VerifyWithUser Then
                    If MsgBoxResult.Ok <> MsgBox(BoundControlResourceString.ResourceManager.GetString("SubTypeDeleteAllQuestion"), MsgBoxStyle.Question Or MsgBoxStyle.OkCancel, BoundControlResourceString.ResourceManager.GetString("DataBrowser")) Then
                        Exit Sub
                    End If
                End If
                Me.InnerControl.Redraw = False
                ' The collection is emptied first, then the grid is cleared and its columns
                ' rebuilt, leaving only the header row.
                Me.ZalleviaSubTypeBase.Clear()
                Me.InnerControl.Clear()
                Me.SetupColumns()
                Me.InnerControl.Rows.Count = 1
                Me.InnerControl.Redraw = True
                Me.UpdateCountLabel()
                Me.EnableButtons()
                'fire off event to let controls that are built around this one fire
                'after the actual deletion of the record occurs as a matter of cleanup
                RaiseEvent AfterDeleteAll()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Setting a new value re-formats every column whose UserData is "Currency", which SetupColumns
    ''' puts on MONEY and SMALLMONEY columns; assigning the current value does nothing.
    ''' m_CurrencyTypeField_AfterValueChanged uses this to follow a currency change.
    ''' </summary>
    Public Property CurrencyFormat() As String
        Get
            Return m_sCurrencyFormat
        End Get
        Set(ByVal value As String)
            If value <> m_sCurrencyFormat Then
                m_sCurrencyFormat = value
                If Not IsNothing(flexSubType) AndAlso Not flexSubType.IsDisposed Then
                    For Each oColumn As Column In flexSubType.Cols
                        If Not oColumn.UserData Is Nothing AndAlso String.Compare(oColumn.UserData.ToString, "Currency", True) = 0 Then
                            oColumn.Format = m_sCurrencyFormat
                        End If
                    Next
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds the columns from the sub-type's field metadata, keeping only column 0. A field gets
    ''' a column when it is DefaultInView, has no ParentLinkedValue and is not a sequence field, and
    ''' columns follow the metadata order. Editability, data type, width, format and combo list are
    ''' set here and m_lstDateTimeColumns is refilled, so cells may only be filled after this runs.
    ''' </summary>
    Private Sub SetupColumns()
        Dim oFieldList As EntityFieldMetaDataList
        Dim oColumn As C1.Win.C1FlexGrid.Column
        Dim oField As EntityFieldMetaData
        Dim oEI As EntityInfo 'This is the EI for the Subtype, NOT the ParentGE
        Dim oFieldSL As EntityFieldMetaData 'Added for Field Security
        Dim bIsEligible As Boolean 'Added for Field Security
        Dim bIsEntSecurityTurnedOn As Boolean 'Added for Field Security
        Dim sFieldName As String 'Added for Field Security
        Dim sSubtypeName As String 'Added for Field Security

        Try
            ParseSubTypeName(sFieldName, sSubtypeName)
            With Zallevia.Framework.BusinessLogic.MetadataSingleton.Instance
                oFieldList = .EntityMetaData(sSubtypeName, Me.UserCredential).Fields
            End With
            oEI = Me.MyApplication.Entity(sSubtypeName)
            'Get Permission Info for Field Security
            Dim oPermission As EntityPermissions = oEI.GetPermissions()
            'If security is enabled and the user can Edit the SubTypeName, then continue processing
            If oPermission.Edit = EntityPermissionType.Allow AndAlso oPermission.AllowInPlaceEditing = EntityPermissionType.Allow Then
                bIsEligible = True 'Set the flag to true
                bIsEntSecurityTurnedOn = oEI.EntityMetaData.FieldLevelSecurity 'Get the flag for entity security; Field Security
            Else
                bIsEligible = False 'If security is not enabled or the user cannot Edit the SubTypeName, then set the flag to false
            End If

            With Me.flexSubType
                .Redraw = False
                ' Cols.Count = 1 drops every data column but keeps column 0, the bar column of
                ' width 20.
                .Cols.Count = 1
                m_lstDateTimeColumns.Clear()
                .Cols.Item(0).Width = 20 'vertical bar
                Dim oFieldSecurity As EntityFieldPermission
                For Each oField In oFieldList
                    Dim sCaption As String = oField.DisplayNameWithCulture(Me.UserCredential.CultureID, Me.UserCredential)
                    Dim iWidth As Integer = oField.Width
                    If oField.DefaultInView AndAlso oField.ParentLinkedValue = "" AndAlso oField.IsSequence = False Then
                        oColumn = .Cols.Add()
                        oColumn.AllowSorting = m_bAllowSort

                        'Check the DB for fieldsecurity if the checks above ruled it eligible
                        oFieldSL = oEI.EntityMetaData.Fields(oField.Name)
                        ' Beyond eligibility, a column is editable only if its field is
                        ' Updateable, stored in the table, not named "Sequence" and not
                        ' parent-linked; with FieldLevelSecurity on, the field's own InPlaceEdit
                        ' permission decides.
                        If bIsEligible = True AndAlso oFieldSL.Updateable AndAlso oFieldSL.InTable AndAlso _
                        oFieldSL.Name <> "Sequence" AndAlso Len(oFieldSL.ParentLinkedValue) = 0 Then
                            'Get Field Security for the field using the Cache instead of New DA/DS
                            If bIsEntSecurityTurnedOn Then
                                oFieldSecurity = oEI.GetFieldPermissions().Item(oFieldSL.Name)
                                If oFieldSecurity.InPlaceEdit = EntityPermissionType.Allow Then
                                    oColumn.AllowEditing = True
                                Else
                                    oColumn.AllowEditing = False
                                End If
                            Else
                                oColumn.AllowEditing = True
                            End If
                        Else
                            oColumn.AllowEditing = False
                        End If
                        ' Handlers can change sCaption and iWidth by reference, and the values are
                        ' used below.
                        RaiseEvent SizeColumn(oColumn.Index, oField.Name, sCaption, iWidth)
                        If sCaption = "" Then sCaption = oField.DisplayNameWithCulture(Me.UserCredential.CultureID, Me.UserCredential)
                        oColumn.Name = oField.Name
                        oColumn.Caption = sCaption
                        Select Case UCase(Trim(oField.SQLDataType))
                            Case "CHAR", "VARCHAR", "TEXT", "NCHAR", "NVARCHAR", "NTEXT", "VARCHAR(MAX)", "NVARCHAR(MAX)"
                                oColumn.DataType = GetType(String)
                                ' Text columns take a width here only when it is -1: sizes above
                                ' 150 get 90 percent and smaller ones 125 percent. NVARCHAR(50)
                                ' gives CInt(62.5), which rounds to even as 62; NVARCHAR(200)
                                ' gives 180.
                                If iWidth = -1 Then
                                    If oField.SQLFieldSize > 150 Then
                                        oColumn.Width = CInt(oField.SQLFieldSize * 0.9)
                                    Else
                                        oColumn.Width = CInt(oField.SQLFieldSize * 1.25)
                                    End If
                                End If
                            Case "BIT"
                                oColumn.DataType = GetType(Boolean)
                            Case "BIGINT"
                                oColumn.DataType = GetType(Long)
                            Case "INT"
                                oColumn.DataType = GetType(Integer)
                            Case "SMALLINT"
                                oColumn.DataType = GetType(Short)
                            Case "TINYINT"
                                oColumn.DataType = GetType(Byte)
                            Case "DATETIME", "SMALLDATETIME"
                                oColumn.DataType = GetType(System.DateTime)
                                ' Recorded so cell filling can blank empty or placeholder dates in
                                ' this column.
                                m_lstDateTimeColumns.Add(oColumn)
                            Case "MONEY", "SMALLMONEY"
                                oColumn.DataType = GetType(Decimal)
                                ' UserData "Currency" marks the column for the CurrencyFormat
                                ' setter.
                                oColumn.Format = Me.GetFieldCurrencyFormat(oField)
                                oColumn.UserData = "Currency"
                            ' Any SQL type not listed, such as DECIMAL or FLOAT, becomes Double.
                            Case Else
                                oColumn.DataType = GetType(Double)
                        End Select

                        ' A COMBO field gets its values as a pipe-separated list from
                        ' GetPossibleValues; every other column gets an empty list and so no
                        ' drop-down.
                        If oPermission.AllowInPlaceEditing = EntityPermissionType.Allow AndAlso oFieldSL.GUITypeSingleSelect = FieldGUITypeSingleSelect.COMBO Then
                            oColumn.ComboList = Me.GetPossibleValues(sSubtypeName, oFieldSL)
                        Else
                            oColumn.ComboList = ""
                        End If
                    End If
                Next
            End With
        Catch ex As Exception
            Throw
        Finally
            ' Redraw is turned back on even when building a column throws.
            Me.flexSubType.Redraw = True
        End Try

    End Sub

    ''' <summary>
    ''' One field is watched at a time; GetFieldCurrencyFormat resets it for each currency column,
    ''' so the last column processed decides whose changes re-format the grid.
    ''' </summary>
    Private WithEvents m_CurrencyTypeField As ZalleviaDataFieldBase
    ''' <summary>
    ''' A non-empty CurrencyFormat wins. Otherwise a field supporting multiple currencies with a
    ''' CurrencyTypeField of the form "Entity.Field" looks for that field on a ParentGE ancestor
    ''' named Entity. It then watches that field and uses the cached format for its numeric value.
    ''' With "Order.CurrencyID" and CurrencyID 3 on the parent Order, the FormatString cached for 3
    ''' is used. Anything unresolved falls back to "c".
    ''' </summary>
    Protected Overridable Function GetFieldCurrencyFormat(ByVal field As EntityFieldMetaData) As String
        Dim sFormat As String = m_sCurrencyFormat
        Dim bReturn As Boolean = False

        If sFormat Is Nothing OrElse sFormat.Length = 0 Then
            With field
                If .SupportsMultipleCurrencies Then
                    If Not (.CurrencyTypeField Is Nothing OrElse .CurrencyTypeField.Length <= 0) Then
                        m_CurrencyTypeField = Nothing
                        Dim sCurrencyTypeField As String = .CurrencyTypeField
                        Dim Index As Integer = sCurrencyTypeField.IndexOf(".")
                        ' A CurrencyTypeField with no dot returns Nothing at once, which skips the
                        ' "c" default below.
                        If Index = -1 Then
                            Return Nothing
                        End If

                        Dim Entity As String, sField As String
                        Entity = sCurrencyTypeField.Substring(0, Index)
                        sField = sCurrencyTypeField.Substring(Index + 1)

                        ' A dot at either end, as in ".Field" or "Entity.", leaves one part empty;
                        ' m_CurrencyTypeField then stays Nothing and the "c" default applies.
                        If Entity.Length = 0 OrElse sField.Length = 0 Then
                            'ok, so something is wrong; if we are here, then the field was processed
                            'at some point when the table name did not exist as something that the 
                            'user could access
                        Else
                            ' When Entity names this sub-type, bReturn keeps sFormat empty so the
                            ' "c" default is not applied.
                            If String.Compare(Me.ZalleviaSubTypeBase.Name, Entity, True) = 0 Then
                                'ok, so the field name refers to the current subtype's name

                                'if the field that is determining the currency type is part
                                'of the subtype itself, then we must return a blank string for the format
                                'this will have the effect that whenever the currency type field
                                'fires an AfterValueChanged event, this grid's handler will change
                                'the column's currency format appropriately
                                bReturn = True

                                'make sure that the control refreshes by leaving sFormat as an empty string
                                sFormat = ""
                            Else

                                Dim ParentGE As ZalleviaGenericEntityBase
                                ParentGE = Me.ZalleviaSubTypeBase.ParentGE
                                ' The loop does not stop at a match, so when several ancestors
                                ' share the entity name the outermost one is kept.
                                Do While Not ParentGE Is Nothing
                                    If String.Compare(ParentGE.EntityName, Entity, True) = 0 Then
                                        If ParentGE.Fields.IndexOf(sField) <> -1 Then
                                            m_CurrencyTypeField = ParentGE.Fields(sField)
                                        End If
                                    End If
                                    ParentGE = ParentGE.ParentGE
                                Loop

                            End If
                        End If

                        If Not m_CurrencyTypeField Is Nothing Then
                            ' The AfterValueChanged bit is added to EventsToFire so the WithEvents
                            ' handler at the end of the class is raised for this field.
                            If (m_CurrencyTypeField.EventsToFire And ZalleviaDataFieldBase.ZalleviaDataFieldEvents.AfterValueChanged) <> ZalleviaDataFieldBase.ZalleviaDataFieldEvents.AfterValueChanged Then
                                m_CurrencyTypeField.EventsToFire = m_CurrencyTypeField.EventsToFire Or ZalleviaDataFieldBase.ZalleviaDataFieldEvents.AfterValueChanged
                            End If
                            ' A non-numeric value or an id not found in CurrencyTypeCache leaves
                            ' the format empty, and it then becomes "c".
                            If IsNumeric(m_CurrencyTypeField.Value) Then
                                Dim oInfo As CurrencyTypeData = CurrencyTypeCache.CurrencyType(CInt(m_CurrencyTypeField.Value), False)
                                If Not oInfo Is Nothing Then
                                    sFormat = oInfo.FormatString
                                End If
                            End If
                        End If

                    End If
                End If
            End With
        End If

        If sFormat = "" AndAlso Not bReturn Then
            'set a default value of "c" for currency format
            sFormat = "c"
        End If

        Return sFormat
    End Function
    ''' <summary>
    ''' Runs spGetEntFieldValByName in the user's entities database with the entity and field names
    ''' as parameters and joins the first column of each row with "|". Rows "Red" and "Blue" give
    ''' "Red|Blue"; a field that is not required gets a leading "|", so "|Red|Blue" offers an empty
    ''' first choice. sVal starts as Nothing, which VB compares equal to "", so no separator
    ''' precedes the first value; with no rows a required field returns Nothing and an optional one
    ''' "|".
    ''' </summary>
    Private Function GetPossibleValues(ByVal sEntityName As String, ByRef oField As EntityFieldMetaData) As String
        Dim da As New Zallevia.Framework.DataServices.DataAction(Me.UserCredential)
        Dim prms(1) As IDataParameter
        Dim oRecords As DataTable
        Dim oRow As DataRow
        Dim sSQL As String
        Dim sVal As String

        With oField
            prms(0) = da.GetDataParameter("@EntityName", SqlDbType.NVarChar, sEntityName)
            prms(1) = da.GetDataParameter("@FieldName", SqlDbType.NVarChar, .Name)

            sSQL = "EXEC " + Me.UserCredential.EntitiesDatabase + ".dbo.spGetEntFieldValByName @EntityName, @FieldName"

            Try
                oRecords = da.GetDataTableParametrized(sSQL, CommandType.Text, prms)

                If Not oRecords Is Nothing Then
                    For Each oRow In oRecords.Rows
                        sVal = sVal & CStr(IIf(sVal = "", "", "|")) & Trim(oRow.Item(0))
                    Next
                    oRecords.Dispose()
                End If
                If Not oField.IsRequired Then
                    sVal = "|" & sVal
                End If
                Return (sVal)
            Catch ex As Exception
                Throw
            Finally
                If Not oRecords Is Nothing Then
                    oRecords.Dispose()
                End If
            End Try

        End With
    End Function
    ''' <summary>
    ''' Reads the in-place permission and sets the edit mode before looking at BeforeLoad's Cancel,
    ''' so a cancelled load still updates the mode but leaves the grid untouched. Otherwise it
    ''' clears the grid, rebuilds the columns and appends one row per item in collection order. It
    ''' then auto-sizes the columns and updates the count label; AfterLoad follows only a load that
    ''' did not throw.
    ''' </summary>
    Private Sub LoadGrid()
        Dim bCancel As Boolean = False
        Dim sFieldName As String
        Dim sSubtypeName As String
        Dim oEI As EntityInfo
        Dim oPermission As EntityPermissions
        Dim iRow As Integer
        Dim iCol As Integer
        Dim v As C1.Win.C1FlexGrid.Row
        Dim obj As Object


        RaiseEvent BeforeLoad(bCancel)

        ParseSubTypeName(sFieldName, sSubtypeName)
        'Retrieve the InPlaceEdit security for the subtypename    
        oEI = Me.MyApplication.Entity(sSubtypeName)
        oPermission = oEI.GetPermissions()
        If oPermission.AllowInPlaceEditing = EntityPermissionType.Allow Then
            Me.m_bAllowInPlaceEditing = True
        Else
            Me.m_bAllowInPlaceEditing = False
        End If

        ' The first load starts outside edit mode; later loads reapply the current mode, which
        ' SetInPlaceEditMode downgrades if the permission was withdrawn.
        If Not m_bInitialized Then
            Me.SetInPlaceEditMode(STInPlaceEditMode.NoEditMode)
        Else
            Me.SetInPlaceEditMode(m_bInPlaceEditMode)
        End If
        m_bInitialized = True
        If bCancel = False Then
            Try
                Cursor.Current = Cursors.WaitCursor
                With Me.flexSubType
                    .Redraw = False
                    .Clear()
                    SetupColumns()
                    ' Row 0 is the header, so item iRow lands in grid row iRow + 1.
                    .Rows.Count = 1
                    Dim DateTimeVal As String
                    For iRow = 0 To Me.ZalleviaSubTypeBase.Count - 1
                        v = .Rows.Add()
                        For iCol = 1 To .Cols.Count - 1
                            obj = Me.ZalleviaSubTypeBase.GetValue(iRow, .Cols(iCol).Name)

                            ' Same blanking as in InnerShowSubtypeForm: Nothing, DBNull and empty
                            ' or "1/1/1900" dates become empty cells.
                            If obj IsNot Nothing AndAlso Not obj.Equals(DBNull.Value) Then
                                If m_lstDateTimeColumns.Contains(flexSubType.Cols(iCol)) Then
                                    DateTimeVal = obj.ToString()
                                    If DateTimeVal.Equals("") OrElse DateTimeVal.Contains("1/1/1900") = True Then
                                        obj = Nothing
                                    End If
                                    DateTimeVal = Nothing
                                End If
                            Else
                                obj = Nothing
                            End If

                            v.Item(iCol) = obj
                        Next
                    Next
                End With

                ' Columns are auto-sized after filling so the widths fit the loaded values.
                Me.flexSubType.AutoSizeCols()
                Me.UpdateCountLabel()
            Catch ex As Exception
                Throw
            Finally
                Me.flexSubType.Redraw = True
            End Try

            RaiseEvent AfterLoad()
        End If
    End Sub
    ''' <summary>
    ''' Also refreshes custom command visibility, which depends on the same count. The text is the
    ''' count followed by the item word, plus the plural suffix for any count other than 1, so 0 and
    ''' 2 get it and 1 does not.
    ''' </summary>
    Private Sub UpdateCountLabel()
        ShowHideCustomCommands()
        Me.sbarPanelCount.Text = Me.ZalleviaSubTypeBase.Count.ToString() & BoundControlResourceString.ResourceManager.GetString("SubTypeItem")
        If Me.ZalleviaSubTypeBase.Count <> 1 Then
            Me.sbarPanelCount.Text &= BoundControlResourceString.ResourceManager.GetString("SubTypeItemPlural")
        End If
    End Sub
    ''' <summary>
    ''' Shows the modal record dialog owned by the parent form, captioned with the entity's display
    ''' name and the record caption resource; callers act only on DialogResult.OK.
    ''' </summary>
    Private Function GetSubTypeForm(ByVal SubTypeGe As ZalleviaGenericEntityBase) As DialogResult
        Return Me.MyApplication.DisplaySubTypeEntityRecordDialog(SubTypeGe, SubTypeGe.EntityDisplayNameWCulture & BoundControls.DataControlResourceString.ResourceManager.GetString("RecordCaption"), Me.ParentForm)
    End Function


    ''' <summary>
    ''' Setting the name loads nothing until the control has painted once; before that only
    ''' permissions are set.
    ''' </summary>
    Public Sub SetSubType(ByVal SubTypeName As String)
        Me.SubTypeName = SubTypeName
        SetSubType()
    End Sub

    ''' <summary>
    ''' Loads only after the first paint, so a control not yet painted builds no grid;
    ''' SetupPermissions runs either way so states follow the current sub-type.
    ''' </summary>
    Public Sub SetSubType()
        If Me.m_bPainted Then
            LoadGrid()
            'EnableButtons will automatically call SetFindToolbarButtons and
            'SetMoveMenus
            EnableButtons()
        End If

        'Call SetupPermissions when SubType changes
        SetupPermissions()
    End Sub

    ''' <summary>
    ''' Sets toolbar and menu enabled states from Enabled, the current row and the flags. Open,
    ''' Delete and Find need a data row; Clone and Delete All follow Open and Delete. Move items
    ''' also need a sequence field and AllowMove and are narrowed by EnableMoveButtons; sorting
    ''' needs AllowSort and two data rows. Permissions are not checked here; SetupPermissions, run
    ''' after this by SetupControlState and SetSubType, applies them.
    ''' </summary>
    Private Sub EnableButtons()
        Me.tbarButtonNew.Enabled = Me.Enabled
        Me.tbarButtonSep1.Enabled = Me.Enabled
        Me.tbarButtonSep2.Enabled = Me.Enabled
        Me.tbarButtonSep3.Enabled = Me.Enabled

        Me.tbarButtonOpen.Enabled = ((Me.RowSelected >= 1) AndAlso Me.Enabled)
        Me.tbarButtonDelete.Enabled = Me.tbarButtonOpen.Enabled AndAlso Me.Enabled
        Me.tbarButtonFind.Enabled = Me.tbarButtonOpen.Enabled AndAlso Me.Enabled
        Me.mnuOpen.Enabled = Me.tbarButtonOpen.Enabled
        Me.mnuClone.Enabled = Me.tbarButtonOpen.Enabled
        Me.mnuDelete.Enabled = Me.tbarButtonDelete.Enabled
        Me.mnuDeleteAll.Enabled = Me.tbarButtonDelete.Enabled

        Me.tbarButtonTop.Enabled = Me.SubTypeHasSequenceField AndAlso Me.tbarButtonOpen.Enabled AndAlso Me.AllowMove AndAlso Me.Enabled
        Me.tbarButtonUp.Enabled = Me.SubTypeHasSequenceField AndAlso Me.tbarButtonOpen.Enabled AndAlso Me.AllowMove AndAlso Me.Enabled
        Me.tbarButtonDown.Enabled = Me.SubTypeHasSequenceField AndAlso Me.tbarButtonOpen.Enabled AndAlso Me.AllowMove AndAlso Me.Enabled
        Me.tbarButtonBottom.Enabled = Me.SubTypeHasSequenceField AndAlso Me.tbarButtonOpen.Enabled AndAlso Me.AllowMove AndAlso Me.Enabled


        Me.mnuMoveToTop.Enabled = Me.tbarButtonTop.Enabled
        Me.mnuMoveUp.Enabled = Me.tbarButtonUp.Enabled
        Me.mnuMoveDown.Enabled = Me.tbarButtonDown.Enabled
        Me.mnuMoveBottom.Enabled = Me.tbarButtonBottom.Enabled

        'These flags control whether or not the move buttons will be enabled/disabled
        'with multirow selects. Currently can only move 1 row at a time from multiple
        'row selections.
        EnableMoveButtons()

        ' Rows.Count above 2 means at least two data rows besides the header; a single row has
        ' nothing to sort.
        Me.tbarButtonSortAsc.Enabled = Me.Enabled AndAlso Me.m_bAllowSort AndAlso (Me.InnerControl.Rows.Count > 2)
        Me.tbarButtonSortDesc.Enabled = Me.Enabled AndAlso Me.m_bAllowSort AndAlso (Me.InnerControl.Rows.Count > 2)

        Me.mnuSortAsc.Enabled = Me.tbarButtonSortAsc.Enabled
        Me.mnuSortDesc.Enabled = Me.tbarButtonSortDesc.Enabled
    End Sub
    Private ReadOnly Property SubTypeHasSequenceField() As Boolean
        Get
            Return m_bSubTypeHasSequenceField
        End Get
    End Property
    ''' <summary>
    ''' Move buttons need exactly one selected row. Up and Top need a row above it, Down and Bottom
    ''' a row below, and Top and Bottom also need two data rows. With Rows.Count 4 and row 3
    ''' selected, Up and Top are enabled and Down and Bottom are not. When the sequence, AllowMove
    ''' or Enabled condition fails, the buttons keep what EnableButtons gave them; the menu items
    ''' then copy the button states.
    ''' </summary>
    Private Sub EnableMoveButtons()
        If Me.flexSubType.Rows.Selected.Count <> 1 Then
            Me.tbarButtonBottom.Enabled = False
            Me.tbarButtonDown.Enabled = False
            Me.tbarButtonUp.Enabled = False
            Me.tbarButtonTop.Enabled = False
        Else
            Dim iRowCount As Integer = Me.InnerControl.Rows.Count
            Dim iRowSelect As Integer = Me.RowSelected
            If Me.SubTypeHasSequenceField AndAlso Me.AllowMove AndAlso Me.Enabled Then
                If iRowSelect > 0 And iRowSelect < iRowCount Then
                    Me.tbarButtonUp.Enabled = (iRowSelect > 1)
                    Me.tbarButtonDown.Enabled = (iRowSelect < (iRowCount - 1))
                Else
                    Me.tbarButtonUp.Enabled = False
                    Me.tbarButtonDown.Enabled = False
                End If
                If iRowCount > 2 Then
                    Me.tbarButtonTop.Enabled = (iRowSelect > 1)
                    Me.tbarButtonBottom.Enabled = (iRowSelect < (iRowCount - 1))
                Else
                    Me.tbarButtonTop.Enabled = False
                    Me.tbarButtonBottom.Enabled = False
                End If
            End If
        End If
        Me.mnuMoveToTop.Enabled = Me.tbarButtonTop.Enabled
        Me.mnuMoveUp.Enabled = Me.tbarButtonUp.Enabled
        Me.mnuMoveDown.Enabled = Me.tbarButtonDown.Enabled
        Me.mnuMoveBottom.Enabled = Me.tbarButtonBottom.Enabled
    End Sub

    ''' <summary>
    ''' Needs MyApplication and a SubTypeName. A Nothing or empty CommandString is first set to the
    ''' sub-type name followed by "|". If getting the permissions throws, it returns before touching
    ''' any button, keeping the previous Permissions and states.
    ''' </summary>
    Private Sub SetupPermissions()
        Dim sFieldName As String
        Dim sSubtypeName As String

        If Not Me.MyApplication Is Nothing AndAlso Not Me.SubTypeName Is Nothing Then
            ParseSubTypeName(sFieldName, sSubtypeName)
            'Changes the form commandstring if it's nothing,
            'so we pick up any automatic permission changes that are done
            'in the EntityPermissions Class - ITR#7654275
            Try
                If Me.MyApplication.CommandString Is Nothing Then
                    Me.MyApplication.CommandString = sSubtypeName & "|"
                End If

                If Me.MyApplication.CommandString.Length = 0 Then
                    Me.MyApplication.CommandString = sSubtypeName & "|"
                End If
                Me.Permissions = Me.MyApplication.GetEntityPermissions(sSubtypeName)
            Catch ex As Exception
                'there are scenarios where this might fail
                Exit Sub
            End Try
            ' Permissions are tested as bit masks here. Clone needs Create and a data row, and
            ' Open needs Edit and a data row. Delete and Delete All need Delete plus everything
            ' Open needs, so without Edit the delete menus and button stay disabled.
            Me.mnuNew.Enabled = Me.Enabled AndAlso (Me.Permissions.Create And EntityPermissionType.Allow) = EntityPermissionType.Allow
            Me.tbarButtonNew.Enabled = Me.mnuNew.Enabled
            Me.mnuClone.Enabled = Me.mnuNew.Enabled AndAlso Me.RowSelected >= 1

            Me.mnuOpen.Enabled = Me.Enabled AndAlso (Me.Permissions.Edit And EntityPermissionType.Allow) = EntityPermissionType.Allow AndAlso Me.RowSelected >= 1
            Me.tbarButtonOpen.Enabled = Me.mnuOpen.Enabled

            Me.mnuDelete.Enabled = Me.Enabled AndAlso (Me.Permissions.Delete And EntityPermissionType.Allow) = EntityPermissionType.Allow AndAlso Me.mnuOpen.Enabled
            Me.mnuDeleteAll.Enabled = Me.mnuDelete.Enabled
            Me.tbarButtonDelete.Enabled = Me.mnuDelete.Enabled

            'Check to make sure the subtypename is the full path name
            '(i.e. FieldName.SubTypeName), in cases where the subtype does not have a parent
            'such as relationship subtypes of financials or address sub types there is no
            'field name associated with the sub type.

            m_bSubTypeHasSequenceField = False
            ' Recomputed on each call: True only when the resolved sub-type has a non-empty
            ' SequenceField, found on the GE's own sub-types or, when the name has a field part,
            ' on that field's EmbeddedObject.
            If SubTypeName.Length > 0 AndAlso Not FormTemplateContext Is Nothing AndAlso Not FormTemplateContext.GE Is Nothing Then
                If sFieldName.Length = 0 Then
                    If Not FormTemplateContext.GE.SubTypes.Item(sSubtypeName) Is Nothing Then
                        If FormTemplateContext.GE.SubTypes.Item(sSubtypeName).SequenceField.Length > 0 Then
                            m_bSubTypeHasSequenceField = True
                        End If
                    End If
                Else
                    If Not FormTemplateContext.GE.Fields.Item(sFieldName).EmbeddedObject.SubTypes.Item(sSubtypeName) Is Nothing AndAlso
                    FormTemplateContext.GE.Fields.Item(sFieldName).EmbeddedObject.SubTypes.Item(sSubtypeName).SequenceField.Length > 0 Then
                        m_bSubTypeHasSequenceField = True
                    End If
                End If
            End If

            'The move menu items appear and disappear based
            'on whether or not the SubType contains a linked Sequence field
            'or the developer has used the AllowMove propery to disable
            'the move buttons on the generated subtype form
            SetMoveMenus()
            'and the same goes with the Find buttons provide UI to quickly
            'find values within the subtype
            SetFindToolbarButtons()
            'and the same goes with the Sort
            'menu items.  Currently this is not implemented
            SetSortMenus()
        End If

    End Sub


    ''' <summary>
    ''' Order matters: EnableButtons sets states from Enabled and the selection, the grid text turns
    ''' black or grey, and SetupPermissions then narrows the states by permission. No return value
    ''' is set, so the function returns False.
    ''' </summary>
    Private Function SetupControlState() As Boolean
        'The subtype permissions do not allow the user to do any type of action
        'with respect to moving, deleting, sorting , creating or editing records.
        'They simply have the ability to see the contents
        EnableButtons()
        If Me.Enabled Then
            InnerControl.ForeColor = System.Drawing.Color.Black
        Else
            InnerControl.ForeColor = System.Drawing.Color.Gray
        End If

        SetupPermissions()
    End Function
    ''' <summary>
    ''' Controls visibility, not enablement: move items show only when the sub-type has a sequence
    ''' field and AllowMove is on, and each separator follows its last item.
    ''' </summary>
    Private Sub SetMoveMenus()
        Me.mnuMoveUp.Visible = Me.SubTypeHasSequenceField AndAlso Me.AllowMove
        Me.mnuMoveDown.Visible = Me.SubTypeHasSequenceField AndAlso Me.AllowMove
        Me.mnuMoveToTop.Visible = Me.SubTypeHasSequenceField AndAlso Me.AllowMove
        Me.mnuMoveBottom.Visible = Me.SubTypeHasSequenceField AndAlso Me.AllowMove
        Me.mnuMoveSep.Visible = Me.mnuMoveBottom.Visible

        Me.tbarButtonUp.Visible = Me.SubTypeHasSequenceField AndAlso Me.AllowMove
        Me.tbarButtonDown.Visible = Me.SubTypeHasSequenceField AndAlso Me.AllowMove
        Me.tbarButtonTop.Visible = Me.SubTypeHasSequenceField AndAlso Me.AllowMove
        Me.tbarButtonBottom.Visible = Me.SubTypeHasSequenceField AndAlso Me.AllowMove
        Me.tbarButtonSep4.Visible = Me.tbarButtonBottom.Visible
    End Sub
    Private Sub SetFindToolbarButtons()
        Me.tbarButtonFind.Visible = Me.AllowFind
        Me.tbarButtonSep2.Visible = Me.tbarButtonFind.Visible
    End Sub
    ''' <summary>
    ''' Sort menus and buttons are hidden whatever AllowSort says; sorting from the grid header
    ''' still depends on each column's AllowSorting and goes through flexSubType_BeforeSort.
    ''' </summary>
    Private Sub SetSortMenus()
        Me.mnuSortAsc.Visible = False
        Me.mnuSortDesc.Visible = False
        Me.mnuSortSep.Visible = False
        Me.tbarButtonSortAsc.Visible = False
        Me.tbarButtonSortDesc.Visible = False
        Me.tbarButtonSep3.Visible = False
    End Sub

    ''' <summary>
    ''' Reloads through SetSubType only when EnablingRepaint() returns False, then lets the base
    ''' refresh.
    ''' </summary>
    Public Overrides Sub Refresh()
        If Not EnablingRepaint() Then SetSubType()
        MyBase.Refresh()
    End Sub


    ''' <summary>
    ''' SubTypeName is taken from the template only when none is set yet. For AllowSort, AllowMove
    ''' and AllowFind a numeric value goes through CBool, so "0" is False and "1" or "-1" True.
    ''' Other text is True only for "True" or "Yes" in any case, so "no" or "on" give False. A
    ''' missing or empty property keeps the current value.
    ''' </summary>
    Protected Overrides Sub DoFormComponentConfig(ByVal FormTemplateContext As ZalleviaFormTemplateContext)
        If Me.FormTemplateContext.Properties.GetProperty("SubTypeName") IsNot Nothing AndAlso (m_sSubTypeName Is Nothing OrElse m_sSubTypeName.Length = 0) Then
            m_sSubTypeName = CStr(Me.FormTemplateContext.Properties.GetProperty("SubTypeName"))
        End If

        Dim sProp As String
        If Me.FormTemplateContext.Properties.GetProperty("AllowSort") IsNot Nothing AndAlso Me.FormTemplateContext.Properties.GetProperty("AllowSort").ToString().Length > 0 Then
            If IsNumeric(Me.FormTemplateContext.Properties.GetProperty("AllowSort")) Then
                m_bAllowSort = CBool(Me.FormTemplateContext.Properties.GetProperty("AllowSort"))
            Else
                sProp = Me.FormTemplateContext.Properties.GetProperty("AllowSort").ToString()
                If String.Compare(sProp, "True", True) = 0 OrElse String.Compare(sProp, "Yes", True) = 0 Then
                    m_bAllowSort = True
                Else
                    m_bAllowSort = False
                End If
            End If
        End If

        If Me.FormTemplateContext.Properties.GetProperty("AllowMove") IsNot Nothing AndAlso Me.FormTemplateContext.Properties.GetProperty("AllowMove").ToString().Length > 0 Then
            If IsNumeric(Me.FormTemplateContext.Properties.GetProperty("AllowMove")) Then
                ' Fields are written directly, not through the properties, so the AllowMove
                ' setter's SetMoveMenus does not run here; SetupPermissions calls it later.
                m_AllowMove = CBool(Me.FormTemplateContext.Properties.GetProperty("AllowMove"))
            Else
                sProp = Me.FormTemplateContext.Properties.GetProperty("AllowMove").ToString()
                If String.Compare(sProp, "True", True) = 0 OrElse String.Compare(sProp, "Yes", True) = 0 Then
                    m_AllowMove = True
                Else
                    m_AllowMove = False
                End If
            End If
        End If

        If Me.FormTemplateContext.Properties.GetProperty("AllowFind") IsNot Nothing AndAlso Me.FormTemplateContext.Properties.GetProperty("AllowFind").ToString().Length > 0 Then
            If IsNumeric(Me.FormTemplateContext.Properties.GetProperty("AllowFind")) Then
                m_AllowFind = CBool(Me.FormTemplateContext.Properties.GetProperty("AllowFind"))
            Else
                sProp = Me.FormTemplateContext.Properties.GetProperty("AllowFind").ToString()
                If String.Compare(sProp, "True", True) = 0 OrElse String.Compare(sProp, "Yes", True) = 0 Then
                    m_AllowFind = True
                Else
                    m_AllowFind = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' With Refresh, states and permissions are recomputed before SetSubType, which reloads the
    ''' grid once the control has painted.
    ''' </summary>
    Protected Overrides Sub FormComponentShow(ByVal Refresh As Boolean)
        If Refresh Then
            Me.SetupControlState()
            Me.EnableButtons()
            Me.SetSubType()
        End If
        Me.Show()
    End Sub

    Private Sub mnuDeleteAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteAll.Click
        Me.DoDeleteAll(True)
    End Sub

    Private Sub flexSubType_AfterSelChange(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles flexSubType.AfterSelChange
    End Sub

    ''' <summary>
    ''' The grid's own row delete is always cancelled. DoDelete removes the rows itself.
    ''' </summary>
    Private Sub flexSubType_BeforeDeleteRow(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles flexSubType.BeforeDeleteRow
        ' Enabled here is this control's own flag; when it is False the grid's delete is cancelled
        ' without a prompt.
        If Me.Enabled Then
            Me.DoDelete(True)
        End If
        e.Cancel = True
    End Sub

    Private Sub mnuDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDelete.Click
        DoDelete(True)
    End Sub

    Private Sub mnuOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOpen.Click
        DoOpen()
    End Sub

    ''' <summary>
    ''' Runs on the first paint that finds the control visible, outside design mode, with a name and
    ''' a resolved collection, and again after ClearData resets m_bPainted. The flag is set before
    ''' SetSubType because SetSubType only loads when it is True, and later paints then skip this
    ''' block.
    ''' </summary>
    Private Sub BoundSubType_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        If Not Me.DesignMode AndAlso Not m_bPainted AndAlso Me.Visible AndAlso Not Me.ZalleviaSubTypeBase Is Nothing AndAlso Not Me.SubTypeName Is Nothing Then
            Dim crPrev As Cursor
            crPrev = Me.ParentForm.Cursor
            Cursor.Current = Cursors.WaitCursor

            m_bPainted = True
            Me.SetSubType()

            Cursor.Current = crPrev
        End If
    End Sub

    ''' <summary>
    ''' With row 3 current, grid row 3 moves to 4 and item 2 to 3. If the current row then lies past
    ''' BottomRow, TopRow advances by one.
    ''' </summary>
    Private Sub MoveDown()
        If Me.RowSelected < Me.InnerControl.Rows.Count - 1 Then
            Dim iIndex As Integer

            iIndex = Me.RowSelected
            Me.InnerControl.Rows.Move(iIndex, iIndex + 1)
            Me.ZalleviaSubTypeBase.MoveObject(iIndex - 1, iIndex, ZalleviaMoveObjectOptions.None)

            If Me.RowSelected > Me.InnerControl.BottomRow Then
                Me.InnerControl.TopRow = Me.InnerControl.TopRow + 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' With row 3 current, grid row 3 moves to 2 and item 2 to 1; row 1 cannot move up. If the
    ''' current row then lies above TopRow, the grid scrolls back by one.
    ''' </summary>
    Private Sub MoveUp()
        If Me.RowSelected > 1 Then
            Dim iIndex As Integer
            iIndex = Me.RowSelected
            Me.InnerControl.Rows.Move(iIndex, iIndex - 1)
            Me.ZalleviaSubTypeBase.MoveObject(iIndex - 1, iIndex - 2, ZalleviaMoveObjectOptions.None)

            If Me.RowSelected < Me.InnerControl.TopRow Then
                Me.InnerControl.TopRow = Me.InnerControl.TopRow - 1
            End If

        End If
    End Sub

    ''' <summary>
    ''' Moves the current grid row to 1 and its item to position 0, then scrolls to the top if the
    ''' row is above TopRow.
    ''' </summary>
    Private Sub MoveTop()
        Dim iIndex As Integer
        iIndex = Me.RowSelected
        Me.InnerControl.Rows.Move(iIndex, 1)
        Me.ZalleviaSubTypeBase.MoveObject(iIndex - 1, 0, ZalleviaMoveObjectOptions.None)

        If Me.RowSelected < Me.InnerControl.TopRow Then
            Me.InnerControl.TopRow = 1
        End If
    End Sub

    ''' <summary>
    ''' iDiff is the distance to the last row: with Rows.Count 6 and row 2 current it is 3, so grid
    ''' row 2 moves to 5 and item 1 to 4, which is Rows.Count - 2. The grid scrolls by the same
    ''' distance if the current row lies past BottomRow.
    ''' </summary>
    Private Sub MoveBottom()
        Dim iIndex As Integer
        Dim iDiff As Integer

        iDiff = (Me.InnerControl.Rows.Count - 1) - Me.InnerControl.Row
        iIndex = Me.RowSelected
        Me.InnerControl.Rows.Move(iIndex, iIndex + iDiff)
        Me.ZalleviaSubTypeBase.MoveObject(iIndex - 1, Me.InnerControl.Rows.Count - 2, ZalleviaMoveObjectOptions.None)

        If Me.RowSelected > Me.InnerControl.BottomRow Then
            Me.InnerControl.TopRow = Me.InnerControl.TopRow + iDiff
        End If
    End Sub

    Private Sub mnuMoveToTop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMoveToTop.Click
        Me.MoveTop()
    End Sub

    Private Sub mnuMoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMoveUp.Click
        Me.MoveUp()

    End Sub

    Private Sub mnuMoveDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMoveDown.Click
        Me.MoveDown()

    End Sub

    Private Sub mnuMoveBottom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMoveBottom.Click
        Me.MoveBottom()
    End Sub

    ''' <summary>
    ''' Sorts the collection by the column's field name in the requested direction before the grid
    ''' sorts, so the items are reordered along with the rows; other SortFlags values leave the
    ''' collection as it is.
    ''' </summary>
    Private Sub flexSubType_BeforeSort(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles flexSubType.BeforeSort
        If Me.Enabled Then
            Select Case e.Order
                Case C1.Win.C1FlexGrid.SortFlags.Ascending
                    Me.ZalleviaSubTypeBase.Sort(Me.InnerControl.Cols(e.Col).Name, ZalleviaSortDirection.Ascending)
                Case C1.Win.C1FlexGrid.SortFlags.Descending
                    Me.ZalleviaSubTypeBase.Sort(Me.InnerControl.Cols(e.Col).Name, ZalleviaSortDirection.Descending)
            End Select
        End If
    End Sub

    Private Sub flexSubType_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles flexSubType.DoubleClick
        If Enabled Then
            'Double clicking on the subtype grid opens the subtype record.
            'In place edit mode is left first, and double clicking on the
            'empty area under the last record does not open a record.
            If (Me.m_bInPlaceEditMode = ZalleviaSubType.STInPlaceEditMode.AllowEditMode) Then
                Me.CommitPendingChanges(Me.InnerControl.Row)
                Me.SetInPlaceEditMode(ZalleviaSubType.STInPlaceEditMode.NoEditMode)
            End If
            ' MouseRow from 1 to Rows.Count - 1 is a data row; the header or the empty area below
            ' the last row gives a value outside that range, and mnuOpen.Enabled carries the Edit
            ' permission check.
            If Me.mnuOpen.Enabled AndAlso Me.InnerControl.MouseRow >= 1 AndAlso Me.InnerControl.MouseRow <= Me.InnerControl.Rows.Count - 1 Then
                Me.InnerControl.Row = Me.InnerControl.MouseRow
                Me.DoOpen(RowSelected)
            End If
        End If
    End Sub


    Private Sub mnuNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNew.Click
        Me.DoNew()
    End Sub
    ''' <summary>
    ''' The short overloads either prompt for new criteria (FindAgain False) or repeat the last
    ''' search from after the current row; Last True means a miss only reports no match.
    ''' </summary>
    Private Sub DoFind()
        DoFind(False, True, False)
    End Sub
    Private Sub DoFind(ByVal FindAgain As Boolean)
        DoFind(FindAgain, True, False)
    End Sub

    ''' <summary>
    ''' Start positions are collection indexes: with grid row 4 current a new search starts at item
    ''' 3, the current record, and a repeat at item 4, the next one. StartAtTop or no selection
    ''' starts at 0. Positions found come back zero-based and are shown as grid row iRow + 1.
    ''' </summary>
    Private Sub DoFind(ByVal FindAgain As Boolean, ByVal Last As Boolean, ByVal StartAtTop As Boolean)
        Dim iRow As Integer
        Try
            ' A new DoFindData has every member False or Nothing, so the first call marks it used
            ' and sets bCaseSensitive to False.
            If Not m_LastDoFindData.bFirst Then
                m_LastDoFindData.bFirst = True
                m_LastDoFindData.bCaseSensitive = False
            End If

            If Me.RowSelected >= 1 Then
                If StartAtTop Then
                    m_LastDoFindData.iStartPosition = 0
                ElseIf FindAgain Then
                    m_LastDoFindData.iStartPosition = Me.RowSelected  'Me.RowSelected IN SUBTYPE STARTS AT ONE, WHERE IN THE SUBTYPELIST THE FIRST ELEMENT IS #0, SO ITS NOT AN EXTRA SKIP
                Else
                    m_LastDoFindData.iStartPosition = Me.RowSelected - 1
                End If
            Else
                m_LastDoFindData.iStartPosition = 0
            End If

            If Not FindAgain Then
                ' Only an sField that is set but empty is replaced by column 0's name; the initial
                ' Nothing is passed to ShowFindGUI as it is.
                If Not Me.flexSubType.Cols Is Nothing AndAlso Me.flexSubType.Cols.Count >= 0 AndAlso Not m_LastDoFindData.sField Is Nothing AndAlso m_LastDoFindData.sField.Length = 0 Then
                    m_LastDoFindData.sField = Me.flexSubType.Cols(0).Name
                End If
                Try
                    ' On success the grid moves to the found record and takes focus; a
                    ' NotImplementedException from the collection is shown as a message.
                    If Me.ZalleviaSubTypeBase.ShowFindGUI(m_LastDoFindData.sField, iRow, m_LastDoFindData.sValue, m_LastDoFindData.iCompare, Not m_LastDoFindData.bCaseSensitive, m_LastDoFindData.iStartPosition) Then
                        Me.InnerControl.Row = iRow + 1
                        flexSubType.Focus()
                    End If
                Catch ex As System.NotImplementedException
                    MsgBox(ExceptionResourceString.ResourceManager.GetString("SystemNotImplemented"))
                End Try
            Else
                ' A repeat with no saved field or value falls back to the prompting search.
                If String.IsNullOrEmpty(m_LastDoFindData.sField) Or String.IsNullOrEmpty(m_LastDoFindData.sValue) Then
                    Me.DoFind(False)
                Else
                    If Me.ZalleviaSubTypeBase.FindPosition(m_LastDoFindData.sField, m_LastDoFindData.sValue, m_LastDoFindData.iCompare, iRow, Not m_LastDoFindData.bCaseSensitive, m_LastDoFindData.iStartPosition) Then
                        Me.InnerControl.Row = iRow + 1
                    Else
                        ' Last decides what a miss does: True reports no match, False offers to
                        ' start over from the top. The restart passes Last True, so a second miss
                        ' reports instead of asking again.
                        If Last Then
                            MsgBox(BoundControlResourceString.ResourceManager.GetString("SubTypeFindMatch"), MsgBoxStyle.Information, BoundControlResourceString.ResourceManager.GetString("SubTypeFindDialogHeader"))
                        Else
                            If MsgBoxResult.Yes = MsgBox(BoundControlResourceString.ResourceManager.GetString("SubTypeFindStartOver"), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, BoundControlResourceString.ResourceManager.GetString("SubTypeFindDialogHeader")) Then
                                Me.InnerControl.Row = 1
                                DoFind(True, True, True)
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As System.NotImplementedException
            MsgBox(ExceptionResourceString.ResourceManager.GetString("SystemNotImplemented") + vbCrLf + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Leaves only the header row in the grid without touching the collection, and resets
    ''' m_bPainted so the next qualifying paint reloads.
    ''' </summary>
    Public Overrides Sub ClearData()
        Me.InnerControl.Rows.Count = 1
        m_bPainted = False
        Me.EnableButtons()

    End Sub


    Private Sub mnuClone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClone.Click
        Me.Clone(Me.RowSelected)

    End Sub

    ''' <summary>
    ''' Ctrl+Shift+Up, Down, T and B move the current row when AllowMove is on; Ctrl+Shift+C clones
    ''' whether or not moves are allowed. F3 repeats the last find and offers to start over, and
    ''' Delete removes the selection after confirmation. The move handlers are called directly, so
    ''' the move buttons' enabled state is not consulted.
    ''' </summary>
    Private Sub flexSubType_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles flexSubType.KeyDown
        If m_bControlEnabled Then
            ' Debug.WriteLine is compiled only into builds with DEBUG defined.
            Debug.WriteLine(CStr(CInt(e.KeyCode)))
            If e.Control Then
                If Me.AllowMove Then
                    If e.Shift And e.KeyCode = Keys.Up Then
                        Me.mnuMoveUp_Click(Nothing, Nothing)
                    ElseIf e.Shift And e.KeyCode = Keys.Down Then
                        Me.mnuMoveDown_Click(Nothing, Nothing)
                    ElseIf e.Shift And e.KeyCode = Keys.T Then
                        Me.mnuMoveToTop_Click(Nothing, Nothing)
                    ElseIf e.Shift And e.KeyCode = Keys.B Then
                        Me.mnuMoveBottom_Click(Nothing, Nothing)
                    ElseIf e.Shift And e.KeyCode = Keys.C Then
                        Me.Clone(Me.RowSelected)
                    End If
                Else
                    If e.Shift And e.KeyCode = Keys.C Then
                        Me.Clone(Me.RowSelected)
                    End If
                End If
            End If

            If e.KeyCode = Keys.F3 Then
                DoFind(True, False, False)
            ElseIf e.KeyCode = Keys.Delete Then
                DoDelete(True)
                'Bug Fix #8890005
                Me.ActiveControl = Me.flexSubType
            End If
        End If
    End Sub

    ''' <summary>
    ''' Without the in-place permission the button is hidden and the mode forced to NoEditMode
    ''' whatever is asked. Edit mode selects single cells; Tab moves across and out of the grid,
    ''' Enter moves down and the focus cell is inset. Leaving it restores list-style row selection,
    ''' finishes an open editor and turns editing off. Exceptions are swallowed and the function
    ''' returns False.
    ''' </summary>
    Private Function SetInPlaceEditMode(ByVal bMode As ZalleviaSubType.STInPlaceEditMode) As Boolean
        Try
            If m_bAllowInPlaceEditing Then
                Me.tbarButtonInPlaceEdit.Visible = True
                Me.m_bInPlaceEditMode = bMode
            Else
                Me.m_bInPlaceEditMode = ZalleviaSubType.STInPlaceEditMode.NoEditMode
                Me.tbarButtonInPlaceEdit.Visible = False
            End If
            ' Assigning Checked raises CheckStateChanged only when the state changes;
            ' ToggleInPlaceEdit then calls back here with the same mode, whose assignment changes
            ' nothing, so the re-entry stops after one level.
            Me.tbarButtonInPlaceEdit.Checked = IIf(Me.m_bInPlaceEditMode = ZalleviaSubType.STInPlaceEditMode.AllowEditMode, True, False)
            If Me.m_bInPlaceEditMode = ZalleviaSubType.STInPlaceEditMode.AllowEditMode Then
                Me.tbarButtonInPlaceEdit.Checked = True
                With Me.flexSubType
                    .SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Cell
                    .KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcrossOut
                    .KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
                    .AllowEditing = True
                    .FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.Inset
                    .HighLight = C1.Win.C1FlexGrid.HighLightEnum.Never

                End With
            Else
                Me.tbarButtonInPlaceEdit.Checked = False
                With Me.flexSubType
                    .FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
                    .HighLight = C1.Win.C1FlexGrid.HighLightEnum.Always

                    'Required for row selection
                    .SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
                    ' An editor still open is finished before editing is turned off, and the
                    ' current row is selected again for row mode.
                    If .AllowEditing Then
                        .FinishEditing()
                        .Select(.Row, -1)
                    End If
                    .AllowEditing = False
                    .KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.None
                    .KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.None
                End With
            End If
        Catch
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Queues a change only when the trimmed text differs from the value BeforeEdit captured, so
    ''' "Smith " changed to "Smith" queues nothing. The change carries the field name but no row;
    ''' AfterRowColChange commits the queue to the old row when the row changes. Errors are
    ''' swallowed.
    ''' </summary>
    Private Sub flexSubType_AfterEdit(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles flexSubType.AfterEdit
        Try


            Dim sNewValue As String = Me.InnerControl.GetData(e.Row, e.Col)

            If Trim(m_sOldValue) <> Trim(sNewValue) Then
                Dim sFieldName As String = Me.InnerControl.Cols(e.Col).Name
                Me.PendingChanges.Add(New STPendingDataChange(sFieldName, sNewValue))
            End If
            m_sOldValue = ""
        Catch
        Finally
        End Try

    End Sub

    Private Sub flexSubType_BeforeEdit(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles flexSubType.BeforeEdit
        ' GetData returns the cell's object, converted to a string here; an empty cell gives
        ' Nothing, which Trim in AfterEdit treats as "".
        m_sOldValue = Me.InnerControl.GetData(e.Row, e.Col)
    End Sub

    ''' <summary>
    ''' In edit mode a row change commits the queue to the row being left, e.OldRange.r1; moving
    ''' between cells of the same row keeps queuing. Move buttons are re-evaluated on every
    ''' selection change.
    ''' </summary>
    Private Sub flexSubType_AfterRowColChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles flexSubType.AfterRowColChange
        If Me.m_bInPlaceEditMode = ZalleviaSubType.STInPlaceEditMode.AllowEditMode Then
            If e.NewRange.r1 <> e.OldRange.r1 Then
                Me.CommitPendingChanges(e.OldRange.r1)
            End If
        End If
        Me.EnableMoveButtons()
    End Sub
    ''' <summary>
    ''' Writes each queued field value into item iRow - 1 with SetValue and empties the queue.
    ''' Outside edit mode or with an empty queue nothing happens, so callers may call it without
    ''' checking first. iRow must be the data row the changes were typed in.
    ''' </summary>
    Private Sub CommitPendingChanges(ByVal iRow As Integer)
        Try
            If Me.m_bInPlaceEditMode = ZalleviaSubType.STInPlaceEditMode.AllowEditMode Then
                If Me.PendingChanges.Count > 0 Then
                    Cursor.Current = Cursors.WaitCursor
                    Dim pd As STPendingDataChange
                    'Apply each pending change to the subtype record of the row
                    For Each pd In Me.PendingChanges
                        Me.ZalleviaSubTypeBase.Item(iRow - 1).SetValue(pd.Field, pd.NewValue)
                    Next
                    Me.PendingChanges.Clear()
                    Cursor.Current = Cursors.Default
                End If
            End If
        Catch ex As Exception
            ' A change that cannot be set is reported, and the row's queue is dropped so that
            ' it is not applied to another row.
            Me.PendingChanges.Clear()
            Cursor.Current = Cursors.Default
            ExceptionManager.PublishAndDisplayException(Me, ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' In edit mode a press on an editable data cell starts its editor at once; HitTest Row and
    ''' Column above 0 exclude the header row and the bar column.
    ''' </summary>
    Private Sub flexSubType_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles flexSubType.MouseDown
        If Me.Enabled Then
            Dim c As Integer = Me.InnerControl.HitTest(e.X, e.Y).Column
            'Added to allow the user to double click on a grid cell to put it in edit mode
            If (Me.m_bInPlaceEditMode = ZalleviaSubType.STInPlaceEditMode.AllowEditMode) AndAlso (m_bAllowInPlaceEditing) AndAlso (c > 0) AndAlso (Me.InnerControl.HitTest(e.X, e.Y).Row > 0) Then
                If Me.InnerControl.Cols(c).AllowEditing Then
                    Me.InnerControl.StartEditing()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The current row's queued edits are written and edit mode is left before the base transfer,
    ''' so the record holds the typed values when it runs.
    ''' </summary>
    Public Overrides Sub TransferDataToObject(ByRef Cancel As Boolean)
        If Me.m_bInPlaceEditMode = ZalleviaSubType.STInPlaceEditMode.AllowEditMode Then
            Me.CommitPendingChanges(Me.InnerControl.Row)
            Me.SetInPlaceEditMode(ZalleviaSubType.STInPlaceEditMode.NoEditMode)
        End If
        MyBase.TransferDataToObject(Cancel)
    End Sub

    Private Sub tbarButtonNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbarButtonNew.Click
        Me.DoNew()
    End Sub
    ''' <summary>
    ''' Commits the current row's queue while still in edit mode, then follows the button's Checked
    ''' state; SetInPlaceEditMode may still refuse AllowEditMode without the permission.
    ''' </summary>
    Private Sub ToggleInPlaceEdit()
        If Me.m_bInPlaceEditMode = ZalleviaSubType.STInPlaceEditMode.AllowEditMode Then
            Me.CommitPendingChanges(Me.InnerControl.Row)
        End If
        If Me.tbarButtonInPlaceEdit.Checked Then
            Me.SetInPlaceEditMode(ZalleviaSubType.STInPlaceEditMode.AllowEditMode)
        Else
            Me.SetInPlaceEditMode(ZalleviaSubType.STInPlaceEditMode.NoEditMode)
        End If
    End Sub
    Private Sub tbarButtonOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbarButtonOpen.Click
        DoOpen()
    End Sub

    Private Sub tbarButtonInPlaceEdit_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbarButtonInPlaceEdit.CheckStateChanged
        Me.ToggleInPlaceEdit()
    End Sub

    Private Sub tbarButtonBottom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbarButtonBottom.Click
        Me.MoveBottom()
    End Sub

    Private Sub tbarButtonDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbarButtonDelete.Click
        Me.DoDelete(True)
    End Sub

    Private Sub tbarButtonDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbarButtonDown.Click
        Me.MoveDown()
    End Sub

    Private Sub tbarButtonUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbarButtonUp.Click
        Me.MoveUp()
    End Sub

    Private Sub tbarButtonTop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbarButtonTop.Click
        Me.MoveTop()
    End Sub

    Private Sub tbarButtonFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbarButtonFind.Click
        DoFind()
    End Sub
    ''' <summary>
    ''' Toolbar clicks pass through here, but only items whose tag starts with "CUSTOMCMD_", matched
    ''' case-insensitively, raise CustomCommandClicked with the rest of the tag upper-cased. A tag
    ''' shorter than the prefix makes Substring throw, and the Catch publishes that.
    ''' </summary>
    Private Sub tbar_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles tbar.ItemClicked
        Try

            Dim oTag As Object
            oTag = e.ClickedItem.Tag
            If Not oTag Is Nothing Then
                Dim sValue As String = oTag.ToString().Trim()
                If String.Compare(sValue.Substring(0, Len("CUSTOMCMD_")), "CUSTOMCMD_", True) = 0 Then
                    Dim CommandKey As String = sValue.Substring(Len("CUSTOMCMD_")).ToUpper
                    RaiseEvent CustomCommandClicked(CommandKey)
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub

    Private Sub tbarButtonHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbarButtonHelp.Click
        OnDoHelp()
    End Sub
    ''' <summary>
    ''' Overridable hook for the help button; any error from DisplayEntityHelp is published, not
    ''' shown.
    ''' </summary>
    Protected Overridable Sub OnDoHelp()
        Try
            MyBase.DisplayEntityHelp()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub
    ''' <summary>
    ''' The sub-type entity's HelpObject is used; a Nothing or blank one falls back to the base
    ''' value. HelpURL below follows the same rule.
    ''' </summary>
    Public Overrides ReadOnly Property HelpObject() As String
        Get
            Dim sField As String
            Dim sSubType As String
            Me.ParseSubTypeName(sField, sSubType)
            Dim sHelpObject As String = Me.ZalleviaApplication.Entity(sSubType).EntityMetaData.HelpObject
            If sHelpObject Is Nothing OrElse sHelpObject.Trim.Length = 0 Then
                Return MyBase.HelpObject
            Else
                Return sHelpObject
            End If
        End Get
    End Property
    Public Overrides ReadOnly Property HelpURL() As String
        Get
            Dim sField As String
            Dim sSubType As String
            Me.ParseSubTypeName(sField, sSubType)
            Dim sHelpUrl As String = Me.ZalleviaApplication.Entity(sSubType).EntityMetaData.HelpUrl
            If sHelpUrl Is Nothing OrElse sHelpUrl.Trim.Length = 0 Then
                Return MyBase.HelpURL
            Else
                Return sHelpUrl
            End If
        End Get
    End Property

    ''' <summary>
    ''' When the watched currency type field changes to a numeric id found in CurrencyTypeCache,
    ''' CurrencyFormat takes its FormatString and re-formats the currency columns; other values keep
    ''' the current format. Once set, CurrencyFormat is non-empty, so later SetupColumns calls use
    ''' it for every currency column.
    ''' </summary>
    Private Sub m_CurrencyTypeField_AfterValueChanged(ByVal sender As Zallevia.Framework.BusinessLogic.GenericEntity.ZalleviaDataFieldBase, ByVal e As Zallevia.Framework.BusinessLogic.GenericEntity.AfterValueChangedEventArgs) Handles m_CurrencyTypeField.AfterValueChanged
        If IsNumeric(Me.m_CurrencyTypeField.Value) Then
            Dim oInfo As CurrencyTypeData = CurrencyTypeCache.CurrencyType(CInt(Me.m_CurrencyTypeField.Value), False)
            If Not oInfo Is Nothing Then
                Me.CurrencyFormat = oInfo.FormatString
            End If
        End If
    End Sub
End Class
