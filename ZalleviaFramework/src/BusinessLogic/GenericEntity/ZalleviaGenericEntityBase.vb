Imports System.Globalization
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement

Namespace BusinessLogic.GenericEntity

    ''' <summary>
    ''' One record of an entity (a "GE"): its fields as the entity's metadata describes them, its sub-type records and the
    ''' records its link fields lead to. Changes stay in memory, can be undone through nested transactions and are written
    ''' by Save, with the sub-type and linked records, in one database transaction. Each record written is then recorded
    ''' in RecordHistory and announced on the global message coordinator: "ENTITY|&lt;NAME&gt;", "ADD|&lt;id&gt;|&lt;name&gt;".
    ''' </summary>
    Public Class ZalleviaGenericEntityBase

#Region "Enums"
        ''' <summary>The fields that SaveAsPendingChange writes.</summary>
        Public Enum PendingChangeUpdateType
            ''' <summary>Every field of the record.</summary>
            All
        End Enum
#End Region

#Region "Events"
        ''' <summary>Raised with a message for the user, e.g. when a save fails.</summary>
        Public Event Warning(ByVal sender As ZalleviaGenericEntityBase, ByVal e As WarningEventArgs)
#End Region

#Region "Private Variables"
        ''' <summary>The key column of every entity table.</summary>
        Private Const KeyField As String = "ID"

        Friend ReadOnly App As Application.ZalleviaApplication
        Private ReadOnly m_Info As EntityInfo
        Private ReadOnly m_Transactions As New Stack(Of State)
        Private ReadOnly m_Fields As New ZalleviaDataFieldsBase
        Private ReadOnly m_SubTypes As New ZalleviaSubTypes
        Private ReadOnly m_ParentGE As ZalleviaGenericEntityBase
        Private m_LastError As String
        Private m_LastUserError As String
        ''' <summary>The arguments of the pending change that SaveAsPendingChange is writing, for its WritePendingChange method.</summary>
        Private m_PendingChangeTypeID As Long
        Private m_ScheduledDate As Date
        Private m_Comment As String
        Private m_UpdateType As PendingChangeUpdateType
        Private m_PendingChangeID As Long
#End Region

#Region "Constructor"
        Friend Sub New(ByVal App As Application.ZalleviaApplication, ByVal Info As EntityInfo, ByVal ParentGE As ZalleviaGenericEntityBase)
            Me.App = App
            m_Info = Info
            m_ParentGE = ParentGE
            Dim secured As Boolean = Info.EntityMetaData.FieldLevelSecurity
            For Each md As EntityFieldMetaData In Info.EntityMetaData.Fields
                Fields.Add(New ZalleviaDataFieldBase(Me, md, If(secured, Info.GetFieldPermissions()(md.Name), Nothing)))
            Next
            For Each md As EntityLevelMetaData In Info.EntityMetaData.SubTypes
                SubTypes.Add(New ZalleviaSubTypeBase(Me, App.Entity(md.ID)))
            Next
            NewRecord()
        End Sub
#End Region

#Region "Properties"

        Public ReadOnly Property Fields() As ZalleviaDataFieldsBase
            Get
                Return m_Fields
            End Get
        End Property

        ''' <summary>The sub-type record lists by sub-type entity name; Item is Nothing for an unknown name.</summary>
        Public ReadOnly Property SubTypes() As ZalleviaSubTypes
            Get
                Return m_SubTypes
            End Get
        End Property

        ''' <summary>The record whose sub-type records this one belongs to; Nothing for a top-level record.</summary>
        Public ReadOnly Property ParentGE() As ZalleviaGenericEntityBase
            Get
                Return m_ParentGE
            End Get
        End Property

        ''' <summary>The technical reason of the last failure.</summary>
        Public Property LastError() As String
            Get
                Return m_LastError
            End Get
            Set(ByVal Value As String)
                m_LastError = Value
            End Set
        End Property

        ''' <summary>The last failure, told for the user.</summary>
        Public Property LastUserError() As String
            Get
                Return m_LastUserError
            End Get
            Set(ByVal Value As String)
                m_LastUserError = Value
            End Set
        End Property

        Friend ReadOnly Property Meta As EntityLevelMetaData
            Get
                Return m_Info.EntityMetaData
            End Get
        End Property

        Public ReadOnly Property UserCredentials As UserCredentials
            Get
                Return App.UserCredentials
            End Get
        End Property

        Public ReadOnly Property EntityID As Long
            Get
                Return Meta.ID
            End Get
        End Property

        Public ReadOnly Property EntityName As String
            Get
                Return Meta.Name
            End Get
        End Property

        Public ReadOnly Property EntityDisplayName As String
            Get
                Return Meta.DisplayName
            End Get
        End Property

        Public ReadOnly Property EntityDisplayNameWCulture As String
            Get
                Return If(CultureUtility.GetCultureLocal(Meta.DisplayName, UserCredentials.CultureID, UserCredentials), Meta.DisplayName)
            End Get
        End Property

        ''' <summary>The record's ID; -1 until a new record is saved.</summary>
        Public ReadOnly Property RecordID As Long
            Get
                Dim id As Object = GetValue(KeyField)
                Return If(IsNumeric(id) AndAlso CLng(id) > 0, CLng(id), -1)
            End Get
        End Property

        ''' <summary>The value of the entity's name field.</summary>
        Public ReadOnly Property RecordName As String
            Get
                Return If(Meta.NameField = "", "", Convert.ToString(GetValue(Meta.NameField)))
            End Get
        End Property

        ''' <summary>0 for a top-level record, 1 for its sub-type records, and so on.</summary>
        Public ReadOnly Property SubTypeLevel As Integer
            Get
                Return If(ParentGE Is Nothing, 0, ParentGE.SubTypeLevel + 1)
            End Get
        End Property

        Public ReadOnly Property PrimaryKey As FieldAndParamName
            Get
                Return New FieldAndParamName(KeyField, "@" & KeyField)
            End Get
        End Property

        ''' <summary>How many transactions (BeginTransaction) are open on the record.</summary>
        Public ReadOnly Property CurrentTransactionCount As Integer
            Get
                Return m_Transactions.Count
            End Get
        End Property

        ''' <summary>True when the record, one of its sub-type records or a linked record it edits has unsaved changes.</summary>
        Public ReadOnly Property IsDirty As Boolean
            Get
                For Each f As ZalleviaDataFieldBase In SavedFields
                    If f.IsDirty Then Return True
                Next
                For Each st As ZalleviaSubTypeBase In SubTypes
                    If st.IsDirty Then Return True
                Next
                For Each f As ZalleviaDataFieldBase In Fields
                    If f.EmbeddedObjectExists AndAlso f.EmbeddedObject.IsDirty Then Return True
                Next
                Return False
            End Get
        End Property

        ''' <summary>The fields that are columns of the entity's table, the key excepted.</summary>
        Private ReadOnly Property SavedFields As IEnumerable(Of ZalleviaDataFieldBase)
            Get
                Dim saved As New List(Of ZalleviaDataFieldBase)
                For Each f As ZalleviaDataFieldBase In Fields
                    If f.InTable AndAlso Not String.Equals(f.Name, KeyField, StringComparison.OrdinalIgnoreCase) Then saved.Add(f)
                Next
                Return saved
            End Get
        End Property

#End Region

#Region "Values"

        ''' <summary>The field, or Nothing when the entity has no such field.</summary>
        Public Function GetField(ByVal FieldName As String) As ZalleviaDataFieldBase
            Return Fields(FieldName)
        End Function

        Public Function GetValue(ByVal FieldName As String) As Object
            Return ExistingField(FieldName).Value
        End Function

        Public Sub SetValue(ByVal FieldName As String, ByVal Value As Object)
            ExistingField(FieldName).Value = Value
        End Sub

        ''' <summary>Sets the field's value, adding a field (that is not saved) when the entity has none by that name.</summary>
        Public Sub SetAddValue(ByVal FieldName As String, ByVal Value As Object)
            If Fields(FieldName) Is Nothing Then Fields.Add(New ZalleviaDataFieldBase(Me, FieldName))
            SetValue(FieldName, Value)
        End Sub

        Private Function ExistingField(ByVal FieldName As String) As ZalleviaDataFieldBase
            Dim f As ZalleviaDataFieldBase = Fields(FieldName)
            If f Is Nothing Then Throw New ZalleviaGenericEntityException(String.Format("The field [{0}] does not exist in the [{1}] entity.", FieldName, EntityName))
            Return f
        End Function

        ''' <summary>Makes the record a blank new one: default values, no sub-type records.</summary>
        Public Sub NewRecord()
            For Each f As ZalleviaDataFieldBase In Fields
                f.Reset(If(ParentGE IsNot Nothing AndAlso f.ParentLinkedValue <> "", ParentGE.GetValue(f.ParentLinkedValue), f.DefaultValue))
            Next
            For Each st As ZalleviaSubTypeBase In SubTypes
                st.Reset()
            Next
        End Sub

        ''' <summary>Copies the values and sub-type records of another record of the entity; the records it edits through link fields are copied too.</summary>
        Public Sub Clone(ByVal Source As ZalleviaGenericEntityBase)
            For Each f As ZalleviaDataFieldBase In Source.Fields
                Dim target As ZalleviaDataFieldBase = Fields(f.Name)
                If target Is Nothing OrElse f.Name.Equals(KeyField, StringComparison.OrdinalIgnoreCase) OrElse f.ParentLinkedValue <> "" Then Continue For
                If f.LinkType <> FieldLinkType.NoLink AndAlso (f.EmbeddedObjectExists OrElse Convert.ToInt64(f.Value) > 0) Then
                    target.Value = Nothing
                    target.EmbeddedObject.Clone(f.EmbeddedObject)
                Else
                    target.Value = f.Value
                End If
            Next
            For Each st As ZalleviaSubTypeBase In Source.SubTypes
                Dim mine As ZalleviaSubTypeBase = SubTypes(st.Name)
                mine.Clear()
                For Each rec As ZalleviaGenericEntityBase In st
                    Dim copy As ZalleviaGenericEntityBase = mine.NewSubTypeRecord()
                    copy.Clone(rec)
                    mine.Add(copy)
                Next
            Next
        End Sub

        ''' <summary>Takes the present values as the saved ones.</summary>
        Public Sub ClearDirtyFlags()
            For Each f As ZalleviaDataFieldBase In Fields
                f.Reset(f.Value, False)
                If f.EmbeddedObjectExists Then f.EmbeddedObject.ClearDirtyFlags()
            Next
            For Each st As ZalleviaSubTypeBase In SubTypes
                st.ClearDirtyFlags()
            Next
        End Sub

        ''' <summary>The unsaved changes, one per line ("Name: 'Ann' -> 'Anna'"), or Nothing when there are none.</summary>
        Public Function RecordChangeString() As String
            Dim lines As New List(Of String)
            AddChanges(lines, "")
            Return If(lines.Count = 0, Nothing, String.Join(ControlChars.NewLine, lines))
        End Function

        Friend Sub AddChanges(ByVal Lines As List(Of String), ByVal Prefix As String)
            For Each f As ZalleviaDataFieldBase In SavedFields
                If Not f.IsDirty Then Continue For
                Lines.Add(String.Format("{0}{1}: '{2}' -> '{3}'", Prefix, f.DisplayNameWCulture, f.Original, f.Value))
            Next
            For Each f As ZalleviaDataFieldBase In Fields
                If Not f.EmbeddedObjectExists Then Continue For
                f.EmbeddedObject.AddChanges(Lines, Prefix & f.DisplayNameWCulture & " ")
            Next
            For Each st As ZalleviaSubTypeBase In SubTypes
                st.AddChanges(Lines, Prefix)
            Next
        End Sub

#End Region

#Region "Validation and transactions"

        ''' <summary>False, with LastUserError and LastError telling which, when required fields of the record or its sub-type records are empty.</summary>
        Public Function Validate() As Boolean
            Dim missing As New List(Of String)
            AddMissing(missing, "")
            If missing.Count = 0 Then Return True
            LastUserError = "Please fill in: " & String.Join(", ", missing) & "."
            LastError = LastUserError
            Return False
        End Function

        Private Sub AddMissing(ByVal Missing As List(Of String), ByVal Prefix As String)
            For Each f As ZalleviaDataFieldBase In SavedFields
                If f.IsRequired AndAlso f.ParentLinkedValue = "" AndAlso Convert.ToString(f.Value).Trim() = "" Then Missing.Add(Prefix & f.DisplayNameWCulture)
            Next
            For Each st As ZalleviaSubTypeBase In SubTypes
                For Each rec As ZalleviaGenericEntityBase In st
                    rec.AddMissing(Missing, (rec.EntityDisplayNameWCulture & " " & rec.RecordName).Trim() & ": ")
                Next
            Next
        End Sub

        ''' <summary>Starts a transaction on the in-memory record; transactions nest.</summary>
        Public Sub BeginTransaction()
            m_Transactions.Push(Capture())
        End Sub

        ''' <summary>Keeps the changes made since the last BeginTransaction.</summary>
        Public Sub CommitTransaction()
            If m_Transactions.Count > 0 Then m_Transactions.Pop()
        End Sub

        ''' <summary>Undoes the changes made since the last BeginTransaction.</summary>
        Public Sub RollbackTransaction()
            If m_Transactions.Count > 0 Then Restore(m_Transactions.Pop())
        End Sub

        ''' <summary>The in-memory state of a record, with that of its sub-type and linked records.</summary>
        Private Class State
            Public Fields As New List(Of Object())
            Public SubTypes As New List(Of Object())
            Public Children As New Dictionary(Of ZalleviaGenericEntityBase, State)
        End Class

        Private Function Capture() As State
            Dim s As New State
            For Each f As ZalleviaDataFieldBase In Fields
                s.Fields.Add(f.Capture())
                If f.EmbeddedObjectExists Then s.Children(f.EmbeddedObject) = f.EmbeddedObject.Capture()
            Next
            For Each st As ZalleviaSubTypeBase In SubTypes
                s.SubTypes.Add(st.Capture())
                For Each rec As ZalleviaGenericEntityBase In st.AllRecords
                    s.Children(rec) = rec.Capture()
                Next
            Next
            Return s
        End Function

        Private Sub Restore(ByVal s As State)
            Fields.RemoveRange(s.Fields.Count, Fields.Count - s.Fields.Count)
            For i As Integer = 0 To Fields.Count - 1
                Fields(i).Restore(s.Fields(i))
            Next
            For i As Integer = 0 To SubTypes.Count - 1
                SubTypes(i).Restore(s.SubTypes(i))
            Next
            For Each child As KeyValuePair(Of ZalleviaGenericEntityBase, State) In s.Children
                child.Key.Restore(child.Value)
            Next
        End Sub

#End Region

#Region "Database"

        ''' <summary>Loads the record with that ID; False when there is none.</summary>
        Friend Function Load(ByVal ID As Long) As Boolean
            Dim da As New DataAction(UserCredentials)
            Dim dt As DataTable = Query(da, "SELECT * FROM " & Source(Meta) & " WHERE " & KeyField & " = @ID", "@ID", ID)
            If dt.Rows.Count = 0 Then Return False
            LoadRow(da, dt.Rows(0))
            Return True
        End Function

        Friend Sub LoadRow(ByVal da As DataAction, ByVal Row As DataRow)
            For Each f As ZalleviaDataFieldBase In Fields
                f.Reset(If(Row.Table.Columns.Contains(f.Name), Row(f.Name), Nothing))
            Next
            LoadJoinedFields(da, Row)
            For Each st As ZalleviaSubTypeBase In SubTypes
                st.Load(da)
            Next
        End Sub

        ''' <summary>Reads the joined fields that the row does not hold (all when Row is Nothing) from the records their keys link to.</summary>
        Private Sub LoadJoinedFields(ByVal da As DataAction, ByVal Row As DataRow)
            For Each f As ZalleviaDataFieldBase In Fields
                If Not String.Equals(f.VirtualFieldType, "Joined", StringComparison.OrdinalIgnoreCase) OrElse (Row IsNot Nothing AndAlso Row.Table.Columns.Contains(f.Name)) Then Continue For
                Dim key As ZalleviaDataFieldBase = Fields(f.JoinForeignKey)
                Dim joined As EntityInfo = App.Entity(f.JoinedEntity)
                If key Is Nothing OrElse joined Is Nothing Then Continue For
                Dim value As Object = Nothing
                If Convert.ToInt64(key.Value) > 0 Then
                    Dim dt As DataTable = Query(da, "SELECT [" & f.JoinedField & "] FROM " & Source(joined.EntityMetaData) & " WHERE " & KeyField & " = @ID", "@ID", key.Value)
                    If dt.Rows.Count > 0 Then value = dt.Rows(0)(0)
                End If
                f.Reset(value)
            Next
        End Sub

        ''' <summary>Writes the record with its sub-type records and the linked records it edits; a new record gets its ID.</summary>
        Public Function Save(ByVal Validate As Boolean) As Boolean
            For Each f As ZalleviaDataFieldBase In Fields
                f.RequestLatestValue()
            Next
            If Validate AndAlso Not Me.Validate() Then
                OnWarning(LastUserError)
                Return False
            End If
            Return Write(AddressOf SaveRecord, "saved")
        End Function

        Friend Sub SaveRecord(ByVal da As DataAction, ByVal Messages As List(Of String()))
            Dim changes As String = RecordChangeString()
            Dim isNew As Boolean = RecordID <= 0
            For Each f As ZalleviaDataFieldBase In Fields
                If f.EmbeddedObjectExists AndAlso f.EmbeddedObject.IsDirty Then
                    f.EmbeddedObject.SaveRecord(da, Messages)
                    f.Value = f.EmbeddedObject.RecordID
                ElseIf ParentGE IsNot Nothing AndAlso f.ParentLinkedValue <> "" Then
                    f.Value = ParentGE.GetValue(f.ParentLinkedValue)
                End If
            Next
            ' A new record names its creator by the user's login and leaves empty columns to the table's defaults.
            If isNew AndAlso Fields("WhoCreated") IsNot Nothing AndAlso Convert.ToString(GetValue("WhoCreated")) = "" Then SetValue("WhoCreated", UserCredentials.SQLLogin)
            Dim columns As New List(Of ZalleviaDataFieldBase)
            For Each f As ZalleviaDataFieldBase In SavedFields
                If (isNew AndAlso Convert.ToString(f.Value) <> "") OrElse (Not isNew AndAlso f.IsDirty) Then columns.Add(f)
            Next
            Dim args As New List(Of Object)
            For i As Integer = 0 To columns.Count - 1
                args.Add("@p" & i) : args.Add(columns(i).Value)
            Next
            If isNew Then
                Dim names As New List(Of String)
                Dim params As New List(Of String)
                For i As Integer = 0 To columns.Count - 1
                    names.Add("[" & columns(i).Name & "]")
                    params.Add("@p" & i)
                Next
                Dim sql As String = "INSERT INTO " & Target(Meta) & " (" & String.Join(", ", names.ToArray()) & ") VALUES (" &
                    String.Join(", ", params.ToArray()) & "); SELECT SCOPE_IDENTITY()"
                Fields(KeyField).Value = Query(da, sql, args.ToArray()).Rows(0)(0)
            ElseIf columns.Count > 0 Then
                args.Add("@ID") : args.Add(RecordID)
                Dim sets As New List(Of String)
                For i As Integer = 0 To columns.Count - 1
                    sets.Add("[" & columns(i).Name & "] = @p" & i)
                Next
                Query(da, "UPDATE " & Target(Meta) & " SET " & String.Join(", ", sets.ToArray()) & " WHERE " & KeyField & " = @ID", args.ToArray())
            End If
            For Each f As ZalleviaDataFieldBase In Fields
                f.Reset(f.Value, False)
            Next
            For Each st As ZalleviaSubTypeBase In SubTypes
                st.Save(da, Messages)
            Next
            LoadJoinedFields(da, Nothing)
            If isNew OrElse changes IsNot Nothing Then Recorded(da, Messages, If(isNew, "ADD", "UPDATE"), changes)
        End Sub

        ''' <summary>Deletes the record with its sub-type records.</summary>
        Friend Function DeleteRecord() As Boolean
            Return Write(AddressOf DeleteRecord, "deleted")
        End Function

        Friend Sub DeleteRecord(ByVal da As DataAction, ByVal Messages As List(Of String()))
            For Each st As ZalleviaSubTypeBase In SubTypes
                For Each rec As ZalleviaGenericEntityBase In st.AllRecords
                    If rec.RecordID <= 0 Then Continue For
                    rec.DeleteRecord(da, Messages)
                Next
            Next
            Query(da, "DELETE FROM " & Target(Meta) & " WHERE " & KeyField & " = @ID", "@ID", RecordID)
            Recorded(da, Messages, "DELETE", Nothing)
        End Sub

        ''' <summary>
        ''' Stores the record's field values as a pending change of the given type instead of saving the record.
        ''' PendingChangeID -1 adds a new pending change; the ID of an existing one replaces its values.
        ''' </summary>
        Public Function SaveAsPendingChange(ByVal PendingChangeTypeID As Long, ByVal ScheduledDate As Date, ByVal Comment As String,
                                            ByVal UpdateType As PendingChangeUpdateType, ByVal PendingChangeID As Long) As Boolean
            m_PendingChangeTypeID = PendingChangeTypeID
            m_ScheduledDate = ScheduledDate
            m_Comment = Comment
            m_UpdateType = UpdateType
            m_PendingChangeID = PendingChangeID
            Return Write(AddressOf WritePendingChange, "saved as a pending change")
        End Function

        ''' <summary>The writes of SaveAsPendingChange, with the arguments it put in the m_PendingChange… fields.</summary>
        Private Sub WritePendingChange(ByVal da As DataAction, ByVal Messages As List(Of String()))
            Dim PendingChangeTypeID As Long = m_PendingChangeTypeID
            Dim ScheduledDate As Date = m_ScheduledDate
            Dim Comment As String = m_Comment
            Dim UpdateType As PendingChangeUpdateType = m_UpdateType
            Dim PendingChangeID As Long = m_PendingChangeID
            Dim db As String = UserCredentials.EntitiesDatabase & ".."
            Dim args() As Object = {"@ID", PendingChangeID, "@EntityID", EntityID, "@RecordID", RecordID, "@TypeID", PendingChangeTypeID, "@Date", ScheduledDate,
                                    "@Comment", If(Comment, ""), "@UpdateType", UpdateType.ToString(), "@UserID", UserCredentials.ZalleviaUserID, "@Now", Date.Now}
            If PendingChangeID > 0 Then
                Query(da, "UPDATE " & db & "PendingChanges SET PendingChangeTypeID = @TypeID, ScheduledDate = @Date, Comment = @Comment, UpdateType = @UpdateType, UserID = @UserID, DateCreated = @Now WHERE ID = @ID; " &
                          "DELETE FROM " & db & "PendingChangeValues WHERE PendingChangeID = @ID", args)
            Else
                PendingChangeID = Convert.ToInt64(Query(da, "INSERT INTO " & db & "PendingChanges (EntityID, RecordID, PendingChangeTypeID, ScheduledDate, Comment, UpdateType, UserID, DateCreated) " &
                                                    "VALUES (@EntityID, @RecordID, @TypeID, @Date, @Comment, @UpdateType, @UserID, @Now); SELECT SCOPE_IDENTITY()", args).Rows(0)(0))
            End If
            For Each f As ZalleviaDataFieldBase In SavedFields
                Query(da, "INSERT INTO " & db & "PendingChangeValues (PendingChangeID, FieldName, Value) VALUES (@ID, @Field, @Value)",
                      "@ID", PendingChangeID, "@Field", f.Name, "@Value", Convert.ToString(f.Value, CultureInfo.InvariantCulture))
            Next
        End Sub

        ''' <summary>
        ''' Runs the writes in one database transaction; afterwards sends the messages they collected, or on failure
        ''' puts the record back as it was, sets LastError and LastUserError, and raises Warning.
        ''' </summary>
        Private Function Write(ByVal Work As Action(Of DataAction, List(Of String())), ByVal Done As String) As Boolean
            Dim before As State = Capture()
            Dim messages As New List(Of String())
            Dim da As New DataAction(UserCredentials)
            Try
                da.BeginTransaction()
                Work(da, messages)
                da.CommitTransaction()
            Catch ex As Exception
                da.RollbackTransaction()
                Restore(before)
                ExceptionManager.Publish(ex)
                LastError = ex.Message
                LastUserError = String.Format("The {0} record could not be {1}.", EntityDisplayNameWCulture, Done)
                OnWarning(LastUserError & ControlChars.NewLine & LastError)
                Return False
            End Try
            For Each m As String() In messages
                App.GlobalMessageCoordinator.SendMessage(Nothing, m(0), m(1))
            Next
            Return True
        End Function

        ''' <summary>Records a top-level record's change in RecordHistory, and notes the messages that tell of it: by entity and by table.</summary>
        Private Sub Recorded(ByVal da As DataAction, ByVal Messages As List(Of String()), ByVal Action As String, ByVal Changes As String)
            If SubTypeLevel = 0 Then
                Query(da, "INSERT INTO " & UserCredentials.EntitiesDatabase & "..RecordHistory (EntityID, RecordID, UserID, ChangeDate, Action, ChangeText) " &
                          "VALUES (@EntityID, @RecordID, @UserID, @Date, @Action, @Changes)",
                      "@EntityID", EntityID, "@RecordID", RecordID, "@UserID", UserCredentials.ZalleviaUserID, "@Date", Date.Now, "@Action", Action, "@Changes", If(Changes, ""))
            End If
            Messages.Add({"ENTITY|" & EntityName.ToUpperInvariant(), Action & "|" & RecordID & "|" & RecordName})
            Messages.Add({Meta.BaseTable, Meta.BaseDatabase & ";" & RecordID & ";"})
        End Sub

        Private Sub OnWarning(ByVal Message As String)
            RaiseEvent Warning(Me, New WarningEventArgs(Message, MsgBoxStyle.Exclamation, EntityDisplayNameWCulture))
        End Sub

        ''' <summary>The entity's view, as db..view.</summary>
        Friend Shared Function Source(ByVal md As EntityLevelMetaData) As String
            Return md.BaseDatabase & ".." & md.BaseView
        End Function

        ''' <summary>The entity's table, as db..table.</summary>
        Friend Shared Function Target(ByVal md As EntityLevelMetaData) As String
            Return md.BaseDatabase & ".." & md.BaseTable
        End Function

        ''' <summary>Runs SQL with parameters given as name, value, name, value…; the SQL type follows each value's type.</summary>
        Friend Shared Function Query(ByVal da As DataAction, ByVal SQL As String, ByVal ParamArray NamesAndValues() As Object) As DataTable
            Dim params As New List(Of IDataParameter)
            For i As Integer = 0 To NamesAndValues.Length - 1 Step 2
                Dim value As Object = NamesAndValues(i + 1)
                Dim type As SqlDbType
                Select Case Convert.GetTypeCode(value)
                    Case TypeCode.Int32 : type = SqlDbType.Int
                    Case TypeCode.Int64 : type = SqlDbType.BigInt
                    Case TypeCode.Int16 : type = SqlDbType.SmallInt
                    Case TypeCode.Byte : type = SqlDbType.TinyInt
                    Case TypeCode.Boolean : type = SqlDbType.Bit
                    Case TypeCode.Decimal : type = SqlDbType.Decimal
                    Case TypeCode.Double : type = SqlDbType.Float
                    Case TypeCode.Single : type = SqlDbType.Real
                    Case TypeCode.DateTime : type = SqlDbType.DateTime
                    Case Else : type = SqlDbType.NVarChar
                End Select
                params.Add(da.GetDataParameter(CStr(NamesAndValues(i)), type, value))
            Next
            Return da.GetDataTableParametrized(SQL, CommandType.Text, params.ToArray())
        End Function

#End Region

    End Class

    ''' <summary>A failure of a generic entity (GE), e.g. an unknown entity or field.</summary>
    <Serializable()>
    Public Class ZalleviaGenericEntityException
        Inherits BaseApplicationException

#Region "Constructor"
        Public Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub

        Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub
#End Region

    End Class

    ''' <summary>A message of a GE for the user; a handler that shows it sets Handled and Result.</summary>
    Public Class WarningEventArgs
        Inherits EventArgs

#Region "Private Variables"
        Private ReadOnly m_Message As String
        Private ReadOnly m_Style As MsgBoxStyle
        Private ReadOnly m_Title As String
        Private m_Handled As Boolean
        Private m_Result As MsgBoxResult
#End Region

#Region "Constructor"
        Public Sub New(ByVal Message As String, ByVal Style As MsgBoxStyle, ByVal Title As String)
            m_Message = Message
            m_Style = Style
            m_Title = Title
        End Sub
#End Region

#Region "Properties"
        Public ReadOnly Property Message() As String
            Get
                Return m_Message
            End Get
        End Property

        Public ReadOnly Property Style() As MsgBoxStyle
            Get
                Return m_Style
            End Get
        End Property

        Public ReadOnly Property Title() As String
            Get
                Return m_Title
            End Get
        End Property

        Public Property Handled() As Boolean
            Get
                Return m_Handled
            End Get
            Set(ByVal Value As Boolean)
                m_Handled = Value
            End Set
        End Property

        Public Property Result() As MsgBoxResult
            Get
                Return m_Result
            End Get
            Set(ByVal Value As MsgBoxResult)
                m_Result = Value
            End Set
        End Property
#End Region

    End Class

    ''' <summary>A key column and the name of the SQL parameter that takes its value.</summary>
    Public Class FieldAndParamName

#Region "Private Variables"
        Private ReadOnly m_Field As String
        Private ReadOnly m_ParamName As String
#End Region

#Region "Constructor"
        Public Sub New(ByVal Field As String, ByVal ParamName As String)
            m_Field = Field
            m_ParamName = ParamName
        End Sub
#End Region

#Region "Properties"
        Public ReadOnly Property Field() As String
            Get
                Return m_Field
            End Get
        End Property

        Public ReadOnly Property ParamName() As String
            Get
                Return m_ParamName
            End Get
        End Property
#End Region

    End Class

End Namespace
