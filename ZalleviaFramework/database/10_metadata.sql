-- Metadata of the entities database: entities, their fields, field values, permissions, currency types,
-- culture strings, commands and the object repository, with seed rows for the sample entities.
-- Conventions: every entity table has an identity key column named ID; a NULL BaseDatabase means the entities
-- database; ParentID > 0 makes an entity a sub-type of that entity; LinkType, ValueListType and
-- GUITypeSingleSelect hold enum member names; UserID 0 in a permission row means every user.

CREATE TABLE Entities (ID int IDENTITY(1,1) PRIMARY KEY, Name nvarchar(100) NOT NULL, DisplayName nvarchar(100) NULL,
  Description nvarchar(400) NULL, BaseDatabase nvarchar(100) NULL, BaseTable nvarchar(100) NULL, BaseView nvarchar(100) NULL,
  NameField nvarchar(100) NULL, SequenceField nvarchar(100) NULL, ParentID int NOT NULL DEFAULT 0,
  spAddToList nvarchar(200) NULL, FieldLevelSecurity bit NOT NULL DEFAULT 0, HelpObject nvarchar(200) NULL, HelpUrl nvarchar(400) NULL)
GO

CREATE VIEW vwEntities AS SELECT ID, Name, DisplayName, Description, BaseDatabase, BaseTable, BaseView, NameField, ParentID FROM Entities
GO

CREATE TABLE EntityFields (ID int IDENTITY(1,1) PRIMARY KEY, EntityID int NOT NULL, Name nvarchar(100) NOT NULL,
  DisplayName nvarchar(100) NULL, Description nvarchar(400) NULL, HelpText nvarchar(400) NULL, Sequence int NOT NULL DEFAULT 0,
  SQLDataType nvarchar(50) NOT NULL DEFAULT 'nvarchar', SQLFieldSize int NOT NULL DEFAULT 0, IsRequired bit NOT NULL DEFAULT 0,
  DefaultValue nvarchar(200) NULL, Updateable bit NOT NULL DEFAULT 1, InTable bit NOT NULL DEFAULT 1, ExtendedType nvarchar(50) NULL,
  LinkedEntity nvarchar(100) NULL, LinkedEntityField nvarchar(100) NULL, LinkType nvarchar(20) NULL,
  VirtualFieldType nvarchar(20) NULL, JoinForeignKey nvarchar(100) NULL, JoinType nvarchar(20) NULL, JoinedEntity nvarchar(100) NULL,
  JoinedField nvarchar(100) NULL, ParentLinkedValue nvarchar(100) NULL, DefaultInView bit NOT NULL DEFAULT 1, Width int NULL,
  ValueListType nvarchar(30) NULL, GUITypeSingleSelect nvarchar(20) NULL, SupportsMultipleCurrencies bit NOT NULL DEFAULT 0,
  CurrencyTypeField nvarchar(200) NULL, HelpObject nvarchar(200) NULL, HelpUrl nvarchar(400) NULL)
GO

CREATE TABLE EntityFieldValues (ID int IDENTITY(1,1) PRIMARY KEY, EntityFieldID int NOT NULL, Sequence int NOT NULL DEFAULT 0,
  Value nvarchar(200) NOT NULL, Description nvarchar(200) NULL)
GO

CREATE TABLE EntityPermissions (ID int IDENTITY(1,1) PRIMARY KEY, EntityID int NOT NULL, UserID int NOT NULL DEFAULT 0,
  CanCreate bit NOT NULL DEFAULT 0, CanRead bit NOT NULL DEFAULT 0, CanEdit bit NOT NULL DEFAULT 0, CanDelete bit NOT NULL DEFAULT 0,
  AllowInPlaceEditing bit NOT NULL DEFAULT 0)
GO

CREATE TABLE EntityFieldPermissions (ID int IDENTITY(1,1) PRIMARY KEY, EntityID int NOT NULL, FieldName nvarchar(100) NOT NULL,
  UserID int NOT NULL DEFAULT 0, CanRead bit NOT NULL DEFAULT 1, CanEdit bit NOT NULL DEFAULT 1, InPlaceEdit bit NOT NULL DEFAULT 1)
GO

CREATE TABLE CurrencyTypes (ID int IDENTITY(1,1) PRIMARY KEY, Name nvarchar(50) NOT NULL, Symbol nvarchar(10) NULL,
  FormatString nvarchar(50) NOT NULL)
GO

CREATE TABLE CultureStrings (ID int IDENTITY(1,1) PRIMARY KEY, Name nvarchar(400) NOT NULL, Description nvarchar(400) NULL)
GO

CREATE TABLE CultureStringValues (ID int IDENTITY(1,1) PRIMARY KEY, CultureStringID int NOT NULL, CultureID int NOT NULL,
  Value nvarchar(400) NOT NULL)
GO

CREATE TABLE Commands (ID int IDENTITY(1,1) PRIMARY KEY, Name nvarchar(100) NOT NULL, Description nvarchar(400) NULL,
  CultureStringID int NOT NULL DEFAULT 0, ToolTipCultureStringID int NOT NULL DEFAULT 0)
GO

CREATE TABLE RepositoryObjects (ID int IDENTITY(1,1) PRIMARY KEY, Name nvarchar(200) NOT NULL, FileName nvarchar(260) NULL,
  Description nvarchar(400) NULL, IsBinary bit NOT NULL DEFAULT 0, Content nvarchar(MAX) NULL)
GO

-- Sample business tables.
CREATE TABLE Companies (ID int IDENTITY(1,1) PRIMARY KEY, Name nvarchar(100) NOT NULL, WebSite nvarchar(200) NULL, ScriptID int NULL)
GO

CREATE TABLE Contacts (ID int IDENTITY(1,1) PRIMARY KEY, Name nvarchar(100) NOT NULL, Email nvarchar(100) NULL,
  ContactType nvarchar(20) NULL, CompanyID int NULL, PostalCode nvarchar(10) NULL, City nvarchar(50) NULL, State nvarchar(50) NULL,
  County nvarchar(50) NULL, USCongress nvarchar(10) NULL, PhoneAreaCode nvarchar(10) NULL, Country nvarchar(50) NULL, CurrencyTypeID int NULL, CreditLimit money NULL, Birthday datetime NULL, IsActive bit NOT NULL DEFAULT 1)
GO

CREATE TABLE ContactPhones (ID int IDENTITY(1,1) PRIMARY KEY, ContactID int NOT NULL, Sequence int NOT NULL DEFAULT 0,
  PhoneType nvarchar(20) NULL, Number nvarchar(30) NOT NULL)
GO

-- Entity IDs: 1-49 framework and samples of this file; the other files take their own ranges.
INSERT INTO Entities (ID, Name, DisplayName, BaseTable, BaseView, NameField, SequenceField, ParentID, FieldLevelSecurity, HelpObject, HelpUrl) VALUES
  (1, 'Entities', 'Entity', 'Entities', 'vwEntities', 'Name', NULL, 0, 0, NULL, NULL),
  (2, 'EntityFields', 'Entity Field', 'EntityFields', 'EntityFields', 'Name', 'Sequence', 0, 0, NULL, NULL),
  (3, 'Companies', 'Company', 'Companies', 'Companies', 'Name', NULL, 0, 0, NULL, NULL),
  (4, 'Contacts', 'Contact', 'Contacts', 'Contacts', 'Name', NULL, 0, 0, 'ContactsHelp.htm', 'contacts'),
  (5, 'Contact Phones', 'Contact Phone', 'ContactPhones', 'ContactPhones', 'Number', 'Sequence', 4, 1, NULL, NULL),
  (6, 'Currency Types', 'Currency Type', 'CurrencyTypes', 'CurrencyTypes', 'Name', NULL, 0, 0, NULL, NULL),
  (7, 'Notes', 'Note', 'Notes', 'vwNotes', 'Subject', NULL, 0, 0, NULL, NULL),
  (8, 'Lists', 'List', 'Lists', 'vwLists', 'Name', NULL, 0, 0, NULL, NULL),
  (9, 'Scripts', 'Script', 'Scripts', 'Scripts', 'Name', NULL, 0, 0, NULL, NULL),
  (10, 'Script Types', 'Script Type', 'ScriptTypes', 'vwScriptTypes', 'Name', NULL, 0, 0, NULL, NULL),
  (11, 'Script Languages', 'Script Language', 'ScriptLanguages', 'vwScriptLanguages', 'Name', NULL, 0, 0, NULL, NULL),
  (12, 'Wizards', 'Wizard', 'Wizards', 'Wizards', 'Name', NULL, 0, 0, NULL, NULL),
  (13, 'UserValues', 'User Value', 'UserValues', 'vwUserValues', 'Name', NULL, 0, 0, NULL, NULL)
GO

-- Key fields: identity, not updateable, hidden in grids.
INSERT INTO EntityFields (ID, EntityID, Sequence, Name, DisplayName, SQLDataType, SQLFieldSize, Updateable, DefaultInView) VALUES
  (1, 1, 0, 'ID', 'ID', 'int', 4, 0, 0), (20, 2, 0, 'ID', 'ID', 'int', 4, 0, 0), (40, 3, 0, 'ID', 'ID', 'int', 4, 0, 0),
  (50, 4, 0, 'ID', 'ID', 'int', 4, 0, 0), (70, 5, 0, 'ID', 'ID', 'int', 4, 0, 0), (80, 6, 0, 'ID', 'ID', 'int', 4, 0, 0),
  (90, 7, 0, 'ID', 'ID', 'int', 4, 0, 0), (100, 8, 0, 'ID', 'ID', 'int', 4, 0, 0), (110, 9, 0, 'ID', 'ID', 'int', 4, 0, 0),
  (120, 10, 0, 'ID', 'ID', 'int', 4, 0, 0), (130, 11, 0, 'ID', 'ID', 'int', 4, 0, 0), (140, 12, 0, 'ID', 'ID', 'int', 4, 0, 0),
  (150, 13, 0, 'ID', 'ID', 'int', 4, 0, 0)
GO

-- Plain fields.
INSERT INTO EntityFields (ID, EntityID, Sequence, Name, DisplayName, SQLDataType, SQLFieldSize, IsRequired, HelpText) VALUES
  (2, 1, 1, 'Name', 'Name', 'nvarchar', 100, 1, 'The entity''s unique name.'),
  (3, 1, 2, 'DisplayName', 'Display Name', 'nvarchar', 100, 0, 'The name shown to users.'),
  (4, 1, 3, 'ParentID', 'Parent Entity', 'int', 4, 0, 'The entity this sub-type belongs to; 0 for none.'),
  (21, 2, 1, 'EntityID', 'Entity', 'int', 4, 1, 'The entity of the field.'),
  (22, 2, 2, 'Name', 'Name', 'nvarchar', 100, 1, 'The column name.'),
  (23, 2, 3, 'DisplayName', 'Display Name', 'nvarchar', 100, 0, NULL),
  (24, 2, 4, 'SQLDataType', 'SQL Data Type', 'nvarchar', 50, 1, NULL),
  (25, 2, 5, 'SQLFieldSize', 'SQL Field Size', 'int', 4, 0, NULL),
  (26, 2, 6, 'LinkedEntity', 'Linked Entity', 'nvarchar', 100, 0, NULL),
  (27, 2, 7, 'LinkedEntityField', 'Linked Entity Field', 'nvarchar', 100, 0, NULL),
  (28, 2, 8, 'LinkType', 'Link Type', 'nvarchar', 20, 0, NULL),
  (29, 2, 9, 'ExtendedType', 'Extended Type', 'nvarchar', 50, 0, NULL),
  (30, 2, 10, 'Sequence', 'Sequence', 'int', 4, 0, NULL),
  (41, 3, 1, 'Name', 'Company Name', 'nvarchar', 100, 1, 'The company''s registered name.'),
  (51, 4, 1, 'Name', 'Name', 'nvarchar', 100, 1, 'The contact''s full name.'),
  (55, 4, 6, 'City', 'City', 'nvarchar', 50, 0, NULL),
  (56, 4, 7, 'State', 'State', 'nvarchar', 50, 0, NULL),
  (57, 4, 8, 'Country', 'Country', 'nvarchar', 50, 0, NULL),
  (74, 5, 3, 'Number', 'Number', 'nvarchar', 30, 1, 'The phone number.'),
  (81, 6, 1, 'Name', 'Name', 'nvarchar', 50, 1, 'The currency''s code, e.g. USD.'),
  (82, 6, 2, 'Symbol', 'Symbol', 'nvarchar', 10, 0, NULL),
  (83, 6, 3, 'FormatString', 'Format', 'nvarchar', 50, 1, 'The number format of amounts in this currency.'),
  (91, 7, 1, 'Subject', 'Subject', 'nvarchar', 200, 1, NULL),
  (92, 7, 2, 'ParentID', 'Reply To', 'int', 4, 0, NULL),
  (93, 7, 3, 'SourceEntityID', 'Source Entity', 'int', 4, 0, NULL),
  (94, 7, 4, 'SourceRecordID', 'Source Record', 'int', 4, 0, NULL),
  (101, 8, 1, 'Name', 'Name', 'nvarchar', 100, 1, NULL),
  (102, 8, 2, 'Description', 'Description', 'nvarchar', 400, 0, NULL),
  (103, 8, 3, 'EntityID', 'Entity', 'int', 4, 0, NULL),
  (104, 8, 4, 'ListTypeID', 'List Type', 'int', 4, 0, NULL),
  (111, 9, 1, 'Name', 'Name', 'nvarchar', 100, 1, NULL),
  (112, 9, 2, 'ScriptText', 'Script', 'nvarchar(MAX)', 0, 0, NULL),
  (113, 9, 3, 'ScriptTypeID', 'Script Type', 'int', 4, 0, NULL),
  (114, 9, 4, 'ScriptLanguageID', 'Script Language', 'int', 4, 0, NULL),
  (121, 10, 1, 'Name', 'Name', 'nvarchar', 100, 1, NULL),
  (122, 10, 2, 'ExampleCode', 'Example Code', 'nvarchar(MAX)', 0, 0, NULL),
  (131, 11, 1, 'Name', 'Name', 'nvarchar', 50, 1, NULL),
  (132, 11, 2, 'XMLSchemaObject', 'Language Definition', 'nvarchar', 200, 0, NULL),
  (141, 12, 1, 'Name', 'Name', 'nvarchar', 100, 1, NULL),
  (151, 13, 1, 'UserID', 'User', 'int', 4, 1, NULL),
  (152, 13, 2, 'ApplicationID', 'Application', 'int', 4, 0, NULL),
  (153, 13, 3, 'Sequence', 'Sequence', 'int', 4, 0, NULL),
  (154, 13, 4, 'Name', 'Name', 'nvarchar', 100, 1, NULL),
  (155, 13, 5, 'Value', 'Value', 'nvarchar', 255, 0, NULL),
  (156, 13, 6, 'TextValue', 'Text Value', 'ntext', 0, 0, NULL)
GO

-- Fields with an extended type or a default value.
INSERT INTO EntityFields (ID, EntityID, Sequence, Name, DisplayName, SQLDataType, SQLFieldSize, ExtendedType, DefaultValue, HelpText) VALUES
  (42, 3, 2, 'WebSite', 'Web Site', 'nvarchar', 200, 'WebUrl', NULL, 'The company''s home page.'),
  (52, 4, 2, 'Email', 'E-mail', 'nvarchar', 100, 'Email', NULL, 'The contact''s e-mail address.'),
  (54, 4, 5, 'PostalCode', 'Postal Code', 'nvarchar', 10, 'PostalCode', NULL, 'Filling it in looks up the city, state and country.'),
  (60, 4, 11, 'Birthday', 'Birthday', 'datetime', 8, 'DateTime', NULL, NULL),
  (61, 4, 12, 'IsActive', 'Active', 'bit', 1, NULL, '1', NULL)
GO

-- Fields with a list of values.
INSERT INTO EntityFields (ID, EntityID, Sequence, Name, DisplayName, SQLDataType, SQLFieldSize, DefaultValue, ValueListType, GUITypeSingleSelect) VALUES
  (53, 4, 3, 'ContactType', 'Type', 'nvarchar', 20, 'Customer', 'StaticFieldValues', 'COMBO'),
  (73, 5, 2, 'PhoneType', 'Type', 'nvarchar', 20, 'Work', 'StaticFieldValues', 'COMBO')
GO

-- Links to other entities (foreign keys), the sub-type's link to its parent and its sequence.
INSERT INTO EntityFields (ID, EntityID, Sequence, Name, DisplayName, SQLDataType, SQLFieldSize, IsRequired, DefaultInView, LinkedEntity, LinkedEntityField, LinkType, ParentLinkedValue) VALUES
  (58, 4, 4, 'CompanyID', 'Company', 'int', 4, 0, 0, 'Companies', 'ID', 'NoLink', NULL),
  (59, 4, 9, 'CurrencyTypeID', 'Currency', 'int', 4, 0, 0, 'Currency Types', 'ID', 'NoLink', NULL),
  (71, 5, 0, 'ContactID', 'Contact', 'int', 4, 1, 0, 'Contacts', 'ID', 'NoLink', 'ID'),
  (72, 5, 1, 'Sequence', 'Sequence', 'int', 4, 0, 0, NULL, NULL, NULL, NULL)
GO

-- Money in the contact's currency.
INSERT INTO EntityFields (ID, EntityID, Sequence, Name, DisplayName, SQLDataType, SQLFieldSize, SupportsMultipleCurrencies, CurrencyTypeField) VALUES
  (62, 4, 10, 'CreditLimit', 'Credit Limit', 'money', 8, 1, 'Contacts.CurrencyTypeID')
GO

-- Joined (virtual) fields: read from the linked record, never saved.
INSERT INTO EntityFields (ID, EntityID, Sequence, Name, DisplayName, SQLDataType, SQLFieldSize, Updateable, InTable, VirtualFieldType, JoinForeignKey, JoinType, JoinedEntity, JoinedField) VALUES
  (63, 4, 13, 'CompanyID_Name', 'Company Name', 'nvarchar', 100, 0, 0, 'Joined', 'CompanyID', 'LEFT', 'Companies', 'Name'),
  (64, 4, 14, 'CurrencyTypeID_Name', 'Currency', 'nvarchar', 50, 0, 0, 'Joined', 'CurrencyTypeID', 'LEFT', 'Currency Types', 'Name')
GO

INSERT INTO EntityFieldValues (EntityFieldID, Sequence, Value, Description) VALUES
  (53, 1, 'Customer', 'Customer'), (53, 2, 'Supplier', 'Supplier'), (53, 3, 'Partner', 'Business partner'),
  (73, 1, 'Home', 'Home'), (73, 2, 'Work', 'Work'), (73, 3, 'Mobile', 'Mobile phone')
GO

-- Everyone may do everything, except: user 2 may not delete contacts; currency types are read-only
GO
-- nobody edits contact phone numbers in the grid.
INSERT INTO EntityPermissions (EntityID, UserID, CanCreate, CanRead, CanEdit, CanDelete, AllowInPlaceEditing) VALUES
  (1, 0, 1, 1, 1, 1, 0), (2, 0, 1, 1, 1, 1, 0), (3, 0, 1, 1, 1, 1, 1), (4, 0, 1, 1, 1, 1, 1), (4, 2, 1, 1, 1, 0, 1),
  (5, 0, 1, 1, 1, 1, 1), (6, 0, 0, 1, 0, 0, 0), (7, 0, 1, 1, 1, 1, 0), (8, 0, 1, 1, 1, 1, 0), (9, 0, 1, 1, 1, 1, 0),
  (10, 0, 1, 1, 1, 1, 0), (11, 0, 1, 1, 1, 1, 0), (12, 0, 1, 1, 1, 1, 0), (13, 0, 1, 1, 1, 1, 0)
GO

INSERT INTO EntityFieldPermissions (EntityID, FieldName, UserID, CanRead, CanEdit, InPlaceEdit) VALUES
  (5, 'Number', 0, 1, 1, 0)
GO

INSERT INTO CurrencyTypes (ID, Name, Symbol, FormatString) VALUES
  (1, 'USD', '$', '$#,##0.00'), (2, 'EUR', '€', '#,##0.00 €'), (3, 'JPY', '¥', '¥#,##0')
GO

INSERT INTO Companies (ID, Name, WebSite) VALUES (1, 'Northwind Traders', 'http://northwind.example.com'), (2, 'Contoso Ltd', NULL)
GO

INSERT INTO Contacts (ID, Name, Email, ContactType, CompanyID, PostalCode, City, State, Country, CurrencyTypeID, CreditLimit, Birthday, IsActive) VALUES
  (1, 'Ann Smith', 'ann.smith@example.com', 'Customer', 1, '98052', 'Redmond', 'WA', 'USA', 1, 5000, '1980-04-12', 1),
  (2, 'Bruno Weber', 'bruno@example.com', 'Supplier', 2, NULL, 'Berlin', NULL, 'Germany', 2, 1200.5, NULL, 1),
  (3, 'Chen Li', NULL, 'Partner', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0)
GO

INSERT INTO ContactPhones (ContactID, Sequence, PhoneType, Number) VALUES
  (1, 1, 'Work', '425-555-0100'), (1, 2, 'Mobile', '425-555-0199'), (2, 1, 'Work', '+49 30 5550 1234')
GO

-- Culture IDs are Windows LCIDs: 1033 English (US), 3082 Spanish (Spain), 1031 German.
INSERT INTO CultureStrings (ID, Name) VALUES
  (1, 'Sa&ve'), (2, '&Save and Close'), (3, 'Save and &New'), (4, '&Print'), (5, '&Find'), (6, '&Close'), (7, 'Delete Record'),
  (8, '&Record History'), (9, 'Show Changes Since Last Save'), (10, 'Revert To Saved'), (11, 'Show Dependencies'),
  (12, 'New From Template'), (13, 'Save As Template'), (14, 'Save As Pending'), (15, '&Clone'), (16, 'Add To List'),
  (17, 'Notes'), (18, '&Help'), (19, 'Show Alerts'), (20, 'Save the record'), (21, 'Name'), (22, 'Company')
GO

INSERT INTO CultureStringValues (CultureStringID, CultureID, Value) VALUES
  (1, 3082, '&Guardar'), (2, 3082, 'Guardar y &cerrar'), (3, 3082, 'Guardar y &nuevo'), (4, 3082, '&Imprimir'),
  (5, 3082, '&Buscar'), (6, 3082, 'C&errar'), (7, 3082, 'Eliminar registro'), (8, 3082, '&Historial'),
  (9, 3082, 'Mostrar cambios desde el último guardado'), (10, 3082, 'Volver a lo guardado'), (11, 3082, 'Mostrar dependencias'),
  (12, 3082, 'Nuevo desde plantilla'), (13, 3082, 'Guardar como plantilla'), (14, 3082, 'Guardar como pendiente'),
  (15, 3082, '&Clonar'), (16, 3082, 'Agregar a lista'),
  (17, 3082, 'Notas'), (18, 3082, 'Ay&uda'), (19, 3082, 'Mostrar alertas'),
  (20, 3082, 'Guardar el registro'), (21, 3082, 'Nombre'), (22, 3082, 'Empresa'),
  (1, 1031, '&Speichern'), (22, 1031, 'Firma')
GO

INSERT INTO Commands (ID, Name, CultureStringID, ToolTipCultureStringID) VALUES
  (1, 'DATACONTROL_SAVE', 1, 20), (2, 'DATACONTROL_SAVE_AND_CLOSE', 2, 0), (3, 'DATACONTROL_SAVE_AND_NEW', 3, 0),
  (4, 'DATACONTROL_PRINT', 4, 0), (5, 'DATACONTROL_FIND', 5, 0), (6, 'DATACONTROL_CLOSE', 6, 0),
  (7, 'DATACONTROL_DELETE_RECORD', 7, 0), (8, 'DATACONTROL_RECORD_HISTORY', 8, 0),
  (9, 'DATACONTROL_SHOW_CHANGES_SINCE_LAST_SAVE', 9, 0), (10, 'DATACONTROL_REVERT_TO_SAVED', 10, 0),
  (11, 'DATACONTROL_SHOW_DEPENDENCIES', 11, 0), (12, 'DATACONTROL_NEW_FROM_TEMPLATE', 12, 0),
  (13, 'DATACONTROL_SAVE_AS_TEMPLATE', 13, 0), (14, 'DATACONTROL_SAVE_AS_PENDING', 14, 0), (15, 'DATACONTROL_CLONE', 15, 0),
  (16, 'DATACONTROL_ADD_TO_LIST', 16, 0), (17, 'DATACONTROL_NOTES', 17, 0), (18, 'DATACONTROL_HELP', 18, 0),
  (19, 'DATACONTROL_SHOW_ALERTS', 19, 0)
GO

INSERT INTO RepositoryObjects (ID, Name, FileName, Description, IsBinary, Content) VALUES
  (1, 'ContactsHelp.htm', 'ContactsHelp.htm', 'Help for the Contacts form', 0,
   '<html><head><title>Contacts</title></head><body><h1><a name="contacts">Contacts</a></h1><p>A contact is a person you do business with. Enter the name, e-mail and postal code; the city, state and country are filled in from the postal code.</p></body></html>')
GO
