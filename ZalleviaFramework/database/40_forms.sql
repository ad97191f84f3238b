-- Record forms: the components of each entity's record form and their property bags, read by the application's
-- record form (ZalleviaApplication.DisplayEntityRecord and the like); and the Contacts fields that some components
-- edit. Entity IDs 100-119; fields added to existing entities take IDs 11901-11999.
-- A component row: its class (assembly and type name), its Name, the component it sits in (ParentID, 0 for the form;
-- a tab page sits in a tab control), and its place (X, Y, Width, Height) below the record toolbar. Component IDs are
-- EntityID * 100 + n. A component that is a form component is
-- configured with its properties; any other control takes them as its own properties (e.g. a tab page's Text).

CREATE TABLE FormTemplateComponents (ID int IDENTITY(1,1) PRIMARY KEY, EntityID int NOT NULL, Sequence int NOT NULL DEFAULT 0,
  ParentID int NOT NULL DEFAULT 0, Name nvarchar(100) NOT NULL,
  AssemblyName nvarchar(200) NOT NULL DEFAULT 'Zallevia.Framework.WindowsControls', TypeName nvarchar(200) NOT NULL,
  X int NOT NULL DEFAULT 0, Y int NOT NULL DEFAULT 0, Width int NOT NULL DEFAULT 0, Height int NOT NULL DEFAULT 0)
GO

CREATE TABLE FormTemplateProperties (ID int IDENTITY(1,1) PRIMARY KEY, ComponentID int NOT NULL, Name nvarchar(100) NOT NULL,
  Value nvarchar(MAX) NULL)
GO

-- Whether a new record of an entity starts from the record-template dialog, and its default template
-- (spGetUserEntityRecordTemplatePreferences, read for every new record).
CREATE TABLE RecordTemplatePreferences (ID int IDENTITY(1,1) PRIMARY KEY, EntityID int NOT NULL, ShowTemplateOnNew bit NOT NULL DEFAULT 0,
  ShowTemplateScope nvarchar(20) NULL, ShowTemplateOnNewEntity bit NOT NULL DEFAULT 0, DefaultTemplateID int NULL)
GO

-- Contacts: comments (rich text).
ALTER TABLE Contacts ADD Comments ntext NULL
GO

INSERT INTO EntityFields (ID, EntityID, Sequence, Name, DisplayName, SQLDataType, SQLFieldSize, DefaultInView, HelpText) VALUES
  (11901, 4, 18, 'Comments', 'Comments', 'ntext', 0, 0, 'Notes on the contact, with formatting.')
GO

UPDATE Contacts SET Comments = '{\rtf1\ansi Prefers e-mail. Met at the spring fair.\par}' WHERE ID = 1
GO

-- Contacts (entity 4): tabs General, Address, Phones, Comments, Attachments and a disabled Archive tab.
INSERT INTO FormTemplateComponents (ID, EntityID, Sequence, ParentID, Name, AssemblyName, TypeName, X, Y, Width, Height) VALUES
  (401, 4, 1, 0, 'tabContact', 'Zallevia.Framework.WindowsControls', 'Zallevia.Framework.WindowsControls.TabControl', 4, 4, 640, 420),
  (402, 4, 2, 401, 'pageGeneral', 'System.Windows.Forms, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089', 'System.Windows.Forms.TabPage', 0, 0, 0, 0),
  (403, 4, 3, 401, 'pageAddress', 'System.Windows.Forms, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089', 'System.Windows.Forms.TabPage', 0, 0, 0, 0),
  (404, 4, 4, 401, 'pagePhones', 'System.Windows.Forms, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089', 'System.Windows.Forms.TabPage', 0, 0, 0, 0),
  (405, 4, 5, 401, 'pageComments', 'System.Windows.Forms, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089', 'System.Windows.Forms.TabPage', 0, 0, 0, 0),
  (406, 4, 6, 401, 'pageAttachments', 'System.Windows.Forms, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089', 'System.Windows.Forms.TabPage', 0, 0, 0, 0),
  (407, 4, 7, 401, 'pageArchive', 'System.Windows.Forms, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089', 'System.Windows.Forms.TabPage', 0, 0, 0, 0)
GO

INSERT INTO FormTemplateComponents (ID, EntityID, Sequence, ParentID, Name, TypeName, X, Y, Width, Height) VALUES
  (410, 4, 10, 402, 'grpContact', 'Zallevia.Framework.WindowsControls.GroupBox', 4, 4, 620, 240),
  (411, 4, 11, 402, 'txtName', 'Zallevia.Framework.WindowsControls.ZalleviaTextBox', 12, 24, 420, 22),
  (412, 4, 12, 402, 'emlContact', 'Zallevia.Framework.WindowsControls.EmailControl', 12, 50, 420, 22),
  (413, 4, 13, 402, 'cboType', 'Zallevia.Framework.WindowsControls.ZalleviaComboBox', 12, 76, 320, 22),
  (414, 4, 14, 402, 'lblCompany', 'Zallevia.Framework.WindowsControls.CultureLabel', 12, 102, 100, 22),
  (415, 4, 15, 402, 'lnkCompany', 'Zallevia.Framework.WindowsControls.ZalleviaLinkBox', 112, 102, 320, 22),
  (416, 4, 16, 402, 'dcbCurrency', 'Zallevia.Framework.WindowsControls.ZalleviaDataComboBox', 12, 128, 320, 22),
  (417, 4, 17, 402, 'txtCreditLimit', 'Zallevia.Framework.WindowsControls.ZalleviaTextBox', 12, 154, 320, 22),
  (418, 4, 18, 402, 'txtBirthday', 'Zallevia.Framework.WindowsControls.ZalleviaTextBox', 12, 180, 320, 22),
  (419, 4, 19, 402, 'chkActive', 'Zallevia.Framework.WindowsControls.ZalleviaCheckBox', 112, 208, 200, 22),
  (420, 4, 20, 402, 'sepOptions', 'Zallevia.Framework.WindowsControls.Separator', 4, 254, 620, 2),
  (421, 4, 21, 402, 'optPreferred', 'Zallevia.Framework.WindowsControls.GroupedOptions', 4, 264, 420, 48),
  (422, 4, 22, 402, 'btnDetails', 'Zallevia.Framework.WindowsControls.ZalleviaActiveButton', 440, 276, 120, 28),
  (430, 4, 30, 403, 'txtPostalCode', 'Zallevia.Framework.WindowsControls.ZalleviaTextBox', 12, 12, 320, 22),
  (431, 4, 31, 403, 'txtCity', 'Zallevia.Framework.WindowsControls.ZalleviaTextBox', 12, 38, 320, 22),
  (432, 4, 32, 403, 'txtState', 'Zallevia.Framework.WindowsControls.ZalleviaTextBox', 12, 64, 320, 22),
  (433, 4, 33, 403, 'txtCounty', 'Zallevia.Framework.WindowsControls.ZalleviaTextBox', 12, 90, 320, 22),
  (434, 4, 34, 403, 'txtUSCongress', 'Zallevia.Framework.WindowsControls.ZalleviaTextBox', 12, 116, 320, 22),
  (435, 4, 35, 403, 'txtAreaCode', 'Zallevia.Framework.WindowsControls.ZalleviaTextBox', 12, 142, 320, 22),
  (436, 4, 36, 403, 'txtCountry', 'Zallevia.Framework.WindowsControls.ZalleviaTextBox', 12, 168, 320, 22),
  (440, 4, 40, 404, 'subPhones', 'Zallevia.Framework.WindowsControls.ZalleviaSubType', 4, 4, 620, 380),
  (450, 4, 50, 405, 'rtbComments', 'Zallevia.Framework.WindowsControls.ZalleviaRichTextBox', 4, 4, 620, 380),
  (460, 4, 60, 406, 'attContact', 'Zallevia.Framework.WindowsControls.ZalleviaAttachmentsControl', 4, 4, 620, 380)
GO

-- Companies (entity 3, with the script of its ScriptID link), Contact Phones (5, shown as a sub-type record dialog), Notes (7), Lists (8).
INSERT INTO FormTemplateComponents (ID, EntityID, Sequence, ParentID, Name, TypeName, X, Y, Width, Height) VALUES
  (301, 3, 1, 0, 'txtName', 'Zallevia.Framework.WindowsControls.ZalleviaTextBox', 8, 12, 420, 22),
  (302, 3, 2, 0, 'txtWebSite', 'Zallevia.Framework.WindowsControls.ZalleviaTextBox', 8, 38, 420, 22),
  (303, 3, 3, 0, 'scrScript', 'Zallevia.Framework.WindowsControls.CodeScriptComponent', 8, 68, 620, 220),
  (501, 5, 1, 0, 'cboPhoneType', 'Zallevia.Framework.WindowsControls.ZalleviaComboBox', 8, 12, 320, 22),
  (502, 5, 2, 0, 'txtNumber', 'Zallevia.Framework.WindowsControls.ZalleviaTextBox', 8, 38, 320, 22),
  (701, 7, 1, 0, 'txtSubject', 'Zallevia.Framework.WindowsControls.ZalleviaTextBox', 8, 12, 500, 22),
  (702, 7, 2, 0, 'txtBody', 'Zallevia.Framework.WindowsControls.ZalleviaTextBox', 8, 38, 500, 160),
  (801, 8, 1, 0, 'txtName', 'Zallevia.Framework.WindowsControls.ZalleviaTextBox', 8, 12, 420, 22),
  (802, 8, 2, 0, 'txtDescription', 'Zallevia.Framework.WindowsControls.ZalleviaTextBox', 8, 38, 420, 66)
GO

INSERT INTO FormTemplateProperties (ComponentID, Name, Value) VALUES
  (402, 'Text', 'General'), (403, 'Text', 'Address'), (404, 'Text', 'Phones'), (405, 'Text', 'Comments'),
  (406, 'Text', 'Attachments'), (407, 'Text', 'Archive'), (407, 'Enabled', 'False'),
  (410, 'Text', 'Contact'),
  (411, 'FieldName', 'Name'), (411, 'LabelWidth', '100'),
  (412, 'AutoFindEmailFields', 'True'), (412, 'EmailFieldListWidth', '100'),
  (413, 'FieldName', 'ContactType'), (413, 'LabelWidth', '100'), (413, 'DisplayMember', 'Description'), (413, 'ValueMember', 'Value'),
  (414, 'Text', 'Company'), (414, 'TextAlignment', 'MiddleRight'),
  (415, 'FieldName', 'CompanyID'), (415, 'EntityName', 'Companies'), (415, 'ShowLabel', '0'),
  (416, 'FieldName', 'CurrencyTypeID'), (416, 'LabelWidth', '100'), (416, 'DisplaySQL', 'SELECT ID, Name, Symbol FROM CurrencyTypes'),
  (416, 'DisplayField', 'Name'), (416, 'ValueField', 'ID'),
  (417, 'FieldName', 'CreditLimit'), (417, 'LabelWidth', '100'),
  (418, 'FieldName', 'Birthday'), (418, 'LabelWidth', '100'),
  (419, 'FieldName', 'IsActive'),
  (420, 'Style', 'Horizontal'),
  (421, 'Text', 'Preferred contact'), (421, 'Options', 'Phone,E-mail,Letter'), (421, 'Style', 'Horizontal'),
  (422, 'Text', 'Details'),
  (430, 'FieldName', 'PostalCode'), (430, 'LabelWidth', '130'), (431, 'FieldName', 'City'), (431, 'LabelWidth', '130'),
  (432, 'FieldName', 'State'), (432, 'LabelWidth', '130'), (433, 'FieldName', 'County'), (433, 'LabelWidth', '130'),
  (434, 'FieldName', 'USCongress'), (434, 'LabelWidth', '130'), (435, 'FieldName', 'PhoneAreaCode'), (435, 'LabelWidth', '130'),
  (436, 'FieldName', 'Country'), (436, 'LabelWidth', '130'),
  (440, 'SubTypeName', 'Contact Phones'), (440, 'AllowSort', 'True'), (440, 'AllowMove', 'True'), (440, 'AllowFind', 'True'),
  (450, 'FieldName', 'Comments'), (450, 'ShowLabel', '0'),
  (301, 'FieldName', 'Name'), (301, 'LabelWidth', '110'), (302, 'FieldName', 'WebSite'), (302, 'LabelWidth', '110'),
  (303, 'DataField', 'ScriptID'), (303, 'ScriptTypeID', '1'), (303, 'ScriptLanguageID', '1'),
  (501, 'FieldName', 'PhoneType'), (501, 'LabelWidth', '80'), (502, 'FieldName', 'Number'), (502, 'LabelWidth', '80'),
  (701, 'FieldName', 'Subject'), (701, 'LabelWidth', '80'),
  (702, 'FieldName', 'Body'), (702, 'LabelWidth', '80'), (702, 'Multiline', 'True'),
  (801, 'FieldName', 'Name'), (801, 'LabelWidth', '90'), (802, 'FieldName', 'Description'), (802, 'LabelWidth', '90'),
  (802, 'Multiline', 'True')
GO
