-- Core tables of the Zallevia database: the T-SQL subset that the SQL Server stand-in loads (see
-- stubs/SqlServer/SqlServerStandIn.vb). Files here run in file-name order; later areas add their own files.

-- Values kept per user (toolbar layouts and other settings), read by spGetUserValue.
CREATE TABLE UserValues (
    ID int IDENTITY(1,1) PRIMARY KEY,
    UserID int NOT NULL,
    ApplicationID int NOT NULL DEFAULT -1,
    Sequence int NOT NULL DEFAULT -1,
    Name nvarchar(100) NOT NULL,
    Value nvarchar(255) NULL,
    TextValue ntext NULL
)
GO
CREATE VIEW vwUserValues AS
SELECT ID, UserID, ApplicationID, Sequence, Name, Value, TextValue FROM UserValues
GO
