Imports System.Text.RegularExpressions
Imports Zallevia.Framework.Application

Namespace BusinessLogic.GenericEntity

    ''' <summary>
    ''' One field of a GE: its value and the value last loaded or saved, with what the field's metadata and the user's
    ''' field permissions say about it. Values are kept in the type of the field's SQL type; a NULL is "" in a text
    ''' field and Nothing in any other.
    ''' </summary>
    Public Class ZalleviaDataFieldBase

        <Flags()>
        Public Enum ZalleviaDataFieldEvents
            ''' <summary>A control shows the value: the field asks it for its latest value (RequestForLatestValue) before the record is saved.</summary>
            DataValueChanged = 1
            ''' <summary>AfterValueChanged is raised when the value changes.</summary>
            AfterValueChanged = 2
        End Enum

#Region "Events"
        Public Event RequestForLatestValue(ByVal sender As ZalleviaDataFieldBase, ByVal e As RequestForLatestValueArgs)
        Public Event AfterValueChanged(ByVal sender As ZalleviaDataFieldBase, ByVal e As AfterValueChangedEventArgs)
#End Region

#Region "Private Variables"
        ''' <summary>The type of the values; Nothing for a field added by SetAddValue, which takes any value.</summary>
        Private ReadOnly m_Type As Type
        Private ReadOnly m_DefaultValue As Object
        Private ReadOnly m_CurrencyTypeField As String = ""
        Private m_Value As Object
        Private m_Original As Object
        Private m_Embedded As ZalleviaGenericEntityBase
        Private ReadOnly m_ParentGE As ZalleviaGenericEntityBase
        Private ReadOnly m_Name As String
        Private ReadOnly m_DisplayName As String
        Private ReadOnly m_Description As String = ""
        Private ReadOnly m_HelpText As String = ""
        Private ReadOnly m_SQLDataType As String = ""
        Private ReadOnly m_SQLFieldSize As Integer
        Private ReadOnly m_ExtendedType As String = ""
        Private ReadOnly m_IsRequired As Boolean
        Private ReadOnly m_InTable As Boolean
        Private ReadOnly m_Updateable As Boolean = True
        Private ReadOnly m_LinkType As FieldLinkType
        Private ReadOnly m_LinkedEntity As String = ""
        Private ReadOnly m_LinkedEntityField As String = ""
        Private ReadOnly m_VirtualFieldType As String = ""
        Private ReadOnly m_JoinForeignKey As String = ""
        Private ReadOnly m_JoinedEntity As String = ""
        Private ReadOnly m_JoinedField As String = ""
        Private ReadOnly m_ParentLinkedValue As String = ""
        Private ReadOnly m_SupportsMultipleCurrencies As Boolean
        Private ReadOnly m_UserCanRead As Boolean = True
        Private ReadOnly m_UserCanEdit As Boolean = True
        Private m_EventsToFire As ZalleviaDataFieldEvents
        Private m_NeedToRefreshLinkedFields As Boolean
#End Region

#Region "Constructor"
        ''' <summary>A field that the entity does not have, added to the record only.</summary>
        Friend Sub New(ByVal ParentGE As ZalleviaGenericEntityBase, ByVal Name As String)
            m_ParentGE = ParentGE
            m_Name = Name
            m_DisplayName = Name
        End Sub

        ''' <summary>A field of the entity; Permission is Nothing when the entity has no field-level security.</summary>
        Friend Sub New(ByVal ParentGE As ZalleviaGenericEntityBase, ByVal Meta As EntityFieldMetaData, ByVal Permission As EntityFieldPermission)
            Me.New(ParentGE, Meta.Name)
            m_DisplayName = Meta.DisplayName
            m_Description = Meta.Description
            m_HelpText = Meta.HelpText
            m_SQLDataType = Meta.SQLDataType
            m_SQLFieldSize = Meta.SQLFieldSize
            m_ExtendedType = Meta.ExtendedType
            m_IsRequired = Meta.IsRequired
            m_InTable = Meta.InTable
            m_Updateable = Meta.Updateable
            m_LinkType = Meta.LinkType
            m_LinkedEntity = Meta.LinkedEntity
            m_LinkedEntityField = Meta.LinkedEntityField
            m_VirtualFieldType = Meta.VirtualFieldType
            m_JoinForeignKey = Meta.JoinForeignKey
            m_JoinedEntity = Meta.JoinedEntity
            m_JoinedField = Meta.JoinedField
            m_ParentLinkedValue = Meta.ParentLinkedValue
            m_SupportsMultipleCurrencies = Meta.SupportsMultipleCurrencies
            m_CurrencyTypeField = Meta.CurrencyTypeField
            If Permission IsNot Nothing Then
                m_UserCanRead = Permission.Read = EntityPermissionType.Allow
                m_UserCanEdit = Permission.Edit = EntityPermissionType.Allow
            End If
            m_Type = ValueType(SQLDataType)
            m_DefaultValue = Meta.DefaultValue
        End Sub
#End Region

#Region "Properties"
        ''' <summary>The record the field belongs to.</summary>
        Public ReadOnly Property ParentGE() As ZalleviaGenericEntityBase
            Get
                Return m_ParentGE
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return m_Name
            End Get
        End Property

        Public ReadOnly Property DisplayName() As String
            Get
                Return m_DisplayName
            End Get
        End Property

        Public ReadOnly Property Description() As String
            Get
                Return m_Description
            End Get
        End Property

        Public ReadOnly Property HelpText() As String
            Get
                Return m_HelpText
            End Get
        End Property

        ''' <summary>The SQL type without its size, e.g. "nvarchar", "int", "money"; "" for an added field.</summary>
        Public ReadOnly Property SQLDataType() As String
            Get
                Return m_SQLDataType
            End Get
        End Property

        Public ReadOnly Property SQLFieldSize() As Integer
            Get
                Return m_SQLFieldSize
            End Get
        End Property

        Public ReadOnly Property ExtendedType() As String
            Get
                Return m_ExtendedType
            End Get
        End Property

        Public ReadOnly Property IsRequired() As Boolean
            Get
                Return m_IsRequired
            End Get
        End Property

        ''' <summary>True for a column of the entity's table; only those are saved.</summary>
        Public ReadOnly Property InTable() As Boolean
            Get
                Return m_InTable
            End Get
        End Property

        Public ReadOnly Property Updateable() As Boolean
            Get
                Return m_Updateable
            End Get
        End Property

        Public ReadOnly Property LinkType() As FieldLinkType
            Get
                Return m_LinkType
            End Get
        End Property

        Public ReadOnly Property LinkedEntity() As String
            Get
                Return m_LinkedEntity
            End Get
        End Property

        Public ReadOnly Property LinkedEntityField() As String
            Get
                Return m_LinkedEntityField
            End Get
        End Property

        Public ReadOnly Property VirtualFieldType() As String
            Get
                Return m_VirtualFieldType
            End Get
        End Property

        Public ReadOnly Property JoinForeignKey() As String
            Get
                Return m_JoinForeignKey
            End Get
        End Property

        Public ReadOnly Property JoinedEntity() As String
            Get
                Return m_JoinedEntity
            End Get
        End Property

        Public ReadOnly Property JoinedField() As String
            Get
                Return m_JoinedField
            End Get
        End Property

        ''' <summary>In a sub-type record, the parent's field whose value this field takes.</summary>
        Friend ReadOnly Property ParentLinkedValue() As String
            Get
                Return m_ParentLinkedValue
            End Get
        End Property

        Public ReadOnly Property SupportsMultipleCurrencies() As Boolean
            Get
                Return m_SupportsMultipleCurrencies
            End Get
        End Property

        Public ReadOnly Property UserCanRead() As Boolean
            Get
                Return m_UserCanRead
            End Get
        End Property

        Public ReadOnly Property UserCanEdit() As Boolean
            Get
                Return m_UserCanEdit
            End Get
        End Property

        ''' <summary>The events that the field raises.</summary>
        Public Property EventsToFire() As ZalleviaDataFieldEvents
            Get
                Return m_EventsToFire
            End Get
            Set(ByVal Value As ZalleviaDataFieldEvents)
                m_EventsToFire = Value
            End Set
        End Property

        ''' <summary>Set when the value changes (or the linked record is renamed): the joined fields that show the linked record are out of date.</summary>
        Public Property NeedToRefreshLinkedFields() As Boolean
            Get
                Return m_NeedToRefreshLinkedFields
            End Get
            Set(ByVal Value As Boolean)
                m_NeedToRefreshLinkedFields = Value
            End Set
        End Property

        ''' <summary>The value last loaded or saved.</summary>
        Friend ReadOnly Property Original As Object
            Get
                Return m_Original
            End Get
        End Property

        ''' <summary>The field can be edited; its record may be one edited through another record's link field.</summary>
        Public ReadOnly Property UpdateableThroughEmbedded As Boolean
            Get
                Return Updateable
            End Get
        End Property

        Public ReadOnly Property DisplayNameWCulture As String
            Get
                Dim credentials As DataServices.UserCredentials = ParentGE.UserCredentials
                Return If(CultureUtility.GetCultureLocal(DisplayName, credentials.CultureID, credentials), DisplayName)
            End Get
        End Property

        ''' <summary>The value of the field in a new record.</summary>
        Public ReadOnly Property DefaultValue As Object
            Get
                Return Normalize(m_DefaultValue)
            End Get
        End Property

        Public Property Value As Object
            Get
                Return m_Value
            End Get
            Set(ByVal NewValue As Object)
                NewValue = Normalize(NewValue)
                If Object.Equals(NewValue, m_Value) Then Return
                m_Value = NewValue
                NeedToRefreshLinkedFields = True
                ' The linked record that was loaded for the old value is not the one the field holds now.
                If m_Embedded IsNot Nothing AndAlso Not (IsNumeric(NewValue) AndAlso CLng(NewValue) = m_Embedded.RecordID) Then m_Embedded = Nothing
                If (EventsToFire And ZalleviaDataFieldEvents.AfterValueChanged) <> 0 Then RaiseEvent AfterValueChanged(Me, New AfterValueChangedEventArgs())
            End Set
        End Property

        Friend ReadOnly Property IsDirty As Boolean
            Get
                Return Not Object.Equals(m_Value, m_Original)
            End Get
        End Property

        ''' <summary>True when the linked record has been loaded (or created) through EmbeddedObject.</summary>
        Public ReadOnly Property EmbeddedObjectExists As Boolean
            Get
                Return m_Embedded IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' The record of LinkedEntity that the value links to, loaded on first use; a new record when the value links to
        ''' none. Changes made through it are saved with the record, and the field then takes its ID.
        ''' </summary>
        Public ReadOnly Property EmbeddedObject As ZalleviaGenericEntityBase
            Get
                If m_Embedded Is Nothing AndAlso LinkedEntity <> "" Then
                    m_Embedded = If(ParentGE.App.GetEntityObject(LinkedEntity, Convert.ToInt64(m_Value)), ParentGE.App.GetEntityObject(LinkedEntity, -1))
                End If
                Return m_Embedded
            End Get
        End Property

        ''' <summary>The field ("Entity.Field" in the metadata) of this record or of a parent record that holds the currency of this amount.</summary>
        Public ReadOnly Property CurrencyTypeFieldObject As ZalleviaDataFieldBase
            Get
                Dim dot As Integer = m_CurrencyTypeField.IndexOf("."c)
                Dim ge As ZalleviaGenericEntityBase = ParentGE
                Do While dot > 0 AndAlso ge IsNot Nothing
                    If String.Equals(ge.EntityName, m_CurrencyTypeField.Substring(0, dot), StringComparison.OrdinalIgnoreCase) Then Return ge.Fields(m_CurrencyTypeField.Substring(dot + 1))
                    ge = ge.ParentGE
                Loop
                Return Nothing
            End Get
        End Property
#End Region

#Region "Public Methods"
        Public Sub SetValue(ByVal Value As Object)
            Me.Value = Value
        End Sub
#End Region

#Region "Friend Methods"
        ''' <summary>Asks the control that shows the value for its latest one (when DataValueChanged is in EventsToFire).</summary>
        Friend Sub RequestLatestValue()
            If (EventsToFire And ZalleviaDataFieldEvents.DataValueChanged) <> 0 Then RaiseEvent RequestForLatestValue(Me, New RequestForLatestValueArgs())
        End Sub

        ''' <summary>Sets the value as loaded or saved (not a change); the linked record is dropped unless asked to keep it.</summary>
        Friend Sub Reset(ByVal Value As Object, Optional ByVal DropEmbedded As Boolean = True)
            m_Value = Normalize(Value)
            m_Original = m_Value
            NeedToRefreshLinkedFields = False
            If DropEmbedded Then m_Embedded = Nothing
        End Sub

        Friend Function Capture() As Object()
            Return {m_Value, m_Original, m_Embedded}
        End Function

        Friend Sub Restore(ByVal State As Object())
            m_Value = State(0)
            m_Original = State(1)
            m_Embedded = DirectCast(State(2), ZalleviaGenericEntityBase)
        End Sub
#End Region

#Region "Private Methods"
        ''' <summary>The value in the field's type ("" or a NULL: "" for text, Nothing for others and for a link without a default value to no record); a value that does not convert is kept as it is.</summary>
        Private Function Normalize(ByVal Value As Object) As Object
            If m_Type Is Nothing Then Return Value
            If m_Type Is GetType(String) Then Return If(IsDBNull(Value), "", Convert.ToString(Value))
            If Value Is Nothing OrElse IsDBNull(Value) OrElse Convert.ToString(Value).Trim() = "" Then Return Nothing
            ' A link to another entity without a default value takes an ID of 0 or less (the controls' "nothing linked") as no link.
            If m_LinkedEntity <> "" AndAlso m_DefaultValue Is Nothing AndAlso IsNumeric(Value) AndAlso CDec(Value) <= 0 Then Return Nothing
            Try
                Return CTypeDynamic(Value, m_Type)
            Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is OverflowException
                ' Amounts come back from the controls as formatted text, e.g. "$5,000.00" or "5,000.00 €".
                Dim number As String = Regex.Replace(Convert.ToString(Value), "[^0-9.,-]", "")
                If m_Type IsNot GetType(Date) AndAlso m_Type IsNot GetType(Boolean) AndAlso IsNumeric(number) Then Return CTypeDynamic(number, m_Type)
                Return Value
            End Try
        End Function

        ''' <summary>The type of the values of a SQL type.</summary>
        Private Shared Function ValueType(ByVal SQLDataType As String) As Type
            Select Case SQLDataType.Split("("c)(0).Trim().ToLowerInvariant()
                Case "int" : Return GetType(Integer)
                Case "bigint" : Return GetType(Long)
                Case "smallint" : Return GetType(Short)
                Case "tinyint" : Return GetType(Byte)
                Case "bit" : Return GetType(Boolean)
                Case "money", "smallmoney", "decimal", "numeric" : Return GetType(Decimal)
                Case "float" : Return GetType(Double)
                Case "real" : Return GetType(Single)
                Case "datetime", "smalldatetime", "date", "datetime2" : Return GetType(Date)
                Case Else : Return GetType(String)
            End Select
        End Function
#End Region

    End Class

    ''' <summary>The fields of a GE in their sequence; Item(name) is Nothing and IndexOf(name) -1 for an unknown field.</summary>
    Public Class ZalleviaDataFieldsBase
        Inherits List(Of ZalleviaDataFieldBase)

#Region "Properties"
        Default Public Overloads ReadOnly Property Item(ByVal FieldName As String) As ZalleviaDataFieldBase
            Get
                Dim i As Integer = IndexOf(FieldName)
                Return If(i < 0, Nothing, Me(i))
            End Get
        End Property
#End Region

#Region "Public Methods"
        Public Overloads Function IndexOf(ByVal FieldName As String) As Integer
            For i As Integer = 0 To Count - 1
                If String.Equals(Me(i).Name, FieldName, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function
#End Region

    End Class

    Public Class RequestForLatestValueArgs
        Inherits EventArgs
    End Class

    Public Class AfterValueChangedEventArgs
        Inherits EventArgs
    End Class

End Namespace
