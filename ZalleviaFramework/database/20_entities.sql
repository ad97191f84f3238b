-- Generic entity (GE) tables: the history of saved records and the changes saved as pending; and the rest of the
-- sample contacts' postal address (the columns are in Contacts, 10_metadata.sql). Field IDs 500-599.

-- One row per save or delete of a top-level record: Action is ADD, UPDATE or DELETE; ChangeText lists the changes.
CREATE TABLE RecordHistory (ID int IDENTITY(1,1) PRIMARY KEY, EntityID int NOT NULL, RecordID int NOT NULL, UserID int NOT NULL,
  ChangeDate datetime NOT NULL, Action nvarchar(10) NOT NULL, ChangeText nvarchar(MAX) NULL)
GO

-- A record's values saved to be applied later (UpdateType: which fields), one PendingChangeValues row per field.
CREATE TABLE PendingChanges (ID int IDENTITY(1,1) PRIMARY KEY, EntityID int NOT NULL, RecordID int NOT NULL,
  PendingChangeTypeID int NOT NULL, ScheduledDate datetime NULL, Comment nvarchar(400) NULL, UpdateType nvarchar(20) NOT NULL,
  UserID int NOT NULL, DateCreated datetime NOT NULL)
GO

CREATE TABLE PendingChangeValues (ID int IDENTITY(1,1) PRIMARY KEY, PendingChangeID int NOT NULL, FieldName nvarchar(100) NOT NULL,
  Value nvarchar(MAX) NULL)
GO

INSERT INTO EntityFields (ID, EntityID, Sequence, Name, DisplayName, SQLDataType, SQLFieldSize, HelpText) VALUES
  (501, 4, 15, 'County', 'County', 'nvarchar', 50, 'Filled in from the postal code.'),
  (502, 4, 16, 'USCongress', 'Congressional District', 'nvarchar', 10, 'Filled in from the postal code.'),
  (503, 4, 17, 'PhoneAreaCode', 'Area Code', 'nvarchar', 10, 'Filled in from the postal code.')
GO

UPDATE Contacts SET County = 'King', USCongress = 'WA-01', PhoneAreaCode = '425' WHERE ID = 1
GO

INSERT INTO RecordHistory (EntityID, RecordID, UserID, ChangeDate, Action, ChangeText) VALUES
  (4, 1, 1, '2024-01-15 09:30:00', 'ADD', ''),
  (4, 1, 1, '2024-03-02 14:05:00', 'UPDATE', 'E-mail: ''ann@example.com'' -> ''ann.smith@example.com''')
GO
