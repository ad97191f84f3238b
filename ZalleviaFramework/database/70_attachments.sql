-- Attachments of records: attachment categories (a tree, shared by all records) and the files attached to a
-- record, with their contents as base64 text; earlier contents are kept for categories that track versions. Also a
-- payments sub-type of contacts whose amount is money in the contact's currency (the sub-type grid's currency
-- format). Entities 160-179; field IDs 16001… .

CREATE TABLE AttachmentCategories (ID int IDENTITY(1,1) PRIMARY KEY, ParentID int NOT NULL DEFAULT -1, Name nvarchar(100) NOT NULL,
  Description nvarchar(400) NULL, TrackVersions bit NOT NULL DEFAULT 0)
GO

-- CategoryID -1: in no category. Content: the file's bytes as base64 text; BlobSize: their number.
CREATE TABLE Attachments (ID int IDENTITY(1,1) PRIMARY KEY, EntityID int NOT NULL, RecordID int NOT NULL, CategoryID int NOT NULL DEFAULT -1,
  Name nvarchar(260) NOT NULL, Description nvarchar(400) NULL, LocalFileName nvarchar(400) NULL, BlobSize int NULL, Content nvarchar(MAX) NULL,
  DateCreated datetime NULL, WhoCreated nvarchar(100) NULL, DateUpdated datetime NULL, WhoUpdated nvarchar(100) NULL)
GO

-- The attachments without their contents, for lists and the Attachments entity.
CREATE VIEW vwAttachments AS SELECT ID, EntityID, RecordID, CategoryID, Name, Description, LocalFileName, BlobSize, DateCreated, WhoCreated,
  DateUpdated, WhoUpdated FROM Attachments
GO

CREATE TABLE AttachmentVersions (ID int IDENTITY(1,1) PRIMARY KEY, AttachmentID int NOT NULL, BlobSize int NULL, Content nvarchar(MAX) NULL,
  DateUpdated datetime NULL, WhoUpdated nvarchar(100) NULL)
GO

CREATE TABLE ContactPayments (ID int IDENTITY(1,1) PRIMARY KEY, ContactID int NOT NULL, Sequence int NOT NULL DEFAULT 0,
  Reference nvarchar(30) NOT NULL, PaidOn datetime NULL, Amount money NULL)
GO

INSERT INTO Entities (ID, Name, DisplayName, BaseTable, BaseView, NameField, SequenceField, ParentID, FieldLevelSecurity, HelpObject, HelpUrl) VALUES
  (160, 'Attachment Categories', 'Attachment Category', 'AttachmentCategories', 'AttachmentCategories', 'Name', NULL, 0, 0, NULL, NULL),
  (161, 'Attachments', 'Attachment', 'Attachments', 'vwAttachments', 'Name', NULL, 0, 0, NULL, NULL),
  (162, 'Contact Payments', 'Contact Payment', 'ContactPayments', 'ContactPayments', 'Reference', 'Sequence', 4, 0, 'ContactsHelp.htm', 'payments')
GO

INSERT INTO EntityFields (ID, EntityID, Sequence, Name, DisplayName, SQLDataType, SQLFieldSize, IsRequired, DefaultValue, Updateable, DefaultInView) VALUES
  (16001, 160, 0, 'ID', 'ID', 'int', 4, 0, NULL, 0, 0),
  (16002, 160, 1, 'Name', 'Name', 'nvarchar', 100, 1, NULL, 1, 1),
  (16003, 160, 2, 'Description', 'Description', 'nvarchar', 400, 0, '', 1, 1),
  (16004, 160, 3, 'TrackVersions', 'Keep Earlier Versions', 'bit', 1, 0, '0', 1, 1),
  (16101, 161, 0, 'ID', 'ID', 'int', 4, 0, NULL, 0, 0),
  (16102, 161, 1, 'Name', 'Name', 'nvarchar', 260, 1, NULL, 1, 1),
  (16103, 161, 2, 'LocalFileName', 'Local File Name', 'nvarchar', 400, 0, NULL, 1, 1),
  (16104, 161, 3, 'Description', 'Description', 'nvarchar', 400, 0, '', 1, 1),
  (16105, 161, 4, 'EntityID', 'Entity', 'int', 4, 1, NULL, 0, 0),
  (16106, 161, 5, 'RecordID', 'Record', 'int', 4, 1, NULL, 0, 0),
  (16107, 161, 6, 'BlobSize', 'File Size', 'int', 4, 0, NULL, 0, 1),
  (16108, 161, 7, 'DateCreated', 'Created', 'datetime', 8, 0, NULL, 0, 1),
  (16109, 161, 8, 'WhoCreated', 'Created By', 'nvarchar', 100, 0, NULL, 0, 1),
  (16110, 161, 9, 'DateUpdated', 'Last Updated', 'datetime', 8, 0, NULL, 0, 1),
  (16111, 161, 10, 'WhoUpdated', 'Updated By', 'nvarchar', 100, 0, NULL, 0, 1),
  (16201, 162, 0, 'ID', 'ID', 'int', 4, 0, NULL, 0, 0),
  (16203, 162, 2, 'Sequence', 'Sequence', 'int', 4, 0, NULL, 1, 0),
  (16204, 162, 3, 'Reference', 'Reference', 'nvarchar', 30, 1, NULL, 1, 1),
  (16205, 162, 4, 'PaidOn', 'Paid On', 'datetime', 8, 0, NULL, 1, 1)
GO

-- The parent category's name, shown by the category form's link to it.
INSERT INTO EntityFields (ID, EntityID, Sequence, Name, DisplayName, SQLDataType, SQLFieldSize, Updateable, InTable, DefaultInView, VirtualFieldType, JoinForeignKey, JoinType, JoinedEntity, JoinedField) VALUES
  (16006, 160, 5, 'ParentID_Name', 'Parent Category', 'nvarchar', 100, 0, 0, 0, 'Joined', 'ParentID', 'LEFT', 'Attachment Categories', 'Name')
GO

-- Links: a category in a category or holding attachments cannot be deleted (ZalleviaApplication.DeleteEntityRecord).
INSERT INTO EntityFields (ID, EntityID, Sequence, Name, DisplayName, SQLDataType, SQLFieldSize, IsRequired, DefaultValue, DefaultInView, LinkedEntity, LinkedEntityField, LinkType, ParentLinkedValue) VALUES
  (16005, 160, 4, 'ParentID', 'Parent Category', 'int', 4, 0, '-1', 0, 'Attachment Categories', 'ID', 'NoLink', NULL),
  (16112, 161, 11, 'CategoryID', 'Category', 'int', 4, 0, '-1', 0, 'Attachment Categories', 'ID', 'NoLink', NULL),
  (16202, 162, 1, 'ContactID', 'Contact', 'int', 4, 1, NULL, 0, 'Contacts', 'ID', 'NoLink', 'ID')
GO

INSERT INTO EntityFields (ID, EntityID, Sequence, Name, DisplayName, SQLDataType, SQLFieldSize, SupportsMultipleCurrencies, CurrencyTypeField) VALUES
  (16206, 162, 5, 'Amount', 'Amount', 'money', 8, 1, 'Contacts.CurrencyTypeID')
GO

-- Everyone may do everything; user 2 may only look at attachments and categories.
INSERT INTO EntityPermissions (EntityID, UserID, CanCreate, CanRead, CanEdit, CanDelete, AllowInPlaceEditing) VALUES
  (160, 0, 1, 1, 1, 1, 0), (160, 2, 0, 1, 0, 0, 0), (161, 0, 1, 1, 1, 1, 0), (161, 2, 0, 1, 0, 0, 0), (162, 0, 1, 1, 1, 1, 1)
GO

INSERT INTO AttachmentCategories (ID, ParentID, Name, Description, TrackVersions) VALUES
  (1, -1, 'Contracts', 'Signed agreements', 1), (2, -1, 'Correspondence', 'Letters and e-mails', 0), (3, 2, 'Letters', NULL, 0)
GO

INSERT INTO Attachments (EntityID, RecordID, CategoryID, Name, LocalFileName, BlobSize, Content, DateCreated, WhoCreated, DateUpdated, WhoUpdated) VALUES
  (4, 1, 1, 'Agreement.txt', 'C:\Documents\Agreement.txt', 52, 'U2FsZXMgYWdyZWVtZW50IHdpdGggQW5uIFNtaXRoLCBzaWduZWQgMjAyNC0wMS0xNS4NCg==',
   '2024-01-15 10:00:00', 'zallevia', '2024-01-15 10:00:00', 'zallevia'),
  (4, 1, 3, 'Thank you.txt', 'C:\Documents\Thank you.txt', 38, 'RGVhciBBbm4sDQp0aGFuayB5b3UgZm9yIHlvdXIgb3JkZXIuDQo=',
   '2024-02-01 16:20:00', 'zallevia', '2024-02-01 16:20:00', 'zallevia')
GO

INSERT INTO ContactPayments (ContactID, Sequence, Reference, PaidOn, Amount) VALUES
  (1, 1, 'INV-1001', '2024-02-10', 1250), (1, 2, 'INV-1002', '2024-03-12', 980.5), (2, 1, 'INV-2001', '2024-02-20', 300)
GO

-- Record forms (40_forms.sql): the category form, whose parent is a link to a top-level category; the payment form;
-- and a Payments tab with the payments grid on the Contacts form.
INSERT INTO FormTemplateComponents (ID, EntityID, Sequence, ParentID, Name, AssemblyName, TypeName, X, Y, Width, Height) VALUES
  (490, 4, 90, 401, 'pagePayments', 'System.Windows.Forms, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089', 'System.Windows.Forms.TabPage', 0, 0, 0, 0)
GO

INSERT INTO FormTemplateComponents (ID, EntityID, Sequence, ParentID, Name, TypeName, X, Y, Width, Height) VALUES
  (491, 4, 91, 490, 'subPayments', 'Zallevia.Framework.WindowsControls.ZalleviaSubType', 4, 4, 620, 380),
  (16001, 160, 1, 0, 'txtName', 'Zallevia.Framework.WindowsControls.ZalleviaTextBox', 8, 12, 420, 22),
  (16002, 160, 2, 0, 'txtDescription', 'Zallevia.Framework.WindowsControls.ZalleviaTextBox', 8, 38, 420, 22),
  (16003, 160, 3, 0, 'lnkParent', 'Zallevia.Framework.WindowsControls.ZalleviaLinkBox', 8, 64, 420, 22),
  (16004, 160, 4, 0, 'chkTrackVersions', 'Zallevia.Framework.WindowsControls.ZalleviaCheckBox', 118, 90, 300, 22),
  (16201, 162, 1, 0, 'txtReference', 'Zallevia.Framework.WindowsControls.ZalleviaTextBox', 8, 12, 320, 22),
  (16202, 162, 2, 0, 'txtPaidOn', 'Zallevia.Framework.WindowsControls.ZalleviaTextBox', 8, 38, 320, 22),
  (16203, 162, 3, 0, 'txtAmount', 'Zallevia.Framework.WindowsControls.ZalleviaTextBox', 8, 64, 320, 22)
GO

INSERT INTO FormTemplateProperties (ComponentID, Name, Value) VALUES
  (490, 'Text', 'Payments'), (491, 'SubTypeName', 'Contact Payments'), (491, 'AllowSort', 'True'),
  (16001, 'FieldName', 'Name'), (16001, 'LabelWidth', '110'), (16002, 'FieldName', 'Description'), (16002, 'LabelWidth', '110'),
  (16003, 'FieldName', 'ParentID'), (16003, 'EntityName', 'Attachment Categories'), (16003, 'HiddenFilter', 'ParentID = -1'),
  (16003, 'LabelWidth', '110'), (16004, 'FieldName', 'TrackVersions'),
  (16201, 'FieldName', 'Reference'), (16201, 'LabelWidth', '80'), (16202, 'FieldName', 'PaidOn'), (16202, 'LabelWidth', '80'),
  (16203, 'FieldName', 'Amount'), (16203, 'LabelWidth', '80')
GO

-- A report for the category's Print (50_toolbar.sql).
INSERT INTO Reports (ID, EntityID, Name, Description, Fields) VALUES
  (16001, 160, 'Category Sheet', 'The category''s name, description and versioning', 'Name|Description|TrackVersions')
GO
