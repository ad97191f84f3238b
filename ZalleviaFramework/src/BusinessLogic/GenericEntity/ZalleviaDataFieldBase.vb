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

        Public Event RequestForLatestValue(ByVal sender As ZalleviaDataFieldBase, ByVal e As RequestForLatestValueArgs)
        Public Event AfterValueChanged(ByVal sender As ZalleviaDataFieldBase, ByVal e As AfterValueChangedEventArgs)

        ''' <summary>The type of the values; Nothing for a field added by SetAddValue, which takes any value.</summary>
        Private ReadOnly m_Type As Type
        Private ReadOnly m_DefaultValue As Object
        Private ReadOnly m_CurrencyTypeField As String = ""
        Private m_Value As Object
        Private m_Original As Object
        Private m_Embedded As ZalleviaGenericEntityBase

        ''' <summary>A field that the entity does not have, added to the record only.</summary>
        Friend Sub New(ByVal ParentGE As ZalleviaGenericEntityBase, ByVal Name As String)
            Me.ParentGE = ParentGE
            Me.Name = Name
            DisplayName = Name
        End Sub

        ''' <summary>A field of the entity; Permission is Nothing when the entity has no field-level security.</summary>
        Friend Sub New(ByVal ParentGE As ZalleviaGenericEntityBase, ByVal Meta As EntityFieldMetaData, ByVal Permission As EntityFieldPermission)
            Me.New(ParentGE, Meta.Name)
            DisplayName = Meta.DisplayName
            Description = Meta.Description
            HelpText = Meta.HelpText
            SQLDataType = Meta.SQLDataType
            SQLFieldSize = Meta.SQLFieldSize
            ExtendedType = Meta.ExtendedType
            IsRequired = Meta.IsRequired
            InTable = Meta.InTable
            Updateable = Meta.Updateable
            LinkType = Meta.LinkType
            LinkedEntity = Meta.LinkedEntity
            LinkedEntityField = Meta.LinkedEntityField
            VirtualFieldType = Meta.VirtualFieldType
            JoinForeignKey = Meta.JoinForeignKey
            JoinedEntity = Meta.JoinedEntity
            JoinedField = Meta.JoinedField
            ParentLinkedValue = Meta.ParentLinkedValue
            SupportsMultipleCurrencies = Meta.SupportsMultipleCurrencies
            m_CurrencyTypeField = Meta.CurrencyTypeField
            If Permission IsNot Nothing Then
                UserCanRead = Permission.Read = EntityPermissionType.Allow
                UserCanEdit = Permission.Edit = EntityPermissionType.Allow
            End If
            m_Type = ValueType(SQLDataType)
            m_DefaultValue = Meta.DefaultValue
        End Sub

#Region "Properties"

        ''' <summary>The record the field belongs to.</summary>
        Public ReadOnly Property ParentGE As ZalleviaGenericEntityBase
        Public ReadOnly Property Name As String
        Public ReadOnly Property DisplayName As String
        Public ReadOnly Property Description As String = ""
        Public ReadOnly Property HelpText As String = ""
        ''' <summary>The SQL type without its size, e.g. "nvarchar", "int", "money"; "" for an added field.</summary>
        Public ReadOnly Property SQLDataType As String = ""
        Public ReadOnly Property SQLFieldSize As Integer
        Public ReadOnly Property ExtendedType As String = ""
        Public ReadOnly Property IsRequired As Boolean
        ''' <summary>True for a column of the entity's table; only those are saved.</summary>
        Public ReadOnly Property InTable As Boolean
        Public ReadOnly Property Updateable As Boolean = True
        Public ReadOnly Property LinkType As FieldLinkType
        Public ReadOnly Property LinkedEntity As String = ""
        Public ReadOnly Property LinkedEntityField As String = ""
        Public ReadOnly Property VirtualFieldType As String = ""
        Public ReadOnly Property JoinForeignKey As String = ""
        Public ReadOnly Property JoinedEntity As String = ""
        Public ReadOnly Property JoinedField As String = ""
        ''' <summary>In a sub-type record, the parent's field whose value this field takes.</summary>
        Friend ReadOnly Property ParentLinkedValue As String = ""
        Public ReadOnly Property SupportsMultipleCurrencies As Boolean
        Public ReadOnly Property UserCanRead As Boolean = True
        Public ReadOnly Property UserCanEdit As Boolean = True
        ''' <summary>The events that the field raises.</summary>
        Public Property EventsToFire As ZalleviaDataFieldEvents
        ''' <summary>Set when the value changes (or the linked record is renamed): the joined fields that show the linked record are out of date.</summary>
        Public Property NeedToRefreshLinkedFields As Boolean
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

        Public Sub SetValue(ByVal Value As Object)
            Me.Value = Value
        End Sub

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

        ''' <summary>The value in the field's type ("" or a NULL: "" for text, Nothing for others); a value that does not convert is kept as it is.</summary>
        Private Function Normalize(ByVal Value As Object) As Object
            If m_Type Is Nothing Then Return Value
            If m_Type Is GetType(String) Then Return If(IsDBNull(Value), "", Convert.ToString(Value))
            If Value Is Nothing OrElse IsDBNull(Value) OrElse Convert.ToString(Value).Trim() = "" Then Return Nothing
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

    End Class

    ''' <summary>The fields of a GE in their sequence; Item(name) is Nothing and IndexOf(name) -1 for an unknown field.</summary>
    Public Class ZalleviaDataFieldsBase
        Inherits List(Of ZalleviaDataFieldBase)

        Default Public Overloads ReadOnly Property Item(ByVal FieldName As String) As ZalleviaDataFieldBase
            Get
                Dim i As Integer = IndexOf(FieldName)
                Return If(i < 0, Nothing, Me(i))
            End Get
        End Property

        Public Overloads Function IndexOf(ByVal FieldName As String) As Integer
            Return FindIndex(Function(f) String.Equals(f.Name, FieldName, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    Public Class RequestForLatestValueArgs
        Inherits EventArgs
    End Class

    Public Class AfterValueChangedEventArgs
        Inherits EventArgs
    End Class

End Namespace
