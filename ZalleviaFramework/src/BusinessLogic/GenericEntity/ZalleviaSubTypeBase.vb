Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices

Namespace BusinessLogic.GenericEntity

    ''' <summary>How FindPosition compares a field's text with the value looked for.</summary>
    Public Enum ZalleviaCompare
        ''' <summary>
        ''' FindPosition matches any value other than EqualTo and StartsWith as Contains.
        ''' ShowFindGUI converts between this enum and its match list by index, so the order
        ''' Contains, EqualTo, StartsWith must stay in step with the items "contains", "is equal to"
        ''' and "starts with".
        ''' </summary>
        Contains
        EqualTo
        StartsWith
    End Enum

    Public Enum ZalleviaMoveObjectOptions
        ''' <summary>Just move the record (its sequence follows its new place).</summary>
        None
    End Enum

    Public Enum ZalleviaSortDirection
        Ascending
        Descending
    End Enum

    ''' <summary>
    ''' The records of one sub-type of a GE (e.g. a contact's phones), in their order: the sequence field, when the
    ''' sub-type has one, is kept as 1, 2, 3… Records removed are deleted when the parent record is saved.
    ''' </summary>
    Public Class ZalleviaSubTypeBase
        Implements IEnumerable(Of ZalleviaGenericEntityBase)

#Region "Private Variables"
        ''' <summary>
        ''' The parent record: it supplies App to new records, the user credentials for the find
        ''' dialog, and the values that Load matches on.
        ''' </summary>
        Private ReadOnly m_ParentGE As ZalleviaGenericEntityBase
        ''' <summary>
        ''' Metadata for the sub-type. It gives the name, the sequence field, the field list and the
        ''' display name used by the dialog and the change lines.
        ''' </summary>
        Private ReadOnly m_Info As EntityInfo
        ''' <summary>
        ''' Holds the records in display order, so a record's index here is its position. Sort and
        ''' Restore replace this list with a new instance rather than changing it in place.
        ''' </summary>
        Private m_Records As New List(Of ZalleviaGenericEntityBase)
        ''' <summary>
        ''' Records taken out of the list that already exist in the store (RecordID &gt; 0). They
        ''' stay here until Save deletes them, or until Reset or ClearDirtyFlags discards them.
        ''' </summary>
        Private m_Removed As New List(Of ZalleviaGenericEntityBase)
#End Region

#Region "Constructor"
        ''' <summary>
        ''' Both lists start empty; Load fills them from the store.
        ''' </summary>
        Friend Sub New(ByVal ParentGE As ZalleviaGenericEntityBase, ByVal Info As EntityInfo)
            m_ParentGE = ParentGE
            m_Info = Info
        End Sub
#End Region

#Region "Properties"
        Public ReadOnly Property ParentGE() As ZalleviaGenericEntityBase
            Get
                Return m_ParentGE
            End Get
        End Property

        ''' <summary>The sub-type's entity name.</summary>
        Public ReadOnly Property Name As String
            Get
                Return m_Info.EntityMetaData.Name
            End Get
        End Property

        ''' <summary>The field that orders the records; "" when none.</summary>
        Public ReadOnly Property SequenceField As String
            Get
                Return m_Info.EntityMetaData.SequenceField
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return m_Records.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As ZalleviaGenericEntityBase
            Get
                Return m_Records(Index)
            End Get
        End Property
#End Region

#Region "Public Methods"
        Public Function GetValue(ByVal Index As Integer, ByVal FieldName As String) As Object
            Return m_Records(Index).GetValue(FieldName)
        End Function

        ''' <summary>A new record of the sub-type for this parent; Add puts it in the list.</summary>
        Public Function NewSubTypeRecord() As ZalleviaGenericEntityBase
            ' The record is linked to ParentGE but is not in the list, so it gets no sequence
            ' value until Add renumbers.
            Return New ZalleviaGenericEntityBase(ParentGE.App, m_Info, ParentGE)
        End Function

        Public Sub Add(ByVal Record As ZalleviaGenericEntityBase)
            m_Records.Add(Record)
            ' Renumbering after the append gives the new record the last sequence value; with two
            ' records already present, it gets 3.
            Renumber()
        End Sub

        Public Sub RemoveAt(ByVal Index As Integer)
            ' A record with RecordID <= 0 was never saved, so it is dropped without being queued
            ' for deletion.
            If m_Records(Index).RecordID > 0 Then m_Removed.Add(m_Records(Index))
            m_Records.RemoveAt(Index)
            Renumber()
        End Sub

        Public Sub Clear()
            ' Going from the end means each RemoveAt takes the current last record, so the
            ' remaining indices stay valid. Every saved record is queued in m_Removed.
            For i As Integer = Count - 1 To 0 Step -1
                RemoveAt(i)
            Next
        End Sub

        Public Sub MoveObject(ByVal FromIndex As Integer, ByVal ToIndex As Integer, ByVal Options As ZalleviaMoveObjectOptions)
            Dim rec As ZalleviaGenericEntityBase = m_Records(FromIndex)
            ' The record is removed before it is inserted, so ToIndex is its final index in the
            ' list. For A, B, C, D, MoveObject(0, 2) gives B, C, A, D, and the sequence values
            ' become B=1, C=2, A=3, D=4.
            m_Records.RemoveAt(FromIndex)
            m_Records.Insert(ToIndex, rec)
            Renumber()
        End Sub

        ''' <summary>Orders the records by a field (empty values first when ascending).</summary>
        Public Sub Sort(ByVal FieldName As String, ByVal Direction As ZalleviaSortDirection)
            ' Each record goes in after the ones it does not come before, so records with equal values keep their order.
            Dim sorted As New List(Of ZalleviaGenericEntityBase)
            ' Runs parallel to sorted, so each record's field is read only once and not again at
            ' every comparison.
            Dim values As New List(Of Object)
            For Each rec As ZalleviaGenericEntityBase In m_Records
                Dim value As Object = rec.GetValue(FieldName)
                ' Each record starts at the end of sorted and moves left while the value before it
                ' should come after it.
                Dim pos As Integer = sorted.Count
                Do While pos > 0
                    ' Ascending stops once the previous value is less than or equal to this one.
                    ' Descending stops once it is greater than or equal. For ascending values 3,
                    ' 1, 3′ the steps give [3], then [1, 3], and then 3′ stops beside the equal 3,
                    ' giving [1, 3, 3′].
                    Dim order As Integer = CompareValues(values(pos - 1), value)
                    If Direction = ZalleviaSortDirection.Descending Then
                        If order >= 0 Then Exit Do
                    ElseIf order <= 0 Then
                        Exit Do
                    End If
                    pos -= 1
                Loop
                sorted.Insert(pos, rec)
                values.Insert(pos, value)
            Next
            ' The new list replaces the old one, and Renumber then rewrites the sequence values to
            ' match the new order.
            m_Records = sorted
            Renumber()
        End Sub

        ''' <summary>The first record from StartIndex on whose field matches the value; its index goes to FoundIndex.</summary>
        Public Function FindPosition(ByVal FieldName As String, ByVal Value As String, ByVal Compare As ZalleviaCompare, ByRef FoundIndex As Integer,
                                     ByVal IgnoreCase As Boolean, ByVal StartIndex As Integer) As Boolean
            ' The comparison is culture-aware; IgnoreCase only selects the case-insensitive
            ' variant of that comparison.
            Dim how As StringComparison = If(IgnoreCase, StringComparison.CurrentCultureIgnoreCase, StringComparison.CurrentCulture)
            ' A negative StartIndex is treated as 0. A StartIndex at or past Count returns False
            ' without running the loop.
            For i As Integer = Math.Max(StartIndex, 0) To Count - 1
                ' Convert.ToString turns Nothing and DBNull into "", so empty fields are compared
                ' as empty text.
                Dim text As String = Convert.ToString(GetValue(i, FieldName))
                Dim found As Boolean
                Select Case Compare
                    Case ZalleviaCompare.EqualTo : found = String.Equals(text, Value, how)
                    Case ZalleviaCompare.StartsWith : found = text.StartsWith(Value, how)
                    Case Else : found = text.IndexOf(Value, how) >= 0
                End Select
                ' FoundIndex is written only on a match. To find the next match, call again with
                ' FoundIndex + 1 as StartIndex.
                If found Then
                    FoundIndex = i
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>Asks the user which field to search for what, then finds it from StartIndex on (FindPosition).</summary>
        Public Function ShowFindGUI(ByRef FieldName As String, ByRef FoundIndex As Integer, ByRef Value As String, ByRef Compare As ZalleviaCompare,
                                    ByVal IgnoreCase As Boolean, ByVal StartIndex As Integer) As Boolean
            ' The credentials give the culture used to show field display names in the dialog.
            Dim credentials As UserCredentials = ParentGE.UserCredentials
            Using dlg As New Form With {.Text = "Find - " & m_Info.DisplayName, .FormBorderStyle = FormBorderStyle.FixedDialog, .MinimizeBox = False,
                                        .MaximizeBox = False, .ShowInTaskbar = False, .StartPosition = FormStartPosition.CenterParent, .ClientSize = New Size(330, 130)}
                Dim cboField As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Bounds = New Rectangle(80, 10, 240, 21)}
                Dim cboCompare As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Bounds = New Rectangle(80, 40, 240, 21)}
                Dim txtValue As New TextBox With {.Text = Value, .Bounds = New Rectangle(80, 70, 240, 21)}
                Dim btnFind As New Button With {.Text = "Find", .DialogResult = DialogResult.OK, .Bounds = New Rectangle(164, 100, 75, 23)}
                Dim btnCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Bounds = New Rectangle(245, 100, 75, 23)}
                For Each f As EntityFieldMetaData In m_Info.EntityMetaData.Fields
                    ' Only fields with DefaultInView set are offered. A field whose name matches
                    ' FieldName, ignoring case, is preselected.
                    If Not f.DefaultInView Then Continue For
                    ' The ListItem pairs the display text with the field name, which is read back
                    ' from Data once the dialog closes.
                    Dim i As Integer = cboField.Items.Add(New ListItem(f.DisplayNameWithCulture(credentials.CultureID, credentials), f.Name))
                    If String.Equals(f.Name, FieldName, StringComparison.OrdinalIgnoreCase) Then cboField.SelectedIndex = i
                Next
                ' The first field is chosen when FieldName matched none of the listed fields.
                If cboField.SelectedIndex < 0 AndAlso cboField.Items.Count > 0 Then cboField.SelectedIndex = 0
                cboCompare.Items.AddRange({"contains", "is equal to", "starts with"})
                ' The enum value is used directly as the item index. A Compare value outside 0 to
                ' 2 makes the ComboBox throw.
                cboCompare.SelectedIndex = Compare
                dlg.Controls.AddRange(New Control() {New Label With {.Text = "Field:", .Bounds = New Rectangle(10, 13, 65, 18)}, cboField,
                                       New Label With {.Text = "Match:", .Bounds = New Rectangle(10, 43, 65, 18)}, cboCompare,
                                       New Label With {.Text = "Value:", .Bounds = New Rectangle(10, 73, 65, 18)}, txtValue, btnFind, btnCancel})
                dlg.AcceptButton = btnFind
                dlg.CancelButton = btnCancel
                ' On Cancel, or when no fields were listed, the ByRef arguments keep the values
                ' they came in with.
                If dlg.ShowDialog() <> DialogResult.OK OrElse cboField.SelectedItem Is Nothing Then Return False
                ' The ByRef arguments return the user's choices, so the caller can repeat the
                ' search with FindPosition without showing the dialog again.
                FieldName = CStr(DirectCast(cboField.SelectedItem, ListItem).Data)
                Compare = CType(cboCompare.SelectedIndex, ZalleviaCompare)
                Value = txtValue.Text
            End Using
            ' IgnoreCase and StartIndex come from the caller and are not offered in the dialog.
            Return FindPosition(FieldName, Value, Compare, FoundIndex, IgnoreCase, StartIndex)
        End Function
#End Region

#Region "IEnumerable Methods"
        ''' <summary>
        ''' Enumerates the live list, so adding, removing or moving records during a For Each makes
        ''' the List enumerator throw.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of ZalleviaGenericEntityBase) Implements IEnumerable(Of ZalleviaGenericEntityBase).GetEnumerator
            Return m_Records.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
#End Region

#Region "Private Methods"
        Private Shared Function CompareValues(ByVal a As Object, ByVal b As Object) As Integer
            ' Nothing sorts before any value, and two Nothings are equal; for a = Nothing and b =
            ' 5 the result is 0 − 1 = −1.
            If a Is Nothing OrElse b Is Nothing Then Return If(a Is Nothing, 0, 1) - If(b Is Nothing, 0, 1)
            ' Values of the same comparable type use their own ordering. For example, the Integers
            ' 9 and 10 compare as −1, whereas as text "9" would come after "10".
            If a.GetType() Is b.GetType() AndAlso TypeOf a Is IComparable Then Return DirectCast(a, IComparable).CompareTo(b)
            ' Mixed or non-comparable types are compared as culture-aware text, ignoring case.
            ' Since DBNull converts to "", empty values sort first when ascending.
            Return String.Compare(Convert.ToString(a), Convert.ToString(b), StringComparison.CurrentCultureIgnoreCase)
        End Function
#End Region

#Region "With the parent record"

        ''' <summary>The records in the list and those removed from it but not yet deleted.</summary>
        Friend ReadOnly Property AllRecords As IEnumerable(Of ZalleviaGenericEntityBase)
            Get
                ' Returns a new list, so callers cannot change either internal list through it;
                ' removed records follow the current ones.
                Dim all As New List(Of ZalleviaGenericEntityBase)(m_Records)
                all.AddRange(m_Removed)
                Return all
            End Get
        End Property

        ''' <summary>True when records were added, removed or changed.</summary>
        Friend ReadOnly Property IsDirty As Boolean
            Get
                If m_Removed.Count > 0 Then Return True
                For Each rec As ZalleviaGenericEntityBase In m_Records
                    ' A RecordID of 0 or less marks a record never saved, which still needs an
                    ' insert.
                    If rec.RecordID <= 0 OrElse rec.IsDirty Then Return True
                Next
                Return False
            End Get
        End Property

        Private Sub Renumber()
            ' A sub-type without a sequence field keeps whatever order it has and has nothing to
            ' write.
            If SequenceField = "" Then Return
            For i As Integer = 0 To m_Records.Count - 1
                ' Sequence values are 1-based and contiguous, overwriting whatever values the
                ' records held before.
                m_Records(i).SetValue(SequenceField, i + 1)
            Next
        End Sub

        ''' <summary>
        ''' Discards both lists without deleting anything from the store.
        ''' </summary>
        Friend Sub Reset()
            m_Records.Clear()
            m_Removed.Clear()
        End Sub

        Friend Sub ClearDirtyFlags()
            ' Pending removals are forgotten here, not deleted; after this, Save will not delete
            ' them.
            m_Removed.Clear()
            For Each rec As ZalleviaGenericEntityBase In m_Records
                rec.ClearDirtyFlags()
            Next
        End Sub

        Friend Function Capture() As Object()
            ' Both lists are copied, but the records themselves are shared. Restore therefore
            ' brings back membership and order, but not field edits made to a record since
            ' Capture.
            Return {New List(Of ZalleviaGenericEntityBase)(m_Records), New List(Of ZalleviaGenericEntityBase)(m_Removed)}
        End Function

        Friend Sub Restore(ByVal State As Object())
            ' State must be an array from Capture: element 0 holds the records and element 1 the
            ' removed records. The lists are copied again so the same state can be restored more
            ' than once.
            m_Records = New List(Of ZalleviaGenericEntityBase)(DirectCast(State(0), List(Of ZalleviaGenericEntityBase)))
            m_Removed = New List(Of ZalleviaGenericEntityBase)(DirectCast(State(1), List(Of ZalleviaGenericEntityBase)))
        End Sub

        ''' <summary>
        ''' Writes lines for removed records first, then for added ones, then each saved record's
        ''' own field changes. With Prefix "" and DisplayName "Phones", removing "Home" gives
        ''' "Phones removed: Home".
        ''' </summary>
        Friend Sub AddChanges(ByVal Lines As List(Of String), ByVal Prefix As String)
            Dim title As String = Prefix & m_Info.DisplayName
            For Each rec As ZalleviaGenericEntityBase In m_Removed
                Lines.Add(String.Format("{0} removed: {1}", title, rec.RecordName))
            Next
            For Each rec As ZalleviaGenericEntityBase In m_Records
                If rec.RecordID <= 0 Then
                    Lines.Add(String.Format("{0} added: {1}", title, rec.RecordName))
                Else
                    rec.AddChanges(Lines, String.Format("{0} {1}: ", title, rec.RecordName))
                End If
            Next
        End Sub

        ''' <summary>Reads the records whose parent-linked fields hold the parent's values, in sequence.</summary>
        Friend Sub Load(ByVal da As DataAction)
            ' Reset clears the current list and any pending removals, so a reload drops unsaved
            ' edits to this sub-type.
            Reset()
            Dim md As EntityLevelMetaData = m_Info.EntityMetaData
            Dim links As New List(Of EntityFieldMetaData)
            For Each f As EntityFieldMetaData In md.Fields
                ' A link field holds a copy of the parent field named in its ParentLinkedValue.
                If f.ParentLinkedValue <> "" Then links.Add(f)
            Next
            ' With no link fields, or an unsaved parent, the list is left empty.
            If links.Count = 0 OrElse ParentGE.RecordID <= 0 Then Return
            Dim args As New List(Of Object)
            Dim conditions As New List(Of String)
            For i As Integer = 0 To links.Count - 1
                ' The arguments alternate name and value. Two links give "[A] = @p0 AND [B] = @p1"
                ' with {"@p0", v0, "@p1", v1}, so parent values go in as parameters, not as SQL
                ' text.
                args.Add("@p" & i) : args.Add(ParentGE.GetValue(links(i).ParentLinkedValue))
                conditions.Add("[" & links(i).Name & "] = @p" & i)
            Next
            Dim dt As DataTable = ZalleviaGenericEntityBase.Query(da, "SELECT * FROM " & ZalleviaGenericEntityBase.Source(md) & " WHERE " &
                                                                   String.Join(" AND ", conditions.ToArray()), args.ToArray())
            ' An empty filter keeps every row. The rows are ordered by the sequence field when
            ' there is one; otherwise they come in query order.
            For Each row As DataRow In dt.Select("", If(SequenceField = "", "", "[" & SequenceField & "]"))
                Dim rec As ZalleviaGenericEntityBase = NewSubTypeRecord()
                rec.LoadRow(da, row)
                ' Records are added without Renumber, so the stored sequence values stay as read,
                ' gaps included, until an edit renumbers them.
                m_Records.Add(rec)
            Next
        End Sub

        ''' <summary>Deletes the removed records and saves the new and changed ones.</summary>
        Friend Sub Save(ByVal da As DataAction, ByVal Messages As List(Of String()))
            ' Deletes run before any saves, and the list is cleared only after every DeleteRecord
            ' call has returned.
            For Each rec As ZalleviaGenericEntityBase In m_Removed
                rec.DeleteRecord(da, Messages)
            Next
            m_Removed.Clear()
            For Each rec As ZalleviaGenericEntityBase In m_Records
                ' Only new or changed records are written; unchanged saved records are skipped.
                If rec.RecordID <= 0 OrElse rec.IsDirty Then rec.SaveRecord(da, Messages)
            Next
        End Sub

#End Region

    End Class

    ''' <summary>The sub-types of a GE; Item(name) is Nothing for an unknown sub-type.</summary>
    Public Class ZalleviaSubTypes
        Inherits List(Of ZalleviaSubTypeBase)

#Region "Properties"
        ''' <summary>
        ''' Searches the sub-types in list order and returns the first whose name matches, ignoring
        ''' case, using an ordinal comparison.
        ''' </summary>
        Default Public Overloads ReadOnly Property Item(ByVal SubTypeName As String) As ZalleviaSubTypeBase
            Get
                For Each st As ZalleviaSubTypeBase In Me
                    If String.Equals(st.Name, SubTypeName, StringComparison.OrdinalIgnoreCase) Then Return st
                Next
                Return Nothing
            End Get
        End Property
#End Region

    End Class

End Namespace
