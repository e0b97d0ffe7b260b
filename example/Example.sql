-- The README's example library, run after CodeLibTable.sql has made the tables Snippets and
-- Algorithms. User admin, password secret; the node Private opens with the password open sesame.
INSERT INTO [CodeUsers] ([Username], [Password], [Logged]) VALUES (N'admin', N'm+xNf02re0Y=', 0)
GO
UPDATE [CodeTable] SET [bCheck] = 1 WHERE [TableName] = N'Snippets'
GO
INSERT INTO [ItemsSnippets] ([ParentID], [Description], [bChild], [DateAdded], [NotesText], [Code], [Dependencies], [Password]) VALUES
 (0, N'Strings', 0, '2026-01-05 09:00:00', N'String helpers.', NULL, NULL, NULL),
 (1, N'Reverse a string', 1, '2026-01-05 09:10:00', N'Reverses the characters of a string.', N'Function Reverse(ByVal s As String) As String
    Dim chars As Char() = s.ToCharArray()
    Array.Reverse(chars)
    Return New String(chars)
End Function', N'3', NULL),
 (1, N'Trim both ends', 1, '2026-01-06 14:30:00', N'Removes blanks at both ends.', N'Dim trimmed As String = text.Trim()', NULL, NULL),
 (0, N'Private', 0, '2026-01-07 08:00:00', N'Protected node.', NULL, NULL, N'E8emo6jx1TQi3TsQF7ceqw=='),
 (4, N'Connection string', 1, '2026-01-07 08:05:00', N'How to build one.', N'Dim cs As String = "data source=127.0.0.1,14330;"', NULL, NULL)
GO
INSERT INTO [FilesSnippets] ([ItemID], [FileName], [DateModified], [DateAdded], [FileSize], [File]) VALUES
 (2, N'Reverse.txt', '2026-01-05 09:10:00', '2026-01-05 09:10:00', 12, 0x52657665727365206D652021)
GO
INSERT INTO [ItemsAlgorithms] ([ParentID], [Description], [bChild], [DateAdded], [NotesText], [Code]) VALUES
 (0, N'Binary search', 1, '2026-02-01 10:00:00', N'Finds a value in a sorted array.', N'Dim i As Integer = Array.BinarySearch(sorted, value)')
GO
