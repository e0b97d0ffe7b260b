' Stands in for Microsoft SQL Server (a small TDS server backed by SQLite), used because SQL Server can't be had here.
' Usage: SqlServer.exe PORT DBFILE LOGIN PASSWORD [NAME=VALUE | SCRIPT]...
' A new DBFILE gets CodeLib.sql (beside the exe) first; each NAME=VALUE sets an sqlcmd variable for the
' scripts after it. Then it serves TDS on 127.0.0.1:PORT until killed.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports System.Threading

Module Program
    Sub Main(args As String())
        If args.Length < 4 Then
            Console.Error.WriteLine("usage: SqlServer.exe PORT DBFILE LOGIN PASSWORD [NAME=VALUE | SCRIPT]...")
            Environment.Exit(2)
        End If
        Try
            Engine.Open(args(1))
            Dim vars As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each a In args.Skip(4)
                Dim m = Regex.Match(a, "^(\w+)=(.*)$", RegexOptions.Singleline)
                If m.Success Then vars(m.Groups(1).Value) = m.Groups(2).Value Else Engine.RunScript(a, vars)
            Next
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Environment.Exit(1)
        End Try
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("listening on 127.0.0.1:" & args(0))
        Console.Out.Flush()
        Do
            Dim client = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() Call New Session(client, args(2), args(3)).Run())
            t.IsBackground = True
            t.Start()
        Loop
    End Sub
End Module
