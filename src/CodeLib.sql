-- CodeLib database: the tables every library shares.
-- Each library table T then gets its own pair from CodeLibTable.sql (sqlcmd -v TableName=T).
CREATE TABLE [CodeTable] (
    [TableName] nvarchar(100) NOT NULL PRIMARY KEY,
    [bCheck] bit NOT NULL DEFAULT 0,
    [CreateTime] datetime NULL,
    [LastOpenTime] datetime NULL
)
GO
-- A row hides table TableName from user Username.
CREATE TABLE [CodeLink] (
    [TableName] nvarchar(100) NOT NULL,
    [Username] nvarchar(50) NOT NULL
)
GO
-- Usernames are kept in lower case; Password holds ExecEncrypt(password, GLBunion).
CREATE TABLE [CodeUsers] (
    [Username] nvarchar(50) NOT NULL PRIMARY KEY,
    [Password] nvarchar(255) NULL,
    [Accessed] datetime NULL,
    [Logged] bit NOT NULL DEFAULT 0
)
GO
