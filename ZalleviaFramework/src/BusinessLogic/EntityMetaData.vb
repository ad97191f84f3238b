Imports Zallevia.Framework.DataServices

Namespace BusinessLogic

    ''' <summary>How a field holding a record ID is tied to the linked entity's record.</summary>
    Public Enum FieldLinkType
        ''' <summary>A plain foreign key: the linked record is only looked up.</summary>
        NoLink
        ''' <summary>The linked record is loaded with the record and edited through it.</summary>
        Embedded
        ''' <summary>The application creates and saves the linked record for the field (e.g. a script).</summary>
        AppManaged
    End Enum

    ''' <summary>Where a field's list of allowed values comes from.</summary>
    Public Enum FieldValueListType
        None
        ''' <summary>Fixed values, cached with the metadata (EntityFieldValues).</summary>
        StaticFieldValues
        ''' <summary>Values read afresh from the database each time (spGetEntFieldValByName).</summary>
        DynamicFieldValues
    End Enum

    ''' <summary>How a single-select field is edited in a grid.</summary>
    Public Enum FieldGUITypeSingleSelect
        NONE
        COMBO
    End Enum

    ''' <summary>The metadata of one entity (a row of Entities) with its fields.</summary>
    Public Class EntityLevelMetaData

#Region " Private Variables "
        Private ReadOnly m_ID As Long
        Private ReadOnly m_Name As String
        Private ReadOnly m_DisplayName As String
        Private ReadOnly m_BaseDatabase As String
        Private ReadOnly m_BaseTable As String
        Private ReadOnly m_BaseView As String
        Private ReadOnly m_NameField As String
        Private ReadOnly m_SequenceField As String
        Private ReadOnly m_ParentID As Long
        Private ReadOnly m_spAddToList As String
        Private ReadOnly m_FieldLevelSecurity As Boolean
        Private ReadOnly m_HelpObject As String
        Private ReadOnly m_HelpUrl As String
        Private ReadOnly m_Fields As New EntityFieldMetaDataList
        Private ReadOnly m_SubTypes As New List(Of EntityLevelMetaData)
#End Region

#Region " Properties "
        Public ReadOnly Property ID() As Long
            Get
                Return m_ID
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return m_Name
            End Get
        End Property

        ''' <summary>The name shown to users; the entity's name when none is set.</summary>
        Public ReadOnly Property DisplayName() As String
            Get
                Return m_DisplayName
            End Get
        End Property

        ''' <summary>The database that holds the entity's table and view (the entities database when none is set).</summary>
        Public ReadOnly Property BaseDatabase() As String
            Get
                Return m_BaseDatabase
            End Get
        End Property

        ''' <summary>The table that records are saved to.</summary>
        Public ReadOnly Property BaseTable() As String
            Get
                Return m_BaseTable
            End Get
        End Property

        ''' <summary>The view (or table) that records are read from.</summary>
        Public ReadOnly Property BaseView() As String
            Get
                Return m_BaseView
            End Get
        End Property

        ''' <summary>The field that names a record.</summary>
        Public ReadOnly Property NameField() As String
            Get
                Return m_NameField
            End Get
        End Property

        ''' <summary>The field that orders a sub-type's records ("" when none).</summary>
        Public ReadOnly Property SequenceField() As String
            Get
                Return m_SequenceField
            End Get
        End Property

        ''' <summary>The ID of the entity this one is a sub-type of; 0 for a top-level entity.</summary>
        Public ReadOnly Property ParentID() As Long
            Get
                Return m_ParentID
            End Get
        End Property

        ''' <summary>A procedure that adds records of this entity to a list, instead of the standard one ("" when none).</summary>
        Public ReadOnly Property spAddToList() As String
            Get
                Return m_spAddToList
            End Get
        End Property

        ''' <summary>True when field permissions (EntityFieldPermissions) apply to this entity.</summary>
        Public ReadOnly Property FieldLevelSecurity() As Boolean
            Get
                Return m_FieldLevelSecurity
            End Get
        End Property

        Public ReadOnly Property HelpObject() As String
            Get
                Return m_HelpObject
            End Get
        End Property

        Public ReadOnly Property HelpUrl() As String
            Get
                Return m_HelpUrl
            End Get
        End Property

        Public ReadOnly Property Fields() As EntityFieldMetaDataList
            Get
                Return m_Fields
            End Get
        End Property

        ''' <summary>The entities that are sub-types of this one.</summary>
        Public ReadOnly Property SubTypes() As List(Of EntityLevelMetaData)
            Get
                Return m_SubTypes
            End Get
        End Property

        Public ReadOnly Property IsSubType As Boolean
            Get
                Return ParentID > 0
            End Get
        End Property
#End Region

#Region " Constructor "
        Friend Sub New(ByVal Row As DataRow, ByVal EntitiesDatabase As String)
            m_ID = Number(Row("ID"))
            m_Name = Text(Row("Name"))
            m_DisplayName = Text(Row("DisplayName"))
            If DisplayName = "" Then m_DisplayName = Name
            m_BaseDatabase = Text(Row("BaseDatabase"))
            If BaseDatabase = "" Then m_BaseDatabase = EntitiesDatabase
            m_BaseTable = Text(Row("BaseTable"))
            m_BaseView = Text(Row("BaseView"))
            If BaseView = "" Then m_BaseView = BaseTable
            m_NameField = Text(Row("NameField"))
            m_SequenceField = Text(Row("SequenceField"))
            m_ParentID = Number(Row("ParentID"))
            m_spAddToList = Text(Row("spAddToList"))
            m_FieldLevelSecurity = Flag(Row("FieldLevelSecurity"))
            m_HelpObject = Text(Row("HelpObject"))
            m_HelpUrl = Text(Row("HelpUrl"))
        End Sub
#End Region

    End Class

    ''' <summary>The fields of an entity in their sequence; Item(name) is Nothing for an unknown field.</summary>
    Public Class EntityFieldMetaDataList
        Inherits List(Of EntityFieldMetaData)

#Region " Properties "
        Default Public Overloads ReadOnly Property Item(ByVal FieldName As String) As EntityFieldMetaData
            Get
                For Each field As EntityFieldMetaData In Me
                    If String.Equals(field.Name, FieldName, StringComparison.OrdinalIgnoreCase) Then Return field
                Next
                Return Nothing
            End Get
        End Property
#End Region

    End Class

    ''' <summary>The metadata of one field (a row of EntityFields). Text members are "" when not set.</summary>
    Public Class EntityFieldMetaData

#Region " Private Variables "
        Private ReadOnly m_ID As Long
        Private ReadOnly m_Entity As EntityLevelMetaData
        Private ReadOnly m_Name As String
        Private ReadOnly m_DisplayName As String
        Private ReadOnly m_Description As String
        Private ReadOnly m_HelpText As String
        Private ReadOnly m_Sequence As Integer
        Private ReadOnly m_SQLDataType As String
        Private ReadOnly m_SQLFieldSize As Integer
        Private ReadOnly m_IsRequired As Boolean
        Private ReadOnly m_DefaultValue As Object
        Private ReadOnly m_Updateable As Boolean
        Private ReadOnly m_InTable As Boolean
        Private ReadOnly m_ExtendedType As String
        Private ReadOnly m_LinkedEntity As String
        Private ReadOnly m_LinkedEntityField As String
        Private ReadOnly m_LinkType As FieldLinkType
        Private ReadOnly m_VirtualFieldType As String
        Private ReadOnly m_JoinForeignKey As String
        Private ReadOnly m_JoinType As String
        Private ReadOnly m_JoinedEntity As String
        Private ReadOnly m_JoinedField As String
        Private ReadOnly m_ParentLinkedValue As String
        Private ReadOnly m_DefaultInView As Boolean
        Private ReadOnly m_Width As Integer
        Private ReadOnly m_ValueListType As FieldValueListType
        Private ReadOnly m_GUITypeSingleSelect As FieldGUITypeSingleSelect
        Private ReadOnly m_SupportsMultipleCurrencies As Boolean
        Private ReadOnly m_CurrencyTypeField As String
        Private ReadOnly m_HelpObject As String
        Private ReadOnly m_HelpUrl As String
        Private ReadOnly m_FieldValues As New List(Of EntityFieldValueMetaData)
#End Region

#Region " Properties "
        Public ReadOnly Property ID() As Long
            Get
                Return m_ID
            End Get
        End Property

        ''' <summary>The entity the field belongs to.</summary>
        Public ReadOnly Property Entity() As EntityLevelMetaData
            Get
                Return m_Entity
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return m_Name
            End Get
        End Property

        ''' <summary>The name shown to users; the field's name when none is set.</summary>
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

        Public ReadOnly Property Sequence() As Integer
            Get
                Return m_Sequence
            End Get
        End Property

        ''' <summary>The SQL type without its size, e.g. "nvarchar", "int", "money", "nvarchar(MAX)".</summary>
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

        Public ReadOnly Property IsRequired() As Boolean
            Get
                Return m_IsRequired
            End Get
        End Property

        ''' <summary>The value of the field in a new record (text as stored), or Nothing.</summary>
        Public ReadOnly Property DefaultValue() As Object
            Get
                Return m_DefaultValue
            End Get
        End Property

        Public ReadOnly Property Updateable() As Boolean
            Get
                Return m_Updateable
            End Get
        End Property

        ''' <summary>False for a virtual field, which is not a column of the entity's table.</summary>
        Public ReadOnly Property InTable() As Boolean
            Get
                Return m_InTable
            End Get
        End Property

        ''' <summary>How the value is edited, e.g. "Email", "WebUrl", "PostalCode", "DateTime".</summary>
        Public ReadOnly Property ExtendedType() As String
            Get
                Return m_ExtendedType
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

        Public ReadOnly Property LinkType() As FieldLinkType
            Get
                Return m_LinkType
            End Get
        End Property

        ''' <summary>"Joined" for a field read from the record that JoinForeignKey links to.</summary>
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

        Public ReadOnly Property JoinType() As String
            Get
                Return m_JoinType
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

        ''' <summary>In a sub-type, the parent's field whose value this field takes (e.g. "ID").</summary>
        Public ReadOnly Property ParentLinkedValue() As String
            Get
                Return m_ParentLinkedValue
            End Get
        End Property

        Public ReadOnly Property DefaultInView() As Boolean
            Get
                Return m_DefaultInView
            End Get
        End Property

        ''' <summary>The column width in grids; -1 for a width from the field's size.</summary>
        Public ReadOnly Property Width() As Integer
            Get
                Return m_Width
            End Get
        End Property

        Public ReadOnly Property ValueListType() As FieldValueListType
            Get
                Return m_ValueListType
            End Get
        End Property

        Public ReadOnly Property GUITypeSingleSelect() As FieldGUITypeSingleSelect
            Get
                Return m_GUITypeSingleSelect
            End Get
        End Property

        Public ReadOnly Property SupportsMultipleCurrencies() As Boolean
            Get
                Return m_SupportsMultipleCurrencies
            End Get
        End Property

        ''' <summary>"Entity.Field" of the field that holds the currency type of this money field.</summary>
        Public ReadOnly Property CurrencyTypeField() As String
            Get
                Return m_CurrencyTypeField
            End Get
        End Property

        Public ReadOnly Property HelpObject() As String
            Get
                Return m_HelpObject
            End Get
        End Property

        Public ReadOnly Property HelpUrl() As String
            Get
                Return m_HelpUrl
            End Get
        End Property

        ''' <summary>The allowed values (static value lists); empty when there are none.</summary>
        Public ReadOnly Property FieldValues() As List(Of EntityFieldValueMetaData)
            Get
                Return m_FieldValues
            End Get
        End Property

        ''' <summary>True for the field that names the entity's records.</summary>
        Public ReadOnly Property IsNameField As Boolean
            Get
                Return String.Equals(Name, Entity.NameField, StringComparison.OrdinalIgnoreCase)
            End Get
        End Property

        ''' <summary>True for the field that orders the entity's (sub-type) records.</summary>
        Public ReadOnly Property IsSequence As Boolean
            Get
                Return String.Equals(Name, Entity.SequenceField, StringComparison.OrdinalIgnoreCase)
            End Get
        End Property
#End Region

#Region " Constructor "
        Friend Sub New(ByVal Entity As EntityLevelMetaData, ByVal Row As DataRow)
            m_Entity = Entity
            m_ID = Number(Row("ID"))
            m_Name = Text(Row("Name"))
            m_DisplayName = Text(Row("DisplayName"))
            If DisplayName = "" Then m_DisplayName = Name
            m_Description = Text(Row("Description"))
            m_HelpText = Text(Row("HelpText"))
            m_Sequence = CInt(Number(Row("Sequence")))
            m_SQLDataType = Text(Row("SQLDataType"))
            m_SQLFieldSize = CInt(Number(Row("SQLFieldSize")))
            m_IsRequired = Flag(Row("IsRequired"))
            If Not IsDBNull(Row("DefaultValue")) Then m_DefaultValue = Row("DefaultValue")
            m_Updateable = Flag(Row("Updateable"))
            m_InTable = Flag(Row("InTable"))
            m_ExtendedType = Text(Row("ExtendedType"))
            m_LinkedEntity = Text(Row("LinkedEntity"))
            m_LinkedEntityField = Text(Row("LinkedEntityField"))
            m_LinkType = Member(Of FieldLinkType)(Row("LinkType"))
            m_VirtualFieldType = Text(Row("VirtualFieldType"))
            m_JoinForeignKey = Text(Row("JoinForeignKey"))
            m_JoinType = Text(Row("JoinType"))
            m_JoinedEntity = Text(Row("JoinedEntity"))
            m_JoinedField = Text(Row("JoinedField"))
            m_ParentLinkedValue = Text(Row("ParentLinkedValue"))
            m_DefaultInView = Flag(Row("DefaultInView"))
            m_Width = If(IsDBNull(Row("Width")), -1, CInt(Row("Width")))
            m_ValueListType = Member(Of FieldValueListType)(Row("ValueListType"))
            m_GUITypeSingleSelect = Member(Of FieldGUITypeSingleSelect)(Row("GUITypeSingleSelect"))
            m_SupportsMultipleCurrencies = Flag(Row("SupportsMultipleCurrencies"))
            m_CurrencyTypeField = Text(Row("CurrencyTypeField"))
            m_HelpObject = Text(Row("HelpObject"))
            m_HelpUrl = Text(Row("HelpUrl"))
        End Sub
#End Region

#Region " Public Methods "
        ''' <summary>The display name in the given culture, else the display name.</summary>
        Public Function DisplayNameWithCulture(ByVal CultureID As Long, ByVal Credentials As UserCredentials) As String
            Return If(CultureUtility.GetCultureLocal(DisplayName, CultureID, Credentials), DisplayName)
        End Function
#End Region

    End Class

    ''' <summary>One allowed value of a field.</summary>
    Public Class EntityFieldValueMetaData

#Region " Private Variables "
        Private ReadOnly m_Value As Object
        Private ReadOnly m_Description As String
#End Region

#Region " Properties "
        Public ReadOnly Property Value() As Object
            Get
                Return m_Value
            End Get
        End Property

        ''' <summary>The text shown for the value; the value itself when none is set.</summary>
        Public ReadOnly Property Description() As String
            Get
                Return m_Description
            End Get
        End Property
#End Region

#Region " Constructor "
        Friend Sub New(ByVal Row As DataRow)
            m_Value = Text(Row("Value"))
            m_Description = Text(Row("Description"))
            If Description = "" Then m_Description = CStr(Value)
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' The entity metadata of each database, read once from Entities, EntityFields and EntityFieldValues and shared
    ''' by the whole process.
    ''' </summary>
    Public NotInheritable Class MetadataSingleton

#Region " Private Variables "
        Private Shared ReadOnly m_Instance As New MetadataSingleton
        Private ReadOnly m_Entities As New MetadataStore(Of List(Of EntityLevelMetaData))(AddressOf Load)
#End Region

#Region " Properties "
        Public Shared ReadOnly Property Instance() As MetadataSingleton
            Get
                Return m_Instance
            End Get
        End Property
#End Region

#Region " Constructor "
        Private Sub New()
        End Sub
#End Region

#Region " Public Methods "
        ''' <summary>The entity's metadata (name in any case), or Nothing for an unknown entity.</summary>
        Public Function EntityMetaData(ByVal EntityName As String, ByVal Credentials As UserCredentials) As EntityLevelMetaData
            If EntityName Is Nothing Then Return Nothing
            For Each entity As EntityLevelMetaData In Entities(Credentials)
                If String.Equals(entity.Name, EntityName.Trim(), StringComparison.OrdinalIgnoreCase) Then Return entity
            Next
            Return Nothing
        End Function

        ''' <summary>The entity's metadata, or Nothing for an unknown ID.</summary>
        Public Function EntityMetaData(ByVal EntityID As Long, ByVal Credentials As UserCredentials) As EntityLevelMetaData
            Return FindEntity(Entities(Credentials), EntityID)
        End Function
#End Region

#Region " Friend Methods "
        ''' <summary>Every entity of the user's database, by ID.</summary>
        Friend Function Entities(ByVal Credentials As UserCredentials) As List(Of EntityLevelMetaData)
            Return m_Entities.Get(Credentials)
        End Function
#End Region

#Region " Private Methods "
        Private Shared Function Load(ByVal Credentials As UserCredentials) As List(Of EntityLevelMetaData)
            Dim da As New DataAction(Credentials)
            Dim db As String = Credentials.EntitiesDatabase
            Dim list As New List(Of EntityLevelMetaData)
            For Each row As DataRow In da.GetDataTable("SELECT * FROM " & db & "..Entities ORDER BY ID").Rows
                list.Add(New EntityLevelMetaData(row, db))
            Next
            Dim values As DataTable = da.GetDataTable("SELECT * FROM " & db & "..EntityFieldValues ORDER BY EntityFieldID, Sequence")
            For Each row As DataRow In da.GetDataTable("SELECT * FROM " & db & "..EntityFields ORDER BY EntityID, Sequence").Rows
                Dim entity As EntityLevelMetaData = FindEntity(list, Number(row("EntityID")))
                If entity Is Nothing Then Continue For
                Dim field As New EntityFieldMetaData(entity, row)
                For Each value As DataRow In values.Select("EntityFieldID = " & field.ID, "Sequence")
                    field.FieldValues.Add(New EntityFieldValueMetaData(value))
                Next
                entity.Fields.Add(field)
            Next
            For Each entity As EntityLevelMetaData In list
                Dim parent As EntityLevelMetaData = FindEntity(list, entity.ParentID)
                If parent IsNot Nothing Then parent.SubTypes.Add(entity)
            Next
            Return list
        End Function

        ''' <summary>The first entity of the list with that ID, or Nothing.</summary>
        Private Shared Function FindEntity(ByVal Items As List(Of EntityLevelMetaData), ByVal EntityID As Long) As EntityLevelMetaData
            For Each entity As EntityLevelMetaData In Items
                If entity.ID = EntityID Then Return entity
            Next
            Return Nothing
        End Function
#End Region

    End Class

End Namespace
