' Stands in for Microsoft SQL Server (a small TDS server backed by SQLite), used because SQL Server can't be had here.
' Engine: runs T-SQL on one SQLite database, translating only what SQLite lacks, and writes the results as TDS tokens.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Public Class Engine
    Shared Db As SqliteConnection
    Shared ReadOnly Gate As New Object
    Const Opt As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline

    Public Shared Sub Open(file As String)
        Dim isNew = Not IO.File.Exists(file)
        Db = New SqliteConnection("Data Source=" & file)
        Db.Open()
        If isNew Then RunScript(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CodeLib.sql"), New Dictionary(Of String, String))
    End Sub

    ' Splits a script into batches on lines that are just GO and replaces $(NAME) as sqlcmd -v does.
    Public Shared Sub RunScript(file As String, vars As Dictionary(Of String, String))
        Try
            Dim text = IO.File.ReadAllText(file)
            For Each m As Match In Regex.Matches(text, "\$\((\w+)\)")
                If Not vars.ContainsKey(m.Groups(1).Value) Then Throw New Exception("'" & m.Groups(1).Value & "' scripting variable not defined.")
            Next
            text = Regex.Replace(text, "\$\((\w+)\)", Function(m) vars(m.Groups(1).Value))
            For Each batch In Regex.Split(text, "^[ \t]*GO[ \t]*\r?$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                Exec(batch, New Dictionary(Of String, Object), New TokenWriter(Stream.Null), &HFD)
            Next
        Catch ex As Exception
            Throw New Exception(file & ": " & ex.Message)
        End Try
    End Sub

    ' Runs one batch; result sets go to w, each ended by a DONE-kind token (done) with DONE_MORE.
    ' Returns the rows affected, or -1 when the batch only selected or set options.
    Public Shared Function Exec(sql As String, prms As Dictionary(Of String, Object), w As TokenWriter, done As Byte) As Integer
        SyncLock Gate
            Try
                If Regex.IsMatch(sql, "^\s*SET\s", Opt) OrElse sql.Trim() = "" Then Return -1
                Dim m = Regex.Match(sql, "^\s*READTEXT\s+(\S+)\.(\S+)\s+(\S+)\s+(\S+)\s+(\S+)(\s+HOLDLOCK)?\s*;?\s*$", Opt)
                If m.Success Then
                    ReadText(m.Groups(1).Value, m.Groups(2).Value, Arg(m.Groups(3).Value, prms), Arg(m.Groups(4).Value, prms), Arg(m.Groups(5).Value, prms), w, done)
                    Return -1
                End If
                m = Regex.Match(sql, "^\s*SELECT\s+(@\w+\s*=.*?)\s+FROM\s+(.*)$", Opt)
                If m.Success Then Return Assign(m.Groups(1).Value, m.Groups(2).Value, prms)
                Using cmd = Command(Translate(sql), prms), r = cmd.ExecuteReader()
                    Do
                        If r.FieldCount > 0 Then SendSet(r, w, done, Nothing)
                    Loop While r.NextResult()
                    r.Close()
                    Return If(Regex.IsMatch(sql, "^\s*(SELECT|WITH)\b", Opt), -1, r.RecordsAffected)
                End Using
            Catch ex As SqliteException ' its message is a generic first line, then SQLite's own
                Throw New Exception(ex.Message.Split(ControlChars.Lf).Last().Trim())
            End Try
        End SyncLock
    End Function

    Shared Function Arg(a As String, prms As Dictionary(Of String, Object)) As Object
        If Not a.StartsWith("@") Then Return Long.Parse(a)
        If Not prms.ContainsKey(a) Then Throw New Exception("Must declare the scalar variable """ & a & """.")
        Return prms(a)
    End Function

    Shared Function Command(sql As String, prms As Dictionary(Of String, Object)) As SqliteCommand
        Dim cmd As New SqliteCommand(sql, Db)
        For Each kv In prms
            cmd.Parameters.AddWithValue(kv.Key, If(kv.Value, DBNull.Value))
        Next
        Return cmd
    End Function

    ' SELECT @a = expr, ... FROM ...: sets the variables from the last row; TEXTPTR(col) gives a 16-byte pointer.
    Shared Function Assign(list As String, from As String, prms As Dictionary(Of String, Object)) As Integer
        Dim names As New List(Of String), exprs As New List(Of String), isPtr As New List(Of Boolean)
        For Each item In Regex.Split(list, ",(?![^()]*\))")
            Dim m = Regex.Match(item, "^\s*(@\w+)\s*=\s*(.*?)\s*$", Opt), e = m.Groups(2).Value
            Dim t = Regex.Match(e, "^TEXTPTR\s*\((.*)\)$", Opt)
            If t.Success Then e = "CASE WHEN " & t.Groups(1).Value & " IS NULL THEN NULL ELSE rowid END"
            names.Add(m.Groups(1).Value) : exprs.Add(e) : isPtr.Add(t.Success)
        Next
        Dim table = Regex.Match(from, "^\s*(\[(?:[^\]]|\]\])*\]|\w+)").Value.Trim()
        Dim n = 0
        Using cmd = Command(Translate("SELECT " & String.Join(", ", exprs) & " FROM " & from), prms), r = cmd.ExecuteReader()
            While r.Read()
                For i = 0 To names.Count - 1
                    prms(names(i)) = If(r.IsDBNull(i), Nothing, If(isPtr(i), Pointer(table, r.GetInt64(i)), r.GetValue(i)))
                Next
                n += 1
            End While
        End Using
        Return n
    End Function

    ' A text pointer: the rowid, then 8 bytes of a hash of the table name.
    Shared Function Pointer(table As String, rowid As Long) As Byte()
        Dim p(15) As Byte
        BitConverter.GetBytes(rowid).CopyTo(p, 0)
        Dim hash = Security.Cryptography.MD5.Create().ComputeHash(Encoding.UTF8.GetBytes(table.Trim("["c, "]"c).ToLowerInvariant()))
        Array.Copy(hash, 0, p, 8, 8)
        Return p
    End Function

    Shared Sub ReadText(table As String, column As String, ptr As Byte(), offset As Long, size As Long, w As TokenWriter, done As Byte)
        If ptr Is Nothing OrElse ptr.Length <> 16 OrElse Not Pointer(table, BitConverter.ToInt64(ptr, 0)).SequenceEqual(ptr) Then
            Throw New Exception("The text, ntext, or image pointer value conflicts with the column name specified.")
        End If
        Dim prms As New Dictionary(Of String, Object) From {{"@o", offset + 1}, {"@s", size}, {"@r", BitConverter.ToInt64(ptr, 0)}}
        Using cmd = Command(Translate("SELECT substr(" & column & ", @o, @s) AS " & column & " FROM " & table & " WHERE rowid = @r"), prms), r = cmd.ExecuteReader()
            SendSet(r, w, done, TypeInfo.Bytes)
        End Using
    End Sub

    ' COLMETADATA, ROWs and a DONE with the row count; the first row is read before the metadata so that
    ' expressions can take their wire type from their value.
    Shared Sub SendSet(r As SqliteDataReader, w As TokenWriter, done As Byte, force As TypeInfo)
        Dim n = r.FieldCount, has = r.Read(), names(n - 1) As String, types(n - 1) As TypeInfo, decl(n - 1) As String
        For i = 0 To n - 1
            names(i) = r.GetName(i)
            decl(i) = r.GetDataTypeName(i).ToLowerInvariant()
            types(i) = If(force, KindOf(decl(i), If(has AndAlso decl(i) = "", r.GetValue(i), Nothing)))
        Next
        w.ColMeta(names, types)
        Dim count = 0
        While has
            Dim values(n - 1) As Object
            For i = 0 To n - 1
                values(i) = Value(r, i, types(i), decl(i))
            Next
            w.Row(types, values)
            count += 1
            has = r.Read()
        End While
        w.Done(done, &H11, &HC1, count)
    End Sub

    Shared Function KindOf(decl As String, v As Object) As TypeInfo
        If decl = "" Then
            If TypeOf v Is Long Then Return If(CLng(v) >= Integer.MinValue AndAlso CLng(v) <= Integer.MaxValue, TypeInfo.Int4, TypeInfo.Int8)
            If TypeOf v Is Double Then Return TypeInfo.Float
            Return If(TypeOf v Is Byte(), TypeInfo.Bytes, TypeInfo.NText)
        End If
        If decl.StartsWith("bigint") Then Return TypeInfo.Int8
        If decl.Contains("int") Then Return TypeInfo.Int4
        If decl.StartsWith("bit") Then Return TypeInfo.Bit
        If Regex.IsMatch(decl, "binary|image|blob") Then Return TypeInfo.Bytes
        If Regex.IsMatch(decl, "float|real|double") Then Return TypeInfo.Float
        Return TypeInfo.NText
    End Function

    Shared Function Value(r As SqliteDataReader, i As Integer, t As TypeInfo, decl As String) As Object
        If r.IsDBNull(i) Then Return Nothing
        If t Is TypeInfo.NText Then
            ' A declared column is read raw, so a date stays the text it was stored as.
            Return If(decl <> "", r.GetString(i), Convert.ToString(r.GetValue(i), CultureInfo.InvariantCulture))
        End If
        Dim v = r.GetValue(i)
        If t Is TypeInfo.Bytes Then Return If(TypeOf v Is Byte(), v, Encoding.UTF8.GetBytes(Convert.ToString(v, CultureInfo.InvariantCulture)))
        If t Is TypeInfo.Float Then Return Convert.ToDouble(v)
        If t Is TypeInfo.Int4 Then Return Convert.ToInt32(v)
        Return Convert.ToInt64(v)
    End Function

    Shared ReadOnly Tokens As New Regex(
        "\bLIKE\s+N?'(?<like>(?:[^']|'')*)'|\bN(?<nlit>'(?:[^']|'')*')|'(?:[^']|'')*'|\[(?:[^\]]|\]\])*\]|--[^\r\n]*" &
        "|\bCOLLATE\s+database_default\b|\bGETDATE\s*\(\s*\)|\bDATALENGTH\b|\b0x(?<hex>[0-9A-F]*)" &
        "|\bint\s+IDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)(?<nn>\s+NOT\s+NULL)?\s+PRIMARY\s+KEY\b" &
        "|\b(?<text>n?(?:var)?char\s*\(\s*(?:\d+|max)\s*\)|n?text\b)", RegexOptions.IgnoreCase)

    ' T-SQL to SQLite: literals, [identifiers] and comments are kept as they are (less an N prefix); SQL Server's
    ' LIKE brackets become ESCAPE '\'; text columns of new tables compare case-insensitively, as SQL Server's do.
    Shared Function Translate(sql As String) As String
        Dim create = Regex.IsMatch(sql, "\bCREATE\s+TABLE\b", RegexOptions.IgnoreCase)
        Return Tokens.Replace(sql,
            Function(m)
                Dim v = m.Value, u = v.ToUpperInvariant()
                If m.Groups("like").Success Then
                    Return "LIKE '" & Regex.Replace(m.Groups("like").Value, "\[(.)\]|\\",
                        Function(x) If(x.Value = "\", "\\", If("%_\".Contains(x.Groups(1).Value), "\", "") & x.Groups(1).Value)) & "' ESCAPE '\'"
                End If
                If m.Groups("nlit").Success Then Return m.Groups("nlit").Value
                If m.Groups("hex").Success Then Return "X'" & m.Groups("hex").Value & "'"
                If m.Groups("text").Success Then Return If(create, v & " COLLATE NOCASE", v)
                If u.StartsWith("INT") Then Return "integer" & m.Groups("nn").Value & " PRIMARY KEY AUTOINCREMENT"
                If u.StartsWith("COLLATE") Then Return "COLLATE NOCASE"
                If u.StartsWith("GETDATE") Then Return "datetime('now','localtime')"
                If u = "DATALENGTH" Then Return "length"
                ' SQLite's [identifiers] cannot hold ], so one with ]] becomes a "quoted" one.
                If v.StartsWith("[") AndAlso v.Contains("]]") Then Return """" & v.Substring(1, v.Length - 2).Replace("]]", "]").Replace("""", """""") & """"
                Return v
            End Function)
    End Function
End Class
