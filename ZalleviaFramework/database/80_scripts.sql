-- Scripts (entity 9), script types (10) with their sub-types (180-183) and script languages (11) whose language
-- definitions are kept in the object repository; the sample company 1 links to a script (Companies.ScriptID, edited
-- by a CodeScriptComponent). Read by the code editors, ScriptButtons/InformationForm and the procedures of
-- stubs/SqlServer/Procedures/Scripts.vb. Entity IDs 180-199, field IDs 18001-19999.

CREATE TABLE ScriptLanguages (ID int IDENTITY(1,1) PRIMARY KEY, Name nvarchar(50) NOT NULL, XMLSchemaObject nvarchar(200) NULL)
GO
-- XMLSchemaObject names the repository object that holds the language's definition file.
CREATE VIEW vwScriptLanguages AS SELECT ID, Name, XMLSchemaObject FROM ScriptLanguages
GO

CREATE TABLE ScriptTypes (ID int IDENTITY(1,1) PRIMARY KEY, Name nvarchar(100) NOT NULL, ExampleCode nvarchar(MAX) NULL)
GO
CREATE VIEW vwScriptTypes AS SELECT ID, Name, ExampleCode FROM ScriptTypes
GO

CREATE TABLE Scripts (ID int IDENTITY(1,1) PRIMARY KEY, Name nvarchar(100) NOT NULL, ScriptText nvarchar(MAX) NULL,
  ScriptTypeID int NULL, ScriptLanguageID int NULL)
GO

-- Per script type: its languages with example code, the objects a script of the type is given, and the assemblies
-- it may use (from the GAC by name, or named by a repository object: the assembly's XML documentation file).
CREATE TABLE ScriptTypeLanguages (ID int IDENTITY(1,1) PRIMARY KEY, ScriptTypeID int NOT NULL, ScriptLanguageID int NOT NULL,
  ExampleCode nvarchar(MAX) NULL)
GO
CREATE TABLE ScriptTypeAvailableObjects (ID int IDENTITY(1,1) PRIMARY KEY, ScriptTypeID int NOT NULL, Name nvarchar(100) NOT NULL,
  ObjectType nvarchar(200) NOT NULL, Description nvarchar(400) NULL, RepositoryObject nvarchar(200) NULL)
GO
CREATE TABLE ScriptTypeGACReferences (ID int IDENTITY(1,1) PRIMARY KEY, ScriptTypeID int NOT NULL, AssemblyName nvarchar(200) NOT NULL)
GO
CREATE TABLE ScriptTypeRepositoryReferences (ID int IDENTITY(1,1) PRIMARY KEY, ScriptTypeID int NOT NULL, ObjectName nvarchar(200) NOT NULL)
GO

INSERT INTO Entities (ID, Name, DisplayName, BaseTable, BaseView, NameField, SequenceField, ParentID, FieldLevelSecurity) VALUES
  (180, 'ScriptTypeLanguages', 'Script Type Language', 'ScriptTypeLanguages', 'ScriptTypeLanguages', NULL, NULL, 10, 0),
  (181, 'ScriptTypeAvailableObjects', 'Available Object', 'ScriptTypeAvailableObjects', 'ScriptTypeAvailableObjects', 'Name', NULL, 10, 0),
  (182, 'ScriptTypeGACReferences', 'GAC Reference', 'ScriptTypeGACReferences', 'ScriptTypeGACReferences', 'AssemblyName', NULL, 10, 0),
  (183, 'ScriptTypeRepositoryReferences', 'Repository Reference', 'ScriptTypeRepositoryReferences', 'ScriptTypeRepositoryReferences', 'ObjectName', NULL, 10, 0)
GO

INSERT INTO EntityPermissions (EntityID, UserID, CanCreate, CanRead, CanEdit, CanDelete, AllowInPlaceEditing) VALUES
  (180, 0, 1, 1, 1, 1, 1), (181, 0, 1, 1, 1, 1, 1), (182, 0, 1, 1, 1, 1, 1), (183, 0, 1, 1, 1, 1, 1)
GO

INSERT INTO EntityFields (ID, EntityID, Sequence, Name, DisplayName, SQLDataType, SQLFieldSize, Updateable, DefaultInView) VALUES
  (18001, 180, 0, 'ID', 'ID', 'int', 4, 0, 0), (18101, 181, 0, 'ID', 'ID', 'int', 4, 0, 0),
  (18201, 182, 0, 'ID', 'ID', 'int', 4, 0, 0), (18301, 183, 0, 'ID', 'ID', 'int', 4, 0, 0)
GO

-- The sub-types' links to their script type.
INSERT INTO EntityFields (ID, EntityID, Sequence, Name, DisplayName, SQLDataType, SQLFieldSize, IsRequired, DefaultInView, LinkedEntity, LinkedEntityField, LinkType, ParentLinkedValue) VALUES
  (18002, 180, 1, 'ScriptTypeID', 'Script Type', 'int', 4, 1, 0, 'Script Types', 'ID', 'NoLink', 'ID'),
  (18003, 180, 2, 'ScriptLanguageID', 'Language', 'int', 4, 1, 0, 'Script Languages', 'ID', 'NoLink', NULL),
  (18102, 181, 1, 'ScriptTypeID', 'Script Type', 'int', 4, 1, 0, 'Script Types', 'ID', 'NoLink', 'ID'),
  (18202, 182, 1, 'ScriptTypeID', 'Script Type', 'int', 4, 1, 0, 'Script Types', 'ID', 'NoLink', 'ID'),
  (18302, 183, 1, 'ScriptTypeID', 'Script Type', 'int', 4, 1, 0, 'Script Types', 'ID', 'NoLink', 'ID')
GO

INSERT INTO EntityFields (ID, EntityID, Sequence, Name, DisplayName, SQLDataType, SQLFieldSize, Updateable, InTable, VirtualFieldType, JoinForeignKey, JoinType, JoinedEntity, JoinedField) VALUES
  (18004, 180, 3, 'ScriptLanguageID_Name', 'Language', 'nvarchar', 50, 0, 0, 'Joined', 'ScriptLanguageID', 'LEFT', 'Script Languages', 'Name')
GO

INSERT INTO EntityFields (ID, EntityID, Sequence, Name, DisplayName, SQLDataType, SQLFieldSize, IsRequired) VALUES
  (18005, 180, 4, 'ExampleCode', 'Example Code', 'nvarchar(MAX)', 0, 0),
  (18103, 181, 2, 'Name', 'Name', 'nvarchar', 100, 1),
  (18104, 181, 3, 'ObjectType', 'Object Type', 'nvarchar', 200, 1),
  (18105, 181, 4, 'Description', 'Description', 'nvarchar', 400, 0),
  (18106, 181, 5, 'RepositoryObject', 'Repository Object', 'nvarchar', 200, 0),
  (18203, 182, 2, 'AssemblyName', 'Assembly', 'nvarchar', 200, 1),
  (18303, 183, 2, 'ObjectName', 'Repository Object', 'nvarchar', 200, 1)
GO

-- The sample link: a company's script, created and saved with the company (the column is in Companies, 10_metadata.sql).
INSERT INTO EntityFields (ID, EntityID, Sequence, Name, DisplayName, SQLDataType, SQLFieldSize, IsRequired, DefaultInView, LinkedEntity, LinkedEntityField, LinkType) VALUES
  (19901, 3, 3, 'ScriptID', 'Script', 'int', 4, 0, 0, 'Scripts', 'ID', 'AppManaged')
GO

INSERT INTO RepositoryObjects (Name, FileName, Description, IsBinary, Content) VALUES
  ('VBDotNet.xml', 'VBDotNet.xml', 'Language definition: VB.NET', 0,
   '<?xml version="1.0" encoding="utf-8"?>
<!-- Language definition for the SyntaxEditor stand-in (format: see SyntaxLanguage.vb). -->
<Language Key="VB.NET" CaseSensitive="False">
  <Words Key="ReservedWordToken">
    AddHandler AddressOf And AndAlso As ByRef ByVal Call Case Catch Class Const Declare Delegate Dim Do Each Else ElseIf
    End Enum Exit False Finally For Friend Function Get Handles If Implements Imports In Inherits Interface Is IsNot Loop
    Me Mod Module MustInherit MustOverride MyBase New Next Not Nothing Of Or OrElse Overridable Overrides Partial Private
    Property Protected Public RaiseEvent ReadOnly Return Select Set Shadows Shared Step Structure Sub Then Throw To True
    Try TypeOf Until Using While With WithEvents
  </Words>
  <Words Key="NativeTypeToken">Boolean Byte Char Date Decimal Double Integer Long Object SByte Short Single String UInteger ULong UShort</Words>
  <Symbols Key="OpenParenthesisToken">(</Symbols>
  <Symbols Key="CloseParenthesisToken">)</Symbols>
  <Symbols Key="PunctuationToken">. , : ; { }</Symbols>
  <Symbols Key="OperatorToken">= &lt;&gt; &lt; &gt; &lt;= &gt;= + - * / \ ^ &amp; += -= &amp;=</Symbols>
  <Span Start="''" StartKey="CommentStartToken" Key="CommentDefaultToken" EndKey="CommentEndToken" UrlKey="CommentURLToken" />
  <Span Start="&quot;" StartKey="StringStartToken" Key="StringDefaultToken" End="&quot;" EndKey="StringEndToken" />
  <Span Start="#Region" StartKey="RegionPreProcessorDirectiveStartToken" Key="PreProcessorDirectiveDefaultToken" EndKey="PreProcessorDirectiveEndToken" />
  <Span Start="#End Region" StartKey="EndRegionPreProcessorDirectiveStartToken" Key="PreProcessorDirectiveDefaultToken" EndKey="PreProcessorDirectiveEndToken" />
  <Trigger Key="MemberListTrigger" Char="." />
</Language>'),
  ('CSharp.xml', 'CSharp.xml', 'Language definition: C#', 0,
   '<?xml version="1.0" encoding="utf-8"?>
<!-- Language definition for the SyntaxEditor stand-in (format: see SyntaxLanguage.vb). -->
<Language Key="C#" CaseSensitive="True">
  <Words Key="ReservedWordToken">
    abstract as base break case catch class const continue default delegate do else enum event false finally for foreach
    if in interface internal is namespace new null override private protected public readonly return sealed static struct
    switch this throw true try typeof using virtual void while
  </Words>
  <Words Key="NativeTypeToken">bool byte char decimal double float int long object sbyte short string uint ulong ushort</Words>
  <Symbols Key="OpenParenthesisToken">(</Symbols>
  <Symbols Key="CloseParenthesisToken">)</Symbols>
  <Symbols Key="OpenCurlyBraceToken">{</Symbols>
  <Symbols Key="CloseCurlyBraceToken">}</Symbols>
  <Symbols Key="PunctuationToken">. , : ; [ ]</Symbols>
  <Symbols Key="OperatorToken">= == != &lt; &gt; &lt;= &gt;= + - * / % ! &amp;&amp; || ++ -- += -= ?</Symbols>
  <Span Start="///" StartKey="XMLCommentStartToken" Key="XMLCommentDefaultToken" EndKey="XMLCommentEndToken" UrlKey="XMLCommentURLToken" />
  <Span Start="//" StartKey="CommentStartToken" Key="CommentDefaultToken" EndKey="CommentEndToken" UrlKey="CommentURLToken" />
  <Span Start="/*" StartKey="MultiLineCommentStartToken" Key="MultiLineCommentDefaultToken" End="*/" EndKey="MultiLineCommentEndToken" UrlKey="MultiLineCommentURLToken" />
  <Span Start="&quot;" StartKey="StringStartToken" Key="StringDefaultToken" End="&quot;" EndKey="StringEndToken" Escape="\" />
  <Span Start="#region" StartKey="RegionPreProcessorDirectiveStartToken" Key="PreProcessorDirectiveDefaultToken" EndKey="PreProcessorDirectiveEndToken" />
  <Span Start="#endregion" StartKey="EndRegionPreProcessorDirectiveStartToken" Key="PreProcessorDirectiveDefaultToken" EndKey="PreProcessorDirectiveEndToken" />
</Language>'),
  ('SQL.xml', 'SQL.xml', 'Language definition: SQL', 0,
   '<?xml version="1.0" encoding="utf-8"?>
<!-- Language definition for the SyntaxEditor stand-in (format: see SyntaxLanguage.vb). -->
<Language Key="SQL" CaseSensitive="False" WordChars="@#">
  <Words Key="ReservedWordToken">
    ALTER AND AS ASC BEGIN BY CASE CREATE DECLARE DELETE DESC DISTINCT DROP ELSE END EXEC EXISTS FROM GROUP HAVING IF IN
    INNER INSERT INTO IS JOIN LEFT NOT NULL ON OR ORDER PROCEDURE RETURN SELECT SET TABLE THEN TOP UNION UPDATE VALUES VIEW
    WHEN WHERE WHILE
  </Words>
  <Words Key="NativeTypeToken">bigint bit char datetime decimal float int money nchar ntext nvarchar text varchar</Words>
  <Symbols Key="OpenParenthesisToken">(</Symbols>
  <Symbols Key="CloseParenthesisToken">)</Symbols>
  <Symbols Key="PunctuationToken">. , ;</Symbols>
  <Symbols Key="OperatorToken">= &lt;&gt; != &lt; &gt; &lt;= &gt;= + - * / %</Symbols>
  <Span Start="--region" StartKey="RegionStartToken" Key="CommentStringDefaultToken" EndKey="CommentStringEndToken" />
  <Span Start="--endregion" StartKey="EndRegionStartToken" Key="CommentStringDefaultToken" EndKey="CommentStringEndToken" />
  <Span Start="--" StartKey="CommentStartToken" Key="CommentStringDefaultToken" EndKey="CommentStringEndToken" UrlKey="CommentURLToken" />
  <Span Start="/*" StartKey="MultiLineCommentStartToken" Key="MultiLineCommentDefaultToken" End="*/" EndKey="MultiLineCommentEndToken" UrlKey="MultiLineCommentURLToken" />
  <Span Start="''" StartKey="StringStartToken" Key="StringDefaultToken" End="''" EndKey="StringEndToken" />
</Language>'),
  ('HTML.xml', 'HTML.xml', 'Language definition: HTML', 0,
   '<?xml version="1.0" encoding="utf-8"?>
<!-- Language definition for the SyntaxEditor stand-in (format: see SyntaxLanguage.vb). -->
<Language Key="HTML" CaseSensitive="False">
  <Span Start="&lt;!--" StartKey="CommentStartToken" Key="CommentDefaultToken" End="--&gt;" EndKey="CommentEndToken" UrlKey="CommentURLToken" />
  <Span Start="&lt;/" StartKey="EndTagStartToken" Key="TagToken" End="&gt;" EndKey="EndTagEndToken" />
  <Span Start="&lt;" StartKey="StartTagStartToken" Key="TagToken" End="&gt;" EndKey="StartTagEndToken" />
</Language>'),
  ('CSS.xml', 'CSS.xml', 'Language definition: CSS', 0,
   '<?xml version="1.0" encoding="utf-8"?>
<!-- Language definition for the SyntaxEditor stand-in (format: see SyntaxLanguage.vb). -->
<Language Key="CSS" CaseSensitive="False" WordChars="-">
  <Symbols Key="OpenCurlyBraceToken">{</Symbols>
  <Symbols Key="CloseCurlyBraceToken">}</Symbols>
  <Symbols Key="PunctuationToken">: ; , . # &gt;</Symbols>
  <Span Start="/*" StartKey="MultiLineCommentStartToken" Key="MultiLineCommentDefaultToken" End="*/" EndKey="MultiLineCommentEndToken" UrlKey="MultiLineCommentURLToken" />
  <Span Start="&quot;" StartKey="StringStartToken" Key="StringDefaultToken" End="&quot;" EndKey="StringEndToken" />
</Language>'),
  ('XML.xml', 'XML.xml', 'Language definition: XML', 0,
   '<?xml version="1.0" encoding="utf-8"?>
<!-- Language definition for the SyntaxEditor stand-in (format: see SyntaxLanguage.vb). -->
<Language Key="XML" CaseSensitive="True">
  <Span Start="&lt;!--" StartKey="CommentStartToken" Key="CommentDefaultToken" End="--&gt;" EndKey="CommentEndToken" UrlKey="CommentURLToken" />
  <Span Start="&lt;/" StartKey="EndTagStartToken" Key="TagToken" End="&gt;" EndKey="EndTagEndToken" />
  <Span Start="&lt;" StartKey="StartTagStartToken" Key="TagToken" End="&gt;" EndKey="StartTagEndToken" />
</Language>')
GO

-- The framework assembly's XML documentation file: names the assembly that a script type's reference loads.
INSERT INTO RepositoryObjects (Name, FileName, Description, IsBinary, Content) VALUES
  ('Zallevia.Framework.xml', 'Zallevia.Framework.xml', 'Documentation of the Zallevia.Framework assembly', 0,
   '<?xml version="1.0"?>
<doc>
  <assembly><name>Zallevia.Framework</name></assembly>
  <members />
</doc>')
GO

INSERT INTO ScriptLanguages (ID, Name, XMLSchemaObject) VALUES
  (1, 'VB.NET', 'VBDotNet.xml'), (2, 'CSharp', 'CSharp.xml'), (3, 'SQL', 'SQL.xml'), (4, 'HTML', 'HTML.xml'), (5, 'XML', 'XML.xml')
GO

INSERT INTO ScriptTypes (ID, Name, ExampleCode) VALUES
  (1, 'Record Script', NULL),
  (2, 'SQL Query', NULL)
GO

INSERT INTO ScriptTypeLanguages (ScriptTypeID, ScriptLanguageID, ExampleCode) VALUES
  (1, 1, '''Trim the record''s name and save it.
Dim sName As String = Record.GetValue("Name").ToString()
Record.SetValue("Name", sName.Trim())
If Record.IsDirty Then
    Record.Save(True)
End If'),
  (1, 2, '// Trim the record''s name and save it.
string name = Record.GetValue("Name").ToString();
Record.SetValue("Name", name.Trim());
if (Record.IsDirty)
{
    Record.Save(true);
}'),
  (2, 3, '-- The companies whose name starts with the text given.
SELECT ID, Name, WebSite FROM Companies WHERE Name LIKE @Name + ''%'' ORDER BY Name')
GO

INSERT INTO ScriptTypeAvailableObjects (ScriptTypeID, Name, ObjectType, Description, RepositoryObject) VALUES
  (1, 'Record', 'Zallevia.Framework.BusinessLogic.GenericEntity.ZalleviaGenericEntityBase', 'The record the script runs for.', 'Zallevia.Framework.xml'),
  (1, 'App', 'Zallevia.Framework.Application.ZalleviaApplication', 'The signed-in application.', 'Zallevia.Framework.xml'),
  (1, 'Data', 'Zallevia.Framework.DataServices.DataAction', 'Runs SQL on the entities database.', 'Zallevia.Framework.xml')
GO

INSERT INTO ScriptTypeGACReferences (ScriptTypeID, AssemblyName) VALUES
  (1, 'Microsoft.VisualBasic'), (1, 'System.Configuration')
GO

INSERT INTO ScriptTypeRepositoryReferences (ScriptTypeID, ObjectName) VALUES
  (1, 'Zallevia.Framework.xml')
GO

INSERT INTO Scripts (ID, Name, ScriptText, ScriptTypeID, ScriptLanguageID) VALUES
  (1, 'Companies.ScriptID(Northwind Traders)', '''Keep the web site address in lower case.
Dim sSite As String = Record.GetValue("WebSite").ToString()
If sSite <> "" Then
    Record.SetValue("WebSite", sSite.ToLower())
End If', 1, 1)
GO

UPDATE Companies SET ScriptID = 1 WHERE ID = 1
GO
