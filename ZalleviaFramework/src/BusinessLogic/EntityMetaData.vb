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
        Public ReadOnly Property ID As Long
        Public ReadOnly Property Name As String
        ''' <summary>The name shown to users; the entity's name when none is set.</summary>
        Public ReadOnly Property DisplayName As String
        ''' <summary>The database that holds the entity's table and view (the entities database when none is set).</summary>
        Public ReadOnly Property BaseDatabase As String
        ''' <summary>The table that records are saved to.</summary>
        Public ReadOnly Property BaseTable As String
        ''' <summary>The view (or table) that records are read from.</summary>
        Public ReadOnly Property BaseView As String
        ''' <summary>The field that names a record.</summary>
        Public ReadOnly Property NameField As String
        ''' <summary>The field that orders a sub-type's records ("" when none).</summary>
        Public ReadOnly Property SequenceField As String
        ''' <summary>The ID of the entity this one is a sub-type of; 0 for a top-level entity.</summary>
        Public ReadOnly Property ParentID As Long
        ''' <summary>A procedure that adds records of this entity to a list, instead of the standard one ("" when none).</summary>
        Public ReadOnly Property spAddToList As String
        ''' <summary>True when field permissions (EntityFieldPermissions) apply to this entity.</summary>
        Public ReadOnly Property FieldLevelSecurity As Boolean
        Public ReadOnly Property HelpObject As String
        Public ReadOnly Property HelpUrl As String
        Public ReadOnly Property Fields As New EntityFieldMetaDataList
        ''' <summary>The entities that are sub-types of this one.</summary>
        Public ReadOnly Property SubTypes As New List(Of EntityLevelMetaData)

        Friend Sub New(ByVal Row As DataRow, ByVal EntitiesDatabase As String)
            ID = Number(Row("ID"))
            Name = Text(Row("Name"))
            DisplayName = Text(Row("DisplayName"))
            If DisplayName = "" Then DisplayName = Name
            BaseDatabase = Text(Row("BaseDatabase"))
            If BaseDatabase = "" Then BaseDatabase = EntitiesDatabase
            BaseTable = Text(Row("BaseTable"))
            BaseView = Text(Row("BaseView"))
            If BaseView = "" Then BaseView = BaseTable
            NameField = Text(Row("NameField"))
            SequenceField = Text(Row("SequenceField"))
            ParentID = Number(Row("ParentID"))
            spAddToList = Text(Row("spAddToList"))
            FieldLevelSecurity = Flag(Row("FieldLevelSecurity"))
            HelpObject = Text(Row("HelpObject"))
            HelpUrl = Text(Row("HelpUrl"))
        End Sub

        Public ReadOnly Property IsSubType As Boolean
            Get
                Return ParentID > 0
            End Get
        End Property
    End Class

    ''' <summary>The fields of an entity in their sequence; Item(name) is Nothing for an unknown field.</summary>
    Public Class EntityFieldMetaDataList
        Inherits List(Of EntityFieldMetaData)

        Default Public Overloads ReadOnly Property Item(ByVal FieldName As String) As EntityFieldMetaData
            Get
                Return Find(Function(f) String.Equals(f.Name, FieldName, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
    End Class

    ''' <summary>The metadata of one field (a row of EntityFields). Text members are "" when not set.</summary>
    Public Class EntityFieldMetaData
        Public ReadOnly Property ID As Long
        ''' <summary>The entity the field belongs to.</summary>
        Public ReadOnly Property Entity As EntityLevelMetaData
        Public ReadOnly Property Name As String
        ''' <summary>The name shown to users; the field's name when none is set.</summary>
        Public ReadOnly Property DisplayName As String
        Public ReadOnly Property Description As String
        Public ReadOnly Property HelpText As String
        Public ReadOnly Property Sequence As Integer
        ''' <summary>The SQL type without its size, e.g. "nvarchar", "int", "money", "nvarchar(MAX)".</summary>
        Public ReadOnly Property SQLDataType As String
        Public ReadOnly Property SQLFieldSize As Integer
        Public ReadOnly Property IsRequired As Boolean
        ''' <summary>The value of the field in a new record (text as stored), or Nothing.</summary>
        Public ReadOnly Property DefaultValue As Object
        Public ReadOnly Property Updateable As Boolean
        ''' <summary>False for a virtual field, which is not a column of the entity's table.</summary>
        Public ReadOnly Property InTable As Boolean
        ''' <summary>How the value is edited, e.g. "Email", "WebUrl", "PostalCode", "DateTime".</summary>
        Public ReadOnly Property ExtendedType As String
        Public ReadOnly Property LinkedEntity As String
        Public ReadOnly Property LinkedEntityField As String
        Public ReadOnly Property LinkType As FieldLinkType
        ''' <summary>"Joined" for a field read from the record that JoinForeignKey links to.</summary>
        Public ReadOnly Property VirtualFieldType As String
        Public ReadOnly Property JoinForeignKey As String
        Public ReadOnly Property JoinType As String
        Public ReadOnly Property JoinedEntity As String
        Public ReadOnly Property JoinedField As String
        ''' <summary>In a sub-type, the parent's field whose value this field takes (e.g. "ID").</summary>
        Public ReadOnly Property ParentLinkedValue As String
        Public ReadOnly Property DefaultInView As Boolean
        ''' <summary>The column width in grids; -1 for a width from the field's size.</summary>
        Public ReadOnly Property Width As Integer
        Public ReadOnly Property ValueListType As FieldValueListType
        Public ReadOnly Property GUITypeSingleSelect As FieldGUITypeSingleSelect
        Public ReadOnly Property SupportsMultipleCurrencies As Boolean
        ''' <summary>"Entity.Field" of the field that holds the currency type of this money field.</summary>
        Public ReadOnly Property CurrencyTypeField As String
        Public ReadOnly Property HelpObject As String
        Public ReadOnly Property HelpUrl As String
        ''' <summary>The allowed values (static value lists); empty when there are none.</summary>
        Public ReadOnly Property FieldValues As New List(Of EntityFieldValueMetaData)

        Friend Sub New(ByVal Entity As EntityLevelMetaData, ByVal Row As DataRow)
            Me.Entity = Entity
            ID = Number(Row("ID"))
            Name = Text(Row("Name"))
            DisplayName = Text(Row("DisplayName"))
            If DisplayName = "" Then DisplayName = Name
            Description = Text(Row("Description"))
            HelpText = Text(Row("HelpText"))
            Sequence = CInt(Number(Row("Sequence")))
            SQLDataType = Text(Row("SQLDataType"))
            SQLFieldSize = CInt(Number(Row("SQLFieldSize")))
            IsRequired = Flag(Row("IsRequired"))
            If Not IsDBNull(Row("DefaultValue")) Then DefaultValue = Row("DefaultValue")
            Updateable = Flag(Row("Updateable"))
            InTable = Flag(Row("InTable"))
            ExtendedType = Text(Row("ExtendedType"))
            LinkedEntity = Text(Row("LinkedEntity"))
            LinkedEntityField = Text(Row("LinkedEntityField"))
            LinkType = Member(Of FieldLinkType)(Row("LinkType"))
            VirtualFieldType = Text(Row("VirtualFieldType"))
            JoinForeignKey = Text(Row("JoinForeignKey"))
            JoinType = Text(Row("JoinType"))
            JoinedEntity = Text(Row("JoinedEntity"))
            JoinedField = Text(Row("JoinedField"))
            ParentLinkedValue = Text(Row("ParentLinkedValue"))
            DefaultInView = Flag(Row("DefaultInView"))
            Width = If(IsDBNull(Row("Width")), -1, CInt(Row("Width")))
            ValueListType = Member(Of FieldValueListType)(Row("ValueListType"))
            GUITypeSingleSelect = Member(Of FieldGUITypeSingleSelect)(Row("GUITypeSingleSelect"))
            SupportsMultipleCurrencies = Flag(Row("SupportsMultipleCurrencies"))
            CurrencyTypeField = Text(Row("CurrencyTypeField"))
            HelpObject = Text(Row("HelpObject"))
            HelpUrl = Text(Row("HelpUrl"))
        End Sub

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

        ''' <summary>The display name in the given culture, else the display name.</summary>
        Public Function DisplayNameWithCulture(ByVal CultureID As Long, ByVal Credentials As UserCredentials) As String
            Return If(CultureUtility.GetCultureLocal(DisplayName, CultureID, Credentials), DisplayName)
        End Function
    End Class

    ''' <summary>One allowed value of a field.</summary>
    Public Class EntityFieldValueMetaData
        Public ReadOnly Property Value As Object
        ''' <summary>The text shown for the value; the value itself when none is set.</summary>
        Public ReadOnly Property Description As String

        Friend Sub New(ByVal Row As DataRow)
            Value = Text(Row("Value"))
            Description = Text(Row("Description"))
            If Description = "" Then Description = CStr(Value)
        End Sub
    End Class

    ''' <summary>
    ''' The entity metadata of each database, read once from Entities, EntityFields and EntityFieldValues and shared
    ''' by the whole process.
    ''' </summary>
    Public NotInheritable Class MetadataSingleton
        Public Shared ReadOnly Property Instance As New MetadataSingleton
        Private ReadOnly m_Entities As New MetadataStore(Of List(Of EntityLevelMetaData))(AddressOf Load)

        Private Sub New()
        End Sub

        ''' <summary>The entity's metadata (name in any case), or Nothing for an unknown entity.</summary>
        Public Function EntityMetaData(ByVal EntityName As String, ByVal Credentials As UserCredentials) As EntityLevelMetaData
            If EntityName Is Nothing Then Return Nothing
            Return Entities(Credentials).Find(Function(e) String.Equals(e.Name, EntityName.Trim(), StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>The entity's metadata, or Nothing for an unknown ID.</summary>
        Public Function EntityMetaData(ByVal EntityID As Long, ByVal Credentials As UserCredentials) As EntityLevelMetaData
            Return Entities(Credentials).Find(Function(e) e.ID = EntityID)
        End Function

        ''' <summary>Every entity of the user's database, by ID.</summary>
        Friend Function Entities(ByVal Credentials As UserCredentials) As List(Of EntityLevelMetaData)
            Return m_Entities.Get(Credentials)
        End Function

        Private Shared Function Load(ByVal Credentials As UserCredentials) As List(Of EntityLevelMetaData)
            Dim da As New DataAction(Credentials)
            Dim db As String = Credentials.EntitiesDatabase
            Dim list As New List(Of EntityLevelMetaData)
            For Each row As DataRow In da.GetDataTable("SELECT * FROM " & db & "..Entities ORDER BY ID").Rows
                list.Add(New EntityLevelMetaData(row, db))
            Next
            Dim values As DataTable = da.GetDataTable("SELECT * FROM " & db & "..EntityFieldValues ORDER BY EntityFieldID, Sequence")
            For Each row As DataRow In da.GetDataTable("SELECT * FROM " & db & "..EntityFields ORDER BY EntityID, Sequence").Rows
                Dim entity As EntityLevelMetaData = list.Find(Function(e) e.ID = Number(row("EntityID")))
                If entity Is Nothing Then Continue For
                Dim field As New EntityFieldMetaData(entity, row)
                For Each value As DataRow In values.Select("EntityFieldID = " & field.ID, "Sequence")
                    field.FieldValues.Add(New EntityFieldValueMetaData(value))
                Next
                entity.Fields.Add(field)
            Next
            For Each entity As EntityLevelMetaData In list
                Dim parent As EntityLevelMetaData = list.Find(Function(e) e.ID = entity.ParentID)
                If parent IsNot Nothing Then parent.SubTypes.Add(entity)
            Next
            Return list
        End Function
    End Class

End Namespace
