-- What the record toolbar's print, template, list, notes and alerts tools read: notes (entity 7) and lists (entity 8)
-- with their tables, views and fields, list types and list members, record templates with their values and the
-- template options, alerts linked to records, and the reports that the report wizard prints.

-- A note on a record (SourceEntityID, SourceRecordID); a reply names the note it answers in ParentID (0 for none).
CREATE TABLE Notes (ID int IDENTITY(1,1) PRIMARY KEY, Subject nvarchar(200) NOT NULL, Body ntext NULL, ParentID int NOT NULL DEFAULT 0,
  SourceEntityID int NOT NULL, SourceRecordID int NOT NULL, DateCreated datetime NULL DEFAULT GETDATE(), WhoCreated nvarchar(100) NULL)
GO

CREATE VIEW vwNotes AS SELECT ID, Subject, Body, ParentID, SourceEntityID, SourceRecordID, DateCreated, WhoCreated FROM Notes
GO

CREATE TABLE ListTypes (ID int IDENTITY(1,1) PRIMARY KEY, Name nvarchar(100) NOT NULL)
GO

CREATE VIEW vwListTypes AS SELECT ID, Name FROM ListTypes
GO

-- A list of records of one entity. Security 3: the list is hidden from the list pickers.
CREATE TABLE Lists (ID int IDENTITY(1,1) PRIMARY KEY, Name nvarchar(100) NOT NULL, Description nvarchar(400) NULL,
  EntityID int NOT NULL DEFAULT 0, ListTypeID int NOT NULL DEFAULT 0, Security int NOT NULL DEFAULT 0)
GO

-- The records on a list.
CREATE TABLE ListDetails (ID int IDENTITY(1,1) PRIMARY KEY, ListID int NOT NULL, EntityID int NOT NULL, RecordID int NOT NULL,
  RecordName nvarchar(200) NULL)
GO

CREATE VIEW vwLists AS SELECT ID, Name, Description, EntityID, (SELECT Name FROM Entities WHERE ID = Lists.EntityID) AS Entity,
  ListTypeID, (SELECT Name FROM ListTypes WHERE ID = Lists.ListTypeID) AS ListTypeName, Security,
  (SELECT COUNT(*) FROM ListDetails WHERE ListID = Lists.ID) AS RecordCount FROM Lists
GO

INSERT INTO EntityFields (ID, EntityID, Sequence, Name, DisplayName, SQLDataType, SQLFieldSize, Updateable, InTable) VALUES
  (95, 7, 5, 'Body', 'Note', 'ntext', 0, 1, 1),
  (96, 7, 6, 'DateCreated', 'Date', 'datetime', 8, 0, 1),
  (97, 7, 7, 'WhoCreated', 'Created By', 'nvarchar', 100, 1, 1),
  (105, 8, 5, 'Security', 'Security', 'int', 4, 1, 1),
  (106, 8, 6, 'RecordCount', 'Records', 'int', 4, 0, 0)
GO

-- Record templates: values (as text) for the fields of a new record. A template is offered to its user, or to
-- everyone when IsGlobal is set.
CREATE TABLE RecordTemplates (ID int IDENTITY(1,1) PRIMARY KEY, EntityID int NOT NULL, Name nvarchar(100) NOT NULL,
  Description nvarchar(400) NULL, UserID int NOT NULL DEFAULT 0, IsGlobal bit NOT NULL DEFAULT 1)
GO

CREATE TABLE RecordTemplateValues (ID int IDENTITY(1,1) PRIMARY KEY, TemplateID int NOT NULL, FieldName nvarchar(100) NOT NULL,
  Value nvarchar(MAX) NULL)
GO

CREATE TABLE Alerts (ID int IDENTITY(1,1) PRIMARY KEY, EntityID int NOT NULL, RecordID int NOT NULL, Subject nvarchar(200) NOT NULL,
  Message nvarchar(1000) NULL, AlertDate datetime NULL, Active bit NOT NULL DEFAULT 1)
GO

-- Reports of an entity's record: the columns they print, separated by |, all of them when Fields is empty.
CREATE TABLE Reports (ID int IDENTITY(1,1) PRIMARY KEY, EntityID int NOT NULL, Name nvarchar(100) NOT NULL, Description nvarchar(400) NULL,
  Fields nvarchar(1000) NULL)
GO

INSERT INTO Notes (ID, Subject, Body, ParentID, SourceEntityID, SourceRecordID, DateCreated, WhoCreated) VALUES
  (1, 'Call back about the spring order', 'Ann asked for a call about delivery dates of the spring order.', 0, 4, 1, '2024-03-01 10:15:00', 'admin'),
  (2, 'RE: Call back about the spring order', 'Called back: delivery in the second week of April suits her.', 1, 4, 1, '2024-03-02 09:40:00', 'sales'),
  (3, 'RE: RE: Call back about the spring order', 'Delivery confirmed in writing.', 2, 4, 1, '2024-03-04 16:05:00', 'admin'),
  (4, 'Credit limit review', 'Review the credit limit at the end of the quarter.', 0, 4, 1, '2024-04-10 11:00:00', 'finance'),
  (5, 'New price list sent', 'Sent the 2024 price list.', 0, 4, 2, '2024-02-20 08:30:00', 'sales')
GO

INSERT INTO ListTypes (ID, Name) VALUES (1, 'Mailing'), (2, 'Call list'), (3, 'Event')
GO

INSERT INTO Lists (ID, Name, Description, EntityID, ListTypeID, Security) VALUES
  (1, 'Newsletter', 'Readers of the monthly newsletter', 4, 1, 0),
  (2, 'Spring trade show', 'Contacts invited to the spring trade show', 4, 3, 0),
  (3, 'Top suppliers', 'Suppliers to call each quarter', 4, 2, 0),
  (4, 'Partner companies', 'Companies that resell our products', 3, 1, 0),
  (5, 'Mailing 2019', 'An old mailing, kept for the record', 4, 1, 3)
GO

INSERT INTO ListDetails (ListID, EntityID, RecordID, RecordName) VALUES
  (1, 4, 1, 'Ann Smith'), (3, 4, 2, 'Bruno Weber'), (4, 3, 1, 'Northwind Traders'), (5, 4, 1, 'Ann Smith')
GO

INSERT INTO RecordTemplates (ID, EntityID, Name, Description, UserID, IsGlobal) VALUES
  (1, 4, 'Berlin supplier', 'A supplier in Berlin, Germany, paid in euros', 1, 1),
  (2, 4, 'US customer', 'A customer in the USA, paid in dollars, with a credit limit of 1,000', 1, 1),
  (3, 4, 'My partners', 'A partner of user 2', 2, 0)
GO

INSERT INTO RecordTemplateValues (TemplateID, FieldName, Value) VALUES
  (1, 'ContactType', 'Supplier'), (1, 'City', 'Berlin'), (1, 'Country', 'Germany'), (1, 'CurrencyTypeID', '2'),
  (2, 'ContactType', 'Customer'), (2, 'Country', 'USA'), (2, 'CurrencyTypeID', '1'), (2, 'CreditLimit', '1000'),
  (3, 'ContactType', 'Partner')
GO

-- New contacts offer the template dialog once ShowTemplateOnNew is set (the table is in 40_forms.sql).
INSERT INTO RecordTemplatePreferences (EntityID, ShowTemplateOnNew, ShowTemplateScope, ShowTemplateOnNewEntity, DefaultTemplateID) VALUES
  (4, 0, 'Service', 1, NULL)
GO

INSERT INTO Alerts (EntityID, RecordID, Subject, Message, AlertDate, Active) VALUES
  (4, 1, 'Credit limit nearly reached', 'Open orders total 4,750.00 of the 5,000.00 credit limit.', '2024-04-12 09:00:00', 1),
  (4, 1, 'Birthday this month', 'Ann''s birthday is on 12 April.', '2024-04-01 08:00:00', 1),
  (4, 1, 'Overdue invoice', 'Invoice 1043 was paid on 5 March.', '2024-02-28 08:00:00', 0),
  (4, 2, 'New bank details', 'Check the new bank details before the next payment.', '2024-03-15 08:00:00', 1)
GO

INSERT INTO Reports (ID, EntityID, Name, Description, Fields) VALUES
  (1, 4, 'Contact Summary', 'Name, e-mail, type and address', 'Name|Email|ContactType|City|State|Country'),
  (2, 4, 'Contact Details', 'Every column of the contact', NULL),
  (3, 3, 'Company Sheet', 'The company''s name and web site', 'Name|WebSite')
GO
