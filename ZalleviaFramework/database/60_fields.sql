-- Field controls: the countries and postal codes that the postal-code look-up reads (AddressInfo, ZalleviaPostalCode),
-- the extended types that make the contacts' address fields take the looked-up values, and a sample entity, Documents
-- (140), whose fields take a file, a folder, a repository object, a password, a category from a list of values read
-- afresh each time (spGetEntFieldValByName) and a rich text. Field IDs 14001-14099.

-- Name is how records write the country (as Contacts.Country); ISOCode its two-letter ISO 3166 code.
CREATE TABLE Countries (ID int IDENTITY(1,1) PRIMARY KEY, Name nvarchar(50) NOT NULL, ISOCode nvarchar(2) NOT NULL)
GO

-- One row per place that a postal code stands for; a code may stand for several places, in one or more countries.
CREATE TABLE PostalCodes (ID int IDENTITY(1,1) PRIMARY KEY, PostalCode nvarchar(10) NOT NULL, ISOCode nvarchar(2) NOT NULL,
  City nvarchar(50) NOT NULL, State nvarchar(10) NULL, StateName nvarchar(50) NULL, AreaCode nvarchar(10) NULL,
  County nvarchar(50) NULL, CountyFIPS nvarchar(5) NULL, StateFIPS nvarchar(2) NULL, Latitude nvarchar(12) NULL,
  Longitude nvarchar(12) NULL, TimeZone nvarchar(20) NULL, DaylightSaving nvarchar(1) NULL, Elevation nvarchar(10) NULL,
  USCongress nvarchar(10) NULL)
GO

INSERT INTO Countries (Name, ISOCode) VALUES ('USA', 'US'), ('Canada', 'CA'), ('Germany', 'DE'), ('United Kingdom', 'GB')
GO

INSERT INTO PostalCodes (PostalCode, ISOCode, City, State, StateName, AreaCode, County, CountyFIPS, StateFIPS, Latitude, Longitude, TimeZone, DaylightSaving, Elevation, USCongress) VALUES
  ('98052', 'US', 'Redmond', 'WA', 'Washington', '425', 'King', '033', '53', '47.6740', '-122.1215', 'Pacific', 'Y', '15', 'WA-01'),
  ('98004', 'US', 'Bellevue', 'WA', 'Washington', '425', 'King', '033', '53', '47.6144', '-122.2048', 'Pacific', 'Y', '30', 'WA-09'),
  ('98033', 'US', 'Kirkland', 'WA', 'Washington', '425', 'King', '033', '53', '47.6815', '-122.2087', 'Pacific', 'Y', '20', 'WA-01'),
  ('10115', 'US', 'New York', 'NY', 'New York', '212', 'New York', '061', '36', '40.8106', '-73.9625', 'Eastern', 'Y', '10', 'NY-13'),
  ('10115', 'DE', 'Berlin', 'BE', 'Berlin', '030', 'Berlin', NULL, NULL, '52.5323', '13.3846', 'CET', 'Y', '34', NULL),
  ('80331', 'DE', 'München', 'BY', 'Bayern', '089', 'München', NULL, NULL, '48.1372', '11.5755', 'CET', 'Y', '519', NULL),
  ('K1A 0B1', 'CA', 'Ottawa', 'ON', 'Ontario', '613', 'Ottawa', NULL, NULL, '45.4215', '-75.6972', 'Eastern', 'Y', '70', NULL),
  ('SW1A 1AA', 'GB', 'London', 'ENG', 'England', '020', 'Greater London', NULL, NULL, '51.5010', '-0.1416', 'GMT', 'Y', '5', NULL)
GO

-- The contact's address fields take the place of its postal code.
UPDATE EntityFields SET ExtendedType = 'City' WHERE ID = 55
GO
UPDATE EntityFields SET ExtendedType = 'State' WHERE ID = 56
GO
UPDATE EntityFields SET ExtendedType = 'Country' WHERE ID = 57
GO
UPDATE EntityFields SET ExtendedType = 'County' WHERE ID = 501
GO
UPDATE EntityFields SET ExtendedType = 'USCongress' WHERE ID = 502
GO
UPDATE EntityFields SET ExtendedType = 'AreaCode' WHERE ID = 503
GO


CREATE TABLE Documents (ID int IDENTITY(1,1) PRIMARY KEY, Title nvarchar(100) NOT NULL, FilePath nvarchar(260) NULL,
  Folder nvarchar(260) NULL, Template nvarchar(200) NULL, OpenPassword nvarchar(50) NULL, Category nvarchar(50) NULL,
  Body nvarchar(MAX) NULL)
GO

INSERT INTO Entities (ID, Name, DisplayName, BaseTable, BaseView, NameField, SequenceField, ParentID, FieldLevelSecurity, HelpObject, HelpUrl) VALUES
  (140, 'Documents', 'Document', 'Documents', 'Documents', 'Title', NULL, 0, 0, NULL, NULL)
GO

INSERT INTO EntityFields (ID, EntityID, Sequence, Name, DisplayName, SQLDataType, SQLFieldSize, IsRequired, Updateable, ExtendedType, DefaultInView, HelpText) VALUES
  (14001, 140, 0, 'ID', 'ID', 'int', 4, 0, 0, NULL, 0, NULL),
  (14002, 140, 1, 'Title', 'Title', 'nvarchar', 100, 1, 1, NULL, 1, 'The document''s title.'),
  (14003, 140, 2, 'FilePath', 'File', 'nvarchar', 260, 0, 1, 'File', 1, 'The file the document is kept in.'),
  (14004, 140, 3, 'Folder', 'Folder', 'nvarchar', 260, 0, 1, 'File Folder', 1, 'The folder that copies are saved to.'),
  (14005, 140, 4, 'Template', 'Template', 'nvarchar', 200, 0, 1, 'RepositoryObject', 1, 'The repository object the document was made from.'),
  (14006, 140, 5, 'OpenPassword', 'Password', 'nvarchar', 50, 0, 1, 'Password', 0, 'The password that opens the file.'),
  (14007, 140, 7, 'Body', 'Text', 'nvarchar(MAX)', 0, 0, 1, NULL, 0, 'The document''s text, with its formatting.')
GO

INSERT INTO EntityFields (ID, EntityID, Sequence, Name, DisplayName, SQLDataType, SQLFieldSize, ValueListType, HelpText) VALUES
  (14008, 140, 6, 'Category', 'Category', 'nvarchar', 50, 'DynamicFieldValues', 'What kind of document it is.')
GO

INSERT INTO EntityFieldValues (EntityFieldID, Sequence, Value, Description) VALUES
  (14008, 1, 'Letter', 'Letter'), (14008, 2, 'Contract', 'Contract'), (14008, 3, 'Invoice', 'Invoice')
GO

INSERT INTO EntityPermissions (EntityID, UserID, CanCreate, CanRead, CanEdit, CanDelete, AllowInPlaceEditing) VALUES (140, 0, 1, 1, 1, 1, 0)
GO

INSERT INTO Documents (ID, Title, FilePath, Folder, Template, OpenPassword, Category, Body) VALUES
  (1, 'Welcome letter', '/tmp/welcome-letter.rtf', '/tmp', 'ContactsHelp.htm', 'secret', 'Letter',
   '{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\f0\fs20 Dear Ann,\par Welcome to {\b Northwind Traders}.\par}')
GO

-- The Documents record form (40_forms.sql): a text box for each field, the category in a combo box and the text in a
-- rich text box.
INSERT INTO FormTemplateComponents (ID, EntityID, Sequence, ParentID, Name, TypeName, X, Y, Width, Height) VALUES
  (14001, 140, 1, 0, 'txtTitle', 'Zallevia.Framework.WindowsControls.ZalleviaTextBox', 8, 12, 420, 22),
  (14002, 140, 2, 0, 'txtFilePath', 'Zallevia.Framework.WindowsControls.ZalleviaTextBox', 8, 38, 420, 22),
  (14003, 140, 3, 0, 'txtFolder', 'Zallevia.Framework.WindowsControls.ZalleviaTextBox', 8, 64, 420, 22),
  (14004, 140, 4, 0, 'txtTemplate', 'Zallevia.Framework.WindowsControls.ZalleviaTextBox', 8, 90, 420, 22),
  (14005, 140, 5, 0, 'txtPassword', 'Zallevia.Framework.WindowsControls.ZalleviaTextBox', 8, 116, 420, 22),
  (14006, 140, 6, 0, 'cboCategory', 'Zallevia.Framework.WindowsControls.ZalleviaComboBox', 8, 142, 320, 22),
  (14007, 140, 7, 0, 'rtbBody', 'Zallevia.Framework.WindowsControls.ZalleviaRichTextBox', 8, 170, 620, 300)
GO

INSERT INTO FormTemplateProperties (ComponentID, Name, Value) VALUES
  (14001, 'FieldName', 'Title'), (14001, 'LabelWidth', '80'), (14002, 'FieldName', 'FilePath'), (14002, 'LabelWidth', '80'),
  (14003, 'FieldName', 'Folder'), (14003, 'LabelWidth', '80'), (14004, 'FieldName', 'Template'), (14004, 'LabelWidth', '80'),
  (14005, 'FieldName', 'OpenPassword'), (14005, 'LabelWidth', '80'), (14006, 'FieldName', 'Category'), (14006, 'LabelWidth', '80'),
  (14007, 'FieldName', 'Body'), (14007, 'LabelWidth', '80')
GO
