' Wraps an Infragistics UltraCombo as a data-bound lookup field. LoadDropDown fetches a DataTable
' from DisplaySQL through DataAction, may prepend a blank row, applies the sort columns, sizes the
' columns to fit their text, and then selects the row that matches the current value. Loading
' starts when DisplaySQL is set outside design mode and preconfiguration, or from the PostConfig
' handler if nothing has loaded yet; until then Value returns what SelectRow stored in m_oValue.
' The value, display and data field setters strip any "Entity." prefix before passing names to the
' combo. Selection and text changes push the computed Value into the base control, and
' TransferDataToObject also writes the selected text into the entity field joined to the linked
' entity's name field.
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.BusinessLogic
Imports System.ComponentModel
Imports System.Drawing.Design
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.ExceptionManagement


<System.Drawing.ToolboxBitmap(GetType(ZalleviaDataComboBox), "Zallevia.Framework.WindowsControls.ZalleviaDataComboBox.bmp"), _
 System.ComponentModel.ToolboxItem(True)> _
Partial Public Class ZalleviaDataComboBox
    Inherits ZalleviaDataFieldControlBase
    ''' <summary>
    ''' Direction of one SortColumn; LoadDropDown passes True for descending when it adds the column
    ''' to the band's sorted columns.
    ''' </summary>
    Public Enum SortColumnDirection

        Ascending
        Descending
    End Enum
    ''' <summary>
    ''' Bit flags kept in Behaviors, where each Boolean property reads and toggles one bit, so a
    ''' value of 3 means CaseSensitive plus AllowBlank.
    ''' </summary>
    <Flags()> _
       Public Enum DataComboBehaviors
        None = 0
        CaseSensitive = 1
        AllowBlank = 2
        AllowInput = 4
    End Enum
    Public ReadOnly Property ValueInList() As Boolean
        Get
            ' Reports only whether the combo has an active row, whatever its text is.
            If ucCombo.ActiveRow Is Nothing Then
                Return False
            End If
            Return True
        End Get
    End Property
    <Browsable(False)> _
    Public ReadOnly Property Count() As Integer
        Get
            ' Rows can be Nothing before any data source is bound, and that case counts as zero
            ' items.
            If ucCombo.Rows Is Nothing Then
                Return 0
            Else
                Return ucCombo.Rows.Count
            End If
        End Get
    End Property


    <Browsable(False)> _
       Public Sub SelectItem(ByVal Index As Integer)

        ' Index is a list index into the bound data, so once LoadDropDown has inserted a blank
        ' row, index 0 is that blank row.
        ucCombo.Rows.GetRowWithListIndex(Index).Selected = True

        ' Convert.ToString turns a Nothing ValueMember into "", so with no value column the
        ' displayed text becomes the base value; otherwise the combo's value-column value does.
        If Convert.ToString(ucCombo.ValueMember) = "" Then
            MyBase.Value = ucCombo.Text
        Else
            MyBase.Value = ucCombo.Value
        End If

    End Sub


    <Browsable(False)> _
    Public Overloads ReadOnly Property Value(ByVal index As Integer) As Object
        Get

            ' Returns Nothing when no row is selected but reads the cell from ActiveRow; a
            ' NullReferenceException raised here is rethrown as the column-not-exists exception,
            ' with the control name and the index in the message.
            Try
                If ucCombo.SelectedRow Is Nothing Then
                    Return Nothing
                End If
                Return ucCombo.ActiveRow.Cells(index).Value
            Catch e As System.NullReferenceException
                'throw our column not defined error here
                Throw New ZalleviaBoundDataComboColumnDoesNotExist(Me.Name & " " & index & BoundControls.ExceptionResourceString.ResourceManager.GetString("ZalleviaBoundDataComboColumnDoesNotExist"), e)
            End Try
        End Get
    End Property
    <Browsable(False)> _
    Public Overloads ReadOnly Property Value(ByVal key As String) As Object
        Get

            ' Same as the index overload, except that the cell is looked up by column key and the
            ' key goes into the exception message.
            Try
                If ucCombo.SelectedRow Is Nothing Then
                    Return Nothing
                End If
                Return ucCombo.ActiveRow.Cells(key).Value
            Catch e As System.NullReferenceException
                'throw our column not defined error here
                Throw New ZalleviaBoundDataComboColumnDoesNotExist(Me.Name & " " & key & BoundControls.ExceptionResourceString.ResourceManager.GetString("ZalleviaBoundDataComboColumnDoesNotExist"), e)
            End Try
        End Get
    End Property

    <Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", GetType(System.Drawing.Design.UITypeEditor)), _
     Category("Zallevia"), Browsable(True), DefaultValue("")> _
    Public Property ValueMember() As String
        Get

            Return ucCombo.ValueMember
        End Get
        Set(ByVal Value As String)

            ' InStr returns the 1-based position of the first dot, or 0 if there is none, and any
            ' nonzero result counts as True. In "Customer.CustomerID" the dot is at 9, so Mid from
            ' 10 keeps "CustomerID"; only the first dot is cut, so "a.b.c" keeps "b.c".
            If InStr(Value, ".") Then
                'The lookup may be the linked entity, if comes from zallevia_bound_control,
                'so set the Field property from using DataField property
                ucCombo.ValueMember = Mid(Value, InStr(Value, ".") + 1)
            Else
                ucCombo.ValueMember = Value

            End If
        End Set
    End Property

    <Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", GetType(System.Drawing.Design.UITypeEditor)), _
     Browsable(True), DefaultValue(""), Category("Zallevia")> _
    Public Overrides Property DataField() As String
        Get
            Return MyBase.DataField
        End Get
        Set(ByVal Value As String)
            ' Strips the prefix the same way as ValueMember, but seeds the combo's ValueMember
            ' only while it is still Nothing, so a value column set earlier is kept.
            If InStr(Value, ".") Then
                'The lookup may be the linked entity, if comes from zallevia_bound_control,
                'so set the Field property from using DataField property
                If ucCombo.ValueMember Is Nothing Then ucCombo.ValueMember = Mid(Value, InStr(Value, ".") + 1)

                m_sDataField = Mid(Value, InStr(Value, ".") + 1)
            Else


                If ucCombo.ValueMember Is Nothing Then ucCombo.ValueMember = Value
                m_sDataField = Value
            End If
        End Set
    End Property

    <Browsable(True), Category("Zallevia")> _
Public Property LabelAutoSize() As Boolean
        Get
            Return lblInner.AutoSize
        End Get
        Set(ByVal Value As Boolean)
            lblInner.AutoSize = Value
        End Set
    End Property

    ''' <summary>
    ''' Backing store for DisplaySQL; while it is empty, LoadDropDown returns without querying.
    ''' </summary>
    Private m_sDisplaySQL As String = ""


    Public Sub PerformAction(ByVal action As Infragistics.Win.UltraWinGrid.UltraComboAction)
        ucCombo.PerformAction(action)
    End Sub
    ''' <summary>
    ''' Measures every header and cell with the control's font, keeps the widest text per column,
    ''' then spreads any spare combo width evenly over the columns.
    ''' </summary>
    Private Sub GetMaxColumnWidths()
        Dim gGraphics As Graphics = Nothing

        Try

            gGraphics = Me.CreateGraphics()

            If ucCombo.DataSource Is Nothing Then
                Exit Sub
            End If

            ' The data source is cast to a DataTable, which is what LoadDropDown binds; any
            ' exception in this method is caught and ignored.
            Dim dt As DataTable = CType(ucCombo.DataSource, DataTable)

            Dim sngCTLTotalWidth As Integer = 0
            Dim aryColumnWidth() As Integer = New Integer(dt.Columns.Count - 1) {}
            Dim intCTLWidthEach As Integer = 0

            Dim dbCol As DataColumn
            Dim i As Integer = 0
            For Each dbCol In dt.Columns
                ' Widths start from the header text, so a column is never sized narrower than its
                ' caption.
                aryColumnWidth(i) = CInt(Math.Ceiling(gGraphics.MeasureString(dbCol.ColumnName, Me.Font).Width))
                sngCTLTotalWidth += aryColumnWidth(i)
                i += 1
            Next

            Dim dr As DataRow
            For Each dr In dt.Rows

                i = 0
                Dim dbCell As DataColumn
                For Each dbCell In dt.Columns
                    Dim sngWidth As Integer = CInt(Math.Ceiling(gGraphics.MeasureString(Convert.ToString(dr(i)), Me.Font).Width))
                    If aryColumnWidth(i) < sngWidth Then
                        ' The total grows only by the difference, so it always equals the sum of
                        ' the current column maxima.
                        sngCTLTotalWidth = sngCTLTotalWidth + (sngWidth - aryColumnWidth(i))
                        aryColumnWidth(i) = sngWidth
                    End If
                    i += 1
                Next
            Next

            ' Example: column widths 40 and 60 (total 100) in a 160-wide combo with two band
            ' columns give Ceiling(60/2) = 30 extra each, so the widths become 70 and 90. When the
            ' content is wider than the combo, nothing extra is added.
            If sngCTLTotalWidth < ucCombo.Width Then
                intCTLWidthEach = Math.Ceiling((ucCombo.Width - sngCTLTotalWidth) / ucCombo.DisplayLayout.Bands(0).Columns.Count)
            End If

            i = 0
            For Each dbCol In dt.Columns
                ucCombo.DisplayLayout.Bands(0).Columns(dbCol.Ordinal).Width = aryColumnWidth(dbCol.Ordinal) + intCTLWidthEach
            Next
        Catch ex As Exception
        Finally
            gGraphics.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' SelectItem is the value to reselect once the fresh lookup data is bound.
    ''' </summary>
    Private Sub LoadDropDown(ByVal SelectItem As Object)
        If DisplaySQL Is Nothing Then Return
        If DisplaySQL.Length = 0 Then Return
        Dim da As New Zallevia.Framework.DataServices.DataAction(UserCredential)

        Dim dtLookup As DataTable
        ' The text is routed case-insensitively. Text containing SELECT runs as a query, and text
        ' containing ".dbo." runs as given. Anything else is taken as an object name and prefixed
        ' with the bracketed base database of the form's entity, so "vwLookup" becomes "[<base
        ' database>].dbo.vwLookup".
        If InStr(DisplaySQL, "SELECT", CompareMethod.Text) Then
            dtLookup = da.GetDataTable(DisplaySQL)
        Else
            If InStr(DisplaySQL, ".dbo.", CompareMethod.Text) Then

                dtLookup = da.GetDataTableParametrized(DisplaySQL, CommandType.Text, Nothing)
            Else
                dtLookup = da.GetDataTableParametrized("[" & MyApplication.GetEntityBaseDatabase(FormTemplateContext.GE.EntityName) & "].dbo." & DisplaySQL, CommandType.Text, Nothing)

            End If
        End If


        If DisplayField.Length > 0 Then ucCombo.DisplayMember = DisplayField


        ' With no value column configured, the display column also serves as the value column.
        If ValueMember.Length > 0 Then
            ValueMember = ValueMember
        Else
            ValueMember = DisplayField
        End If

        Dim recField As Zallevia.Framework.BusinessLogic.GenericEntity.ZalleviaDataFieldBase
        ' Only for DropDownList with an optional entity field: a blank row is forced unless the
        ' lookup already has a row whose value is null, empty, or numeric and zero or below.
        If DropDownStyle = Infragistics.Win.UltraWinGrid.UltraComboStyle.DropDownList Then
            'In DropDownList set the Blank value if that control is not configured with AllowBlank

            If Not DisableGeDataTransfer Then
                recField = FormTemplateContext.GE.Fields(DataField)
                If Not recField.IsRequired Then
                    Dim blnValue As Boolean = False


                    Dim dr As DataRow
                    For Each dr In dtLookup.Rows

                        If IsDBNull(dr(ValueMember)) OrElse dr(ValueMember).ToString.Length = 0 OrElse (IsNumeric(dr(ValueMember)) AndAlso CLng(dr(ValueMember)) <= 0) Then
                            blnValue = True
                            Exit For
                        End If
                    Next

                    If Not blnValue Then
                        ' This sets the AllowBlank bit in Behaviors, so it stays set for later
                        ' SelectRow calls and reloads.
                        AllowBlank = True
                    End If

                End If
            End If

        End If

        Dim sc As ZalleviaDataComboBox.SortColumn, i As Integer
        ' Cleared first so that a reload does not stack duplicate sort entries; each sort column
        ' name must match a band column.
        ucCombo.DisplayLayout.Bands(0).SortedColumns.Clear()
        If SortColumns.Count > 0 Then
            For Each sc In SortColumns
                ucCombo.DisplayLayout.Bands(0).SortedColumns.Add(ucCombo.DisplayLayout.Bands(0).Columns(sc.Name), IIf(sc.SortColumnOrder = SortColumnDirection.Ascending, False, True))

            Next
        End If

        'Now, if we've been told AllowBlank, add a blank row to the table
        If Not dtLookup Is Nothing AndAlso AllowBlank AndAlso dtLookup.Rows.Count >= 0 Then
            Dim drBlank As DataRow = dtLookup.NewRow
            For i = 0 To dtLookup.Columns.Count - 1
                ' This takes a numeric field default of zero or below for the ValueMember
                ' column.
                If Not (DisableGeDataTransfer) AndAlso DataField.Length > 0 AndAlso IsNumeric(FormTemplateContext.GE.Fields(DataField).DefaultValue) AndAlso CLng(FormTemplateContext.GE.Fields(DataField).DefaultValue) <= 0 AndAlso String.Compare(dtLookup.Columns(i).ColumnName, ValueMember, True) = 0 Then
                    drBlank(i) = FormTemplateContext.GE.Fields(DataField).DefaultValue
                ElseIf IsDBNull(dtLookup.Columns(i).DefaultValue) Then
                    ' Assigning "" fails on numeric columns, and those fall back to 0. Columns that
                    ' take neither (dates, GUIDs) keep the new row's DBNull.
                    Try
                        drBlank(i) = "" 'target strings
                    Catch
                        Try
                            drBlank(i) = 0 'target numeric fields
                        Catch
                        End Try
                    End Try
                Else
                    drBlank(i) = dtLookup.Columns(i).DefaultValue
                End If
            Next
            ' The blank row goes to the top, which is why SelectRow and LoadDropDownValue pick row
            ' 0 for a blank selection.
            dtLookup.Rows.InsertAt(drBlank, 0)
        End If
        ' Binding comes before width measuring and value selection, because both of them read the
        ' bound rows.
        ucCombo.DataSource = dtLookup
        GetMaxColumnWidths()
        LoadDropDownValue(SelectItem)

        ' Set only after a full load. It switches Value from m_oValue to the combo's selection and
        ' stops PostConfig from loading again.
        m_bLoaded = True

    End Sub
    Private Sub LoadDropDownValue(ByVal SelectItem As Object)
        Dim blnFirstRow As Boolean = FirstRowShouldBeSelected

        'in problem cases, there are occasions (search operation) where we do
        'not want the first row to be selected if the value is not found in
        'the table (ie. the new value might be something different)

        If FirstRowShouldBeSelected AndAlso Not DisableGeDataTransfer Then
            Dim rfd As Zallevia.Framework.BusinessLogic.GenericEntity.ZalleviaDataFieldBase
            rfd = FormTemplateContext.GE.Fields(DataField)

            If Not SelectItem Is Nothing AndAlso SelectItem.ToString.Trim.Length > 0 AndAlso IsNumeric(SelectItem) AndAlso rfd.LinkedEntity.Length > 0 AndAlso rfd.LinkedEntityField.Length > 0 AndAlso CLng(SelectItem) <= 0 Then
                blnFirstRow = True
            End If
        End If

        ' The first row is chosen when FirstRowShouldBeSelected holds. Otherwise a Nothing, DBNull
        ' or empty item clears the text in DropDown style and leaves a DropDownList as it is.
        If Not blnFirstRow AndAlso (SelectItem Is Nothing OrElse System.Type.GetTypeCode(SelectItem.GetType) = TypeCode.DBNull OrElse CStr(SelectItem).Length = 0) Then
            If DropDownStyle = Infragistics.Win.UltraWinGrid.UltraComboStyle.DropDown Then
                ucCombo.Text = ""
            End If
        Else
            If ucCombo.Rows.Count > 0 Then
                If blnFirstRow Then
                    ucCombo.SelectedRow = ucCombo.Rows(0)
                Else
                    Me.SelectRow(SelectItem)
                End If
            End If
        End If
    End Sub

    Private ReadOnly Property FirstRowShouldBeSelected() As Boolean
        Get
            Dim fieldDef As Zallevia.Framework.BusinessLogic.GenericEntity.ZalleviaDataFieldBase

            'in problem cases, there are occasions (search operation) where we do
            'not want the first row to be selected if the value is not found in
            'the table (ie. the new value might be something different)

            Dim blnSelR0 As Boolean = False
            If Not DisableGeDataTransfer Then
                fieldDef = FormTemplateContext.GE.Fields(DataField)
                ' True only with entity transfer enabled, a record that is not saved yet (RecordID
                ' not above zero) and a required field; the first lookup row then becomes the
                ' default.
                If Not FormTemplateContext.GE.RecordID > 0 AndAlso fieldDef.IsRequired Then
                    blnSelR0 = True
                End If
            End If
            Return blnSelR0
        End Get
    End Property

    Private Sub SelectRow(ByVal Value As Object)
        Try

            ' Stored before any early exit, so the Value getter can return it before the data is
            ' loaded.
            m_oValue = Value

            If ucCombo.IsDisposed Then
                Exit Sub
            End If

            ' With no rows to match against, the value is simply shown as text.
            If ucCombo.Rows Is Nothing OrElse ucCombo.Rows.Count = 0 Then
                ucCombo.Text = Convert.ToString(Value)
                Exit Sub
            End If
            ' This relies on the blank row that LoadDropDown puts at index 0.
            If Value Is Nothing And AllowBlank Then
                ucCombo.Text = ""
                ucCombo.SelectedRow = ucCombo.Rows(0)
                Exit Sub
            End If

            Dim dr As Infragistics.Win.UltraWinGrid.UltraGridRow
            For Each dr In ucCombo.Rows
                ' Compares each row's value-column text with the value, ignoring case unless
                ' CaseSensitive is set; the first match wins.
                If AreValuesEqual(dr.Cells(ValueMember).Text, Value, Not CaseSensitive, True) Then
                    ucCombo.SelectedRow = dr
                    Exit Sub
                End If
            Next

            ' When nothing matches, DropDown style keeps the raw value as its text; otherwise row
            ' 0 is chosen when a blank row or a default first row applies.
            If Not Value Is Nothing AndAlso DropDownStyle = Infragistics.Win.UltraWinGrid.UltraComboStyle.DropDown Then
                ucCombo.Text = Value.ToString
            Else
                If AllowBlank OrElse FirstRowShouldBeSelected Then
                    ucCombo.SelectedRow = ucCombo.Rows(0)

                Else

                    ' Otherwise the selection is cleared only when the record is new or the field
                    ' optional and the value is empty or a number ≤ 0. For example, "-1" on a new
                    ' record clears the combo, while an unmatched "42" leaves the current
                    ' selection.
                    If Not FormTemplateContext.GE Is Nothing AndAlso _
                       (FormTemplateContext.GE.RecordID <= 0 OrElse Not FormTemplateContext.GE.Fields(DataField).IsRequired) AndAlso _
                       (Value Is Nothing OrElse Value.ToString.Length = 0 OrElse (IsNumeric(Value) AndAlso CLng(Value) <= 0)) Then
                        ucCombo.Value = Nothing
                        ucCombo.Text = ""

                    End If
                End If
            End If


        Catch ex As Exception
            ' Errors are published, not rethrown, so setting Value does not raise them to the
            ' caller.
            Zallevia.Framework.ExceptionManagement.ExceptionManager.Publish(ex)
        End Try
    End Sub

    <Browsable(True), Category("Zallevia"), DefaultValue("")> _
    Public Property DisplaySQL() As String
        Get
            Return m_sDisplaySQL
        End Get
        Set(ByVal Value As String)
            m_sDisplaySQL = Value


            ' In design mode, and during preconfiguration with entity transfer enabled, only the
            ' SQL is stored and PostConfig loads it later. Any other assignment reloads at once
            ' and reselects the current Value.
            If DesignMode OrElse (m_bPreConfig AndAlso Not DisableGeDataTransfer) Then Return
            LoadDropDown(Me.Value)

        End Set
    End Property
    Private m_sDisplayField As String = ""
    ''' <summary>
    ''' A single instance for the control's lifetime, which LoadDropDown reads on every load.
    ''' </summary>
    Private m_oSortColumns As SortColumnCollection = New SortColumnCollection()

    Private m_eBehaviors As DataComboBehaviors = DataComboBehaviors.None

    Private m_bLoaded As Boolean = False	'Tracks whether the combo data has been loaded
    ''' <summary>
    ''' The last value passed to SelectRow, returned by Value until the data has loaded.
    ''' </summary>
    Private m_oValue As Object

    <Browsable(False), Category("Zallevia")> _
    Public Overrides Property Value() As Object
        Get
            'If not loaded yet, just return the pre-set value for the control
            If Not (m_bLoaded) AndAlso ucCombo.SelectedRow Is Nothing AndAlso ucCombo.Text = Nothing Then
                Return m_oValue
            End If

            ' Once loaded, the selected row's value-column cell is the value. With no usable
            ' selection the typed text is returned; in VB, Text = Nothing is also true for an
            ' empty string, so empty text yields Nothing.
            If Not ucCombo.SelectedRow Is Nothing AndAlso ucCombo.SelectedRow.Cells.Count > 0 AndAlso ucCombo.SelectedRow.Cells.Exists(ValueMember) Then
                Return ucCombo.SelectedRow.Cells(ValueMember).Value
            Else
                If ucCombo.Text = Nothing Then
                    Return Nothing
                Else
                    Return ucCombo.Text
                End If

            End If

        End Get
        Set(ByVal Value As Object)

            ' Assignment goes through SelectRow, which both stores the value and matches it
            ' against the rows.
            SelectRow(Value)

        End Set
    End Property
    ''' <summary>
    ''' Cache for JoinForeignKeyName; once filled, it is returned whatever arguments are passed.
    ''' </summary>
    Private m_sLinkedFieldName As String

    'Returns the field that is joined through the given foreign key column to the linked entity's name field
    Private ReadOnly Property JoinForeignKeyName(ByVal MyColumn As String, ByVal LinkedEntity As String) As String
        Get
            Dim recField As Zallevia.Framework.BusinessLogic.GenericEntity.ZalleviaDataFieldBase
            Dim LinkedEntityMetadata As Zallevia.Framework.BusinessLogic.EntityLevelMetaData

            ' Looks for an entity field whose join foreign key is MyColumn, that joins
            ' LinkedEntity, and whose joined field is that entity's name field. With no match the
            ' cache stays Nothing, so the scan runs again on the next call.
            If m_sLinkedFieldName Is Nothing Then
                If LinkedEntity.Length > 0 AndAlso Not MyApplication.Entity(LinkedEntity) Is Nothing Then
                    LinkedEntityMetadata = MyApplication.Entity(LinkedEntity).EntityMetaData
                    For Each recField In FormTemplateContext.GE.Fields
                        If recField.JoinForeignKey = MyColumn AndAlso recField.JoinedEntity = LinkedEntity AndAlso _
                          LinkedEntityMetadata.Fields(recField.JoinedField).IsNameField Then
                            m_sLinkedFieldName = recField.Name
                            Exit For
                        End If
                    Next
                End If

            End If
            Return m_sLinkedFieldName
        End Get
    End Property
    Public Overrides Sub TransferDataToObject(ByRef Cancel As Boolean)
        If DisableGeDataTransfer Then Return 'to disable the transfer of data to GE when using grids
        ' The base transfer runs first; the linked name field is written afterwards.
        MyBase.TransferDataToObject(Cancel)
        Dim recField As Zallevia.Framework.BusinessLogic.GenericEntity.ZalleviaDataFieldBase
        Dim sLinkFld As String
        If Not DataField Is Nothing Then
            recField = FormTemplateContext.GE.Fields(DataField)
            If recField Is Nothing Then Exit Sub

            'enables combo controls to specify the linked columns to be displayed for the join on fields
            'this allows you to have one multi-field control that joins on multiple fields.
            sLinkFld = Convert.ToString(JoinForeignKeyName(DataField, recField.LinkedEntity))
            If Not sLinkFld Is Nothing AndAlso sLinkFld.Length > 0 Then
                ' With a selected row, its displayed text goes into the linked name field;
                ' otherwise the field is emptied so it does not keep an earlier row's name.
                If Not ucCombo.SelectedRow Is Nothing AndAlso ucCombo.SelectedRow.Index >= 0 Then
                    FormTemplateContext.GE.SetValue(sLinkFld, ucCombo.Text)
                Else
                    FormTemplateContext.GE.SetValue(sLinkFld, "")
                End If
            End If

        End If

    End Sub
    ''' <summary>
    ''' Keeps a name-to-index Hashtable beside the list. The new index is the list's count, and a
    ''' duplicate name makes Hashtable.Add throw before the item is added. A removal moves the
    ''' later names' indices down by one.
    ''' </summary>
    Public NotInheritable Class SortColumnCollection
        Inherits System.Collections.CollectionBase
        Implements System.Collections.IEnumerator
        ''' <summary>
        ''' Maps each sort column name to its position in the list.
        ''' </summary>
        Private m_oHashTable As Hashtable = New Hashtable()
        ''' <summary>
        ''' Enumerator position, which is -1 before the first MoveNext.
        ''' </summary>
        Private m_iPos As Integer = -1
        Default Public ReadOnly Property Item(ByVal Index As String) As SortColumn
            Get
                ' Name lookup goes through the hashtable to the list position.
                Return CType(List.Item(CType(m_oHashTable.Item(Index), Integer)), SortColumn)

            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal Index As Integer) As SortColumn
            Get
                Return CType(List.Item(Index), SortColumn)

            End Get
        End Property

        Public Sub Add(ByVal SortColumn As SortColumn)

            m_oHashTable.Add(SortColumn.Name, List.Count)
            List.Add(SortColumn)

        End Sub
        Public Sub Remove(ByVal SortColumn As SortColumn)

            ' RemoveAt raises OnRemoveComplete, which shifts the higher indices before this line
            ' drops the removed name itself.
            List.RemoveAt(CType(m_oHashTable(SortColumn.Name), Integer))
            m_oHashTable.Remove(SortColumn.Name)
        End Sub
        Public Sub RemoveAt(ByVal Index As Integer)
            ' The name is read before the item leaves the list, while Item(Index) still refers to
            ' it.
            m_oHashTable.Remove(Item(Index).Name)
            MyBase.RemoveAt(Index)
        End Sub
        Public Sub Clear()
            ' Shadows CollectionBase.Clear so that the name map is emptied together with the list.
            m_oHashTable.Clear()
            MyBase.Clear()
        End Sub
        Protected Overrides Sub OnRemoveComplete(ByVal index As Integer, ByVal value As Object)
            Dim sName As Object
            ' The keys are copied first because changing entries while enumerating the Hashtable's
            ' own Keys would invalidate the enumerator. With A, B and C at 0, 1 and 2, removing
            ' index 1 moves C to 1.
            For Each sName In New ArrayList(m_oHashTable.Keys)
                If CType(m_oHashTable(sName), Integer) > index Then m_oHashTable(sName) = CType(m_oHashTable(sName), Integer) - 1
            Next
        End Sub
        Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
            Get
                Return Item(m_iPos)
            End Get
        End Property
        ''' <summary>
        ''' Reaching the end resets the position, so the next pass starts from the first item again;
        ''' the position is shared by every caller of this instance.
        ''' </summary>
        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            If m_iPos + 1 < List.Count Then
                m_iPos += 1
                Return True
            Else
                Reset()
                Return False
            End If

        End Function
        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            m_iPos = -1
        End Sub
#Region " Framework Use Only "
        ''' <summary>
        ''' Friend, so instances are only created inside this assembly, as the control does for its
        ''' SortColumns.
        ''' </summary>
        Friend Sub New()
            'prevent this class from being created publically
        End Sub
#End Region
    End Class

    Public Sub New()
        ' InternalControl is assigned after InitializeComponent, which is what creates ucCombo.
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'links the internal control value property to our value property
        InternalControl = ucCombo
        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub BoundControl_HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleCreated
        ' In the designer, runs the layout once the handle exists, so the label and column widths
        ' show correctly.
        If Me.DesignMode Then
            BoundDataComboBox_Layout(Nothing, Nothing)
        End If
    End Sub


    Private Sub BoundDataComboBox_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        ' Every layout pass repositions the label and re-measures the column widths, so the widths
        ' follow resizing.
        LayoutLabelControls(1, Me, ShowLabel, Label, InternalControl, lblNoAccess)
        GetMaxColumnWidths()
    End Sub
    Protected Overrides Sub DoFormComponentConfig(ByVal FormTemplateContext As ZalleviaFormTemplateContext)
        Dim props As Zallevia.Framework.Application.ZalleviaProperties
        props = FormTemplateContext.Properties
        ' Only properties that are still empty are filled, so values set in the designer win.
        ' DisplaySQL is applied last because its setter may load at once and needs the display and
        ' value fields.
        If Not props.GetProperty("DisplayField") Is Nothing AndAlso DisplayField.Length = 0 Then
            DisplayField = CType(props.GetProperty("DisplayField"), String)
        End If
        If Not props.GetProperty("ValueField") Is Nothing AndAlso ValueMember.Length = 0 Then
            ValueMember = CType(props.GetProperty("ValueField"), String)
        End If
        If Not props.GetProperty("DisplaySQL") Is Nothing AndAlso DisplaySQL.Length = 0 Then
            DisplaySQL = CType(props.GetProperty("DisplaySQL"), String)
        End If

        props = Nothing
        MyBase.DoFormComponentConfig(FormTemplateContext)

    End Sub
    Private Sub BoundDataComboBox_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ucCombo.ValueChanged
        ' Both change handlers push the computed Value into the base value, so selections and
        ' typed text both reach it.
        MyBase.Value = Value
    End Sub
    Private Sub ucCombo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ucCombo.TextChanged
        MyBase.Value = Value

    End Sub

    Private Sub ZalleviaDataComboBox_PostConfig() Handles MyBase.PostConfig
        ' Loads once configuration ends if the DisplaySQL setter deferred it; Me.Value here is
        ' still m_oValue.
        If Not m_bLoaded Then LoadDropDown(Me.Value)

    End Sub
    ''' <summary>
    ''' A column name plus a sort direction, which defaults to ascending.
    ''' </summary>
    Public NotInheritable Class SortColumn
        Private m_sColumnName As String
        Private m_eSortColumnDirection As SortColumnDirection = SortColumnDirection.Ascending

        <Browsable(True), Category("Zallevia"), DefaultValue("")> _
            Public Property Name() As String
            Get
                Return m_sColumnName
            End Get
            Set(ByVal value As String)
                m_sColumnName = value
            End Set
        End Property
        <Browsable(True), Category("Zallevia")> _
            Public Property SortColumnOrder() As SortColumnDirection
            Get
                Return m_eSortColumnDirection
            End Get
            Set(ByVal value As SortColumnDirection)
                m_eSortColumnDirection = value
            End Set
        End Property
        Public Sub New()

        End Sub
        Public Sub New(ByVal ColumnName As String)
            Me.New(ColumnName, SortColumnDirection.Ascending)

        End Sub
        Public Sub New(ByVal ColumnName As String, ByVal SortColumnDirection As SortColumnDirection)
            m_sColumnName = ColumnName
            m_eSortColumnDirection = SortColumnDirection

        End Sub
    End Class
    <Browsable(False), Category("Zallevia")> _
     Public Property Behaviors() As DataComboBehaviors
        Get
            Return m_eBehaviors
        End Get
        Set(ByVal Value As DataComboBehaviors)
            ' Setting the flags directly does not change DropDownStyle; only the AllowInput setter
            ' does that.
            m_eBehaviors = Value
        End Set
    End Property

    <Category("Zallevia"), Browsable(True)> _
    Public Property CaseSensitive() As Boolean
        Get
            ' The And yields the bit's value, and any nonzero result counts as True.
            If (Behaviors And DataComboBehaviors.CaseSensitive) Then
                Return True
            Else
                Return False
            End If

        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Behaviors = (Behaviors Or DataComboBehaviors.CaseSensitive)
            ElseIf CaseSensitive Then
                ' The bit is subtracted only when it is set, so clearing an unset flag leaves the
                ' others alone; 3 minus CaseSensitive gives 2.
                Behaviors = (Behaviors - DataComboBehaviors.CaseSensitive)
            End If
        End Set
    End Property
    <Category("Zallevia"), Browsable(True)> _
 Public Property DropDownStyle() As Infragistics.Win.UltraWinGrid.UltraComboStyle
        Get

            Return ucCombo.DropDownStyle
        End Get

        Set(ByVal Value As Infragistics.Win.UltraWinGrid.UltraComboStyle)

            ' Passed straight to the combo without updating the AllowInput bit.
            ucCombo.DropDownStyle = Value

        End Set
    End Property
    <Category("Zallevia"), Browsable(True)> _
   Public Property AllowBlank() As Boolean
        Get
            If (Behaviors And DataComboBehaviors.AllowBlank) Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Behaviors = (Behaviors Or DataComboBehaviors.AllowBlank)
            ElseIf AllowBlank Then
                Behaviors = (Behaviors - DataComboBehaviors.AllowBlank)
            End If
        End Set
    End Property
    <Category("Zallevia"), Browsable(True)> _
  Public Property AllowInput() As Boolean
        Get
            If (Behaviors And DataComboBehaviors.AllowInput) Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            ' Besides the flag, this switches the style: input allowed means DropDown, otherwise
            ' DropDownList.
            If Value Then
                Behaviors = (Behaviors Or DataComboBehaviors.AllowInput)
                ucCombo.DropDownStyle = Infragistics.Win.UltraWinGrid.UltraComboStyle.DropDown
            Else
                ucCombo.DropDownStyle = Infragistics.Win.UltraWinGrid.UltraComboStyle.DropDownList
                If AllowInput Then
                    Behaviors = (Behaviors - DataComboBehaviors.AllowInput)
                End If

            End If

        End Set
    End Property
    <Category("Zallevia"), Browsable(True)> _
    Public ReadOnly Property SortColumns() As SortColumnCollection
        Get
            Return m_oSortColumns
        End Get
    End Property

    <Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", GetType(System.Drawing.Design.UITypeEditor)), _
  Category("Zallevia"), DefaultValue(""), Browsable(True)> _
    Public Property DisplayField() As String
        Get
            Return m_sDisplayField
        End Get
        Set(ByVal Value As String)


            ' Strips the prefix the same way as ValueMember, keeping the combo's DisplayMember and
            ' the stored field name in step.
            If InStr(Value, ".") Then
                'The lookup may be the linked entity, if comes from zallevia_bound_control,
                'so set the Field property from using DataField property
                m_sDisplayField = Mid(Value, InStr(Value, ".") + 1)
                ucCombo.DisplayMember = Mid(Value, InStr(Value, ".") + 1)


            Else
                ucCombo.DisplayMember = Value
                m_sDisplayField = Value
            End If


        End Set
    End Property

    <Browsable(True), Category("Zallevia")> _
  Public Property ComboAutoSize() As Boolean
        Get
            Return ucCombo.AutoSize
        End Get
        Set(ByVal Value As Boolean)
            ucCombo.AutoSize = Value
        End Set
    End Property

End Class
