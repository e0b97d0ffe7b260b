-- One library table: run with sqlcmd -v TableName=NAME after CodeLib.sql.
-- Items nest by ParentID (0 at the top); Dependencies lists item IDs, comma separated;
-- Password, when set, holds ExecEncrypt(password, GLBunion).
CREATE TABLE [Items$(TableName)] (
    [ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ParentID] int NOT NULL DEFAULT 0,
    [Description] nvarchar(255) NOT NULL,
    [bChild] bit NOT NULL DEFAULT 1,
    [DateAdded] datetime NULL,
    [bDelete] bit NOT NULL DEFAULT 0,
    [NotesText] ntext NULL,
    [Code] ntext NULL,
    [Dependencies] nvarchar(255) NULL,
    [Password] nvarchar(255) NULL
)
GO
-- A file whose FileName has ':' after its first character is a path on disk and File stays NULL.
CREATE TABLE [Files$(TableName)] (
    [ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ItemID] int NOT NULL,
    [FileName] nvarchar(255) NOT NULL,
    [DateModified] datetime NULL,
    [DateAdded] datetime NULL,
    [FileSize] int NULL,
    [File] image NULL
)
GO
INSERT INTO [CodeTable] ([TableName], [bCheck], [CreateTime]) VALUES (N'$(TableName)', 0, GETDATE())
GO
