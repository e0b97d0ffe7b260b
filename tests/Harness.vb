Imports System.Diagnostics
Imports System.Net
Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs every test body on one UI thread and answers modal forms and message boxes the way a
''' user would, from a timer that keeps ticking inside their modal loops.
''' </summary>
Public Module UI
    ''' <summary>
    ''' Hidden form created on the UI thread; its handle is what Invoke and BeginInvoke marshal
    ''' through, and CloseAll leaves it open so later tests reuse the same thread.
    ''' </summary>
    Private anchor As Form
    ''' <summary>
    ''' Pending answers, each a predicate that returns True once it has claimed a form; Tick removes
    ''' a claimed one, and Run fails the test if any are still here when the body ends.
    ''' </summary>
    Private ReadOnly replies As New List(Of Func(Of Form, Boolean))
    ''' <summary>
    ''' Message boxes already answered, so a box that is still visible on the next tick after its
    ''' DialogResult was set is not read twice.
    ''' </summary>
    Private ReadOnly closed As New HashSet(Of Form)
    ''' <summary>
    ''' Text of every message box answered, in the order they appeared; the Library constructor
    ''' clears it so each test starts with an empty list.
    ''' </summary>
    Public ReadOnly Messages As New List(Of String)
    Public MessageReply As DialogResult = DialogResult.Yes
    ''' <summary>
    ''' First exception thrown inside a reply; Run rethrows it after the body returns, then resets
    ''' it.
    ''' </summary>
    Private replyError As Exception

    ''' <summary>
    ''' The UI thread is made on the first call only; each call then runs the body synchronously on
    ''' it and reports one failure: the body's own exception first, then a reply's error, then any
    ''' answer that never found its form.
    ''' </summary>
    Public Sub Run(ByVal action As Action)
        If anchor Is Nothing Then
            ' The caller waits on this event until the anchor exists and the timer runs; without
            ' it, anchor.Invoke below could find anchor still Nothing.
            Dim ready As New ManualResetEvent(False)
            Dim t As New Thread(Sub()
                                    anchor = New Form
                                    ' Reading Handle forces the window to be created on this
                                    ' thread, because Invoke needs a handle and the anchor is
                                    ' never shown.
                                    Dim h As IntPtr = anchor.Handle
                                    ' A Windows Forms timer ticks through this thread's message
                                    ' loop, so it keeps firing inside every ShowDialog and message
                                    ' box loop that the test body opens on the same thread.
                                    Dim timer As New System.Windows.Forms.Timer With {.Interval = 20}
                                    AddHandler timer.Tick, AddressOf Tick
                                    timer.Start()
                                    ready.Set()
                                    ' Application.Run with no form pumps messages until the
                                    ' process ends; the thread is a background thread, so it does
                                    ' not keep the test run alive.
                                    Application.Run()
                                End Sub)
            t.IsBackground = True
            ' Windows Forms dialogs and the clipboard used in the tests need a single-threaded
            ' apartment.
            t.SetApartmentState(ApartmentState.STA)
            t.Start()
            ready.WaitOne()
        End If
        Dim err As Exception = Nothing
        ' Invoke blocks until the body returns; the exception is caught here and carried out
        ' through err, so it is raised on the test thread instead.
        anchor.Invoke(New MethodInvoker(Sub()
                                            Try
                                                action()
                                            Catch ex As Exception
                                                err = ex
                                            End Try
                                        End Sub))
        If err Is Nothing Then err = replyError
        replyError = Nothing
        ' An answer left over means its form never opened; for example, two answers registered
        ' with only one form shown gives "1 answered form(s) never opened".
        If err Is Nothing AndAlso replies.Count > 0 Then err = New InvalidOperationException(replies.Count & " answered form(s) never opened")
        ' Cleared on every path, so a failed test leaves no answers for the next one.
        replies.Clear()
        ' Rethrowing through ExceptionDispatchInfo keeps the stack trace from the UI thread.
        If err IsNot Nothing Then ExceptionDispatchInfo.Capture(err).Throw()
    End Sub

    ''' <summary>Answers the next shown form of type T (and class name); a reply may open further modal forms.</summary>
    Public Sub Answer(Of T As Form)(ByVal reply As Action(Of T), Optional ByVal name As String = Nothing)
        ' The match uses the runtime type, and the class name when given; Answer(Of Form) with a
        ' name such as "DialogForm" reaches a form whose class the tests cannot name as a type.
        replies.Add(Function(f)
                        If Not TypeOf f Is T OrElse (name IsNot Nothing AndAlso f.GetType().Name <> name) Then Return False
                        ' The reply is posted rather than run inside Tick, so Tick returns at once
                        ' and the reply runs in the form's own modal loop; any dialog the reply
                        ' opens gets its own loop, where the timer can answer it in turn.
                        anchor.BeginInvoke(New MethodInvoker(Sub()
                                                                 Try
                                                                     reply(CType(f, T))
                                                                 Catch ex As Exception
                                                                     ' If(replyError, ex) keeps the first failure when
                                                                     ' several replies throw.
                                                                     replyError = If(replyError, ex)
                                                                     ' A failed reply ends its form, so the test fails instead of waiting.
                                                                     f.Close()
                                                                 End Try
                                                             End Sub))
                        Return True
                    End Function)
    End Sub

    ' A message box is read and closed with MessageReply; other forms wait until none is open.
    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
        ' Only visible forms count, minus message boxes already answered; a tick handles at most
        ' one form, so nested dialogs are answered one per tick.
        Dim forms As Form() = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso Not closed.Contains(f)).ToArray()
        ' Message boxes are recognised by runtime class name, and their text is read by reflection
        ' from the private field msgbox_text.
        For Each f As Form In forms.Where(Function(x) x.GetType().Name = "MessageBoxForm")
            closed.Add(f)
            Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
            ' Setting DialogResult ends the box's modal loop with MessageReply; Return leaves the
            ' other forms for later ticks.
            f.DialogResult = MessageReply
            Return
        Next
        ' Forms are tried newest first, so the top modal dialog is matched before a form that
        ' opened earlier and still waits beneath it.
        For Each f As Form In forms.Reverse()
            ' A copy is iterated because a match removes its entry; answers are tried in
            ' registration order, so of two answers for the same type the earlier one wins.
            For Each r As Func(Of Form, Boolean) In replies.ToArray()
                If r(f) Then
                    replies.Remove(r)
                    Return
                End If
            Next
        Next
    End Sub

    ''' <summary>Disposes every form a test left open.</summary>
    Public Sub CloseAll()
        ' Snapshot first, since each Dispose removes a form from OpenForms; the anchor is skipped
        ' so the UI thread keeps serving later tests.
        For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x IsNot anchor).ToArray()
            f.Dispose()
        Next
    End Sub

    ''' <summary>Raises a control's protected On... event method, as a user's action would.</summary>
    Public Sub Raise(ByVal target As Object, ByVal method As String, ByVal args As Object)
        ' The method is looked up by name and by the exact runtime type of args, so a KeyEventArgs
        ' reaches OnKeyDown(KeyEventArgs); with no such overload GetMethod returns Nothing and the
        ' call fails.
        target.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Type() {args.GetType()}, Nothing).Invoke(target, New Object() {args})
    End Sub

    ''' <summary>Calls a private member of the add-in.</summary>
    Public Function CallPrivate(ByVal target As Object, ByVal method As String, ParamArray args As Object()) As Object
        ' A Type as target means a Shared method, called with no instance; any other object
        ' supplies both the type and the instance.
        Dim t As Type = If(TypeOf target Is Type, CType(target, Type), target.GetType())
        Return t.GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static).Invoke(If(TypeOf target Is Type, Nothing, target), args)
    End Function
End Module

''' <summary>
''' A fresh library: the SQL Server stand-in on a free loopback port with a new database made from
''' the schema and the README's example, a default profile beside the add-in, and the Visual Studio
''' stand-in that loads the add-in.
''' </summary>
Public Class Library
    Implements IDisposable

    ''' <summary>
    ''' Walks up from the test output folder to the folder holding the solution file, so the schema
    ''' and example paths work from any build folder.
    ''' </summary>
    Public Shared ReadOnly Root As String = FindRoot(AppDomain.CurrentDomain.BaseDirectory)
    ''' <summary>
    ''' The add-in assembly's location, handed to the host so it loads the same build the tests
    ''' reference.
    ''' </summary>
    Public Shared ReadOnly AddInPath As String = GetType(Connect).Assembly.Location
    ''' <summary>
    ''' Log that the notepad.exe script appends each opened path to; each new Library deletes it.
    ''' </summary>
    Public Shared ReadOnly OpenLog As String = Path.Combine(Path.GetTempPath(), "opened.log")
    Public ReadOnly Port As Integer
    Public Host As VisualStudio.MainWindow
    Private ReadOnly server As Process
    ''' <summary>
    ''' A new database file per Library, so tests never share data; Dispose deletes it.
    ''' </summary>
    Private ReadOnly db As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".db")

    Public Sub New()
        ' Binding to port 0 makes the system pick a free loopback port; the listener stops at once
        ' so the server can bind that port.
        Dim listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Dim table As String = """" & Path.Combine(Root, "src", "CodeLibTable.sql") & """"
        ' Arguments are the port, the database file, the login, a TableName=Snippets and a
        ' TableName=Algorithms setting each followed by the quoted CodeLibTable.sql path, and the
        ' example SQL; output is redirected so the ready line can be read.
        server = Process.Start(New ProcessStartInfo("mono", String.Format("SqlServer.exe {0} ""{1}"" sa sa-pw TableName=Snippets {2} TableName=Algorithms {2} ""{3}""",
            Port, db, table, Path.Combine(Root, "example", "Example.sql"))) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory})
        Dim line As String
        ' Blocks until the server prints a line starting with "listening"; end of output also ends
        ' the loop, so a server that exits early does not hang the constructor.
        Do
            line = server.StandardOutput.ReadLine()
        Loop Until line Is Nothing OrElse line.StartsWith("listening")
        ' A default Example profile pointing at this port, so the add-in connects here without
        ' asking.
        WriteProfiles(True)
        File.Delete(OpenLog)
        Messages.Clear()
        ' Removes stored add-in settings, so a test sees only the settings it saves itself.
        DeleteSettings()
    End Sub

    ' The program that opens a file with no desktop opener here: a notepad.exe on PATH that logs it.
    Shared Sub New()
        ' The shared constructor runs once, before the first Library is made, so every test shares
        ' one opener script.
        Dim dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "opener")).FullName
        ' A shell script named notepad.exe that appends its first argument to OpenLog, which J15
        ' reads back.
        File.WriteAllText(Path.Combine(dir, "notepad.exe"), "#!/bin/sh" & vbLf & "echo ""$1"" >> """ & OpenLog & """" & vbLf)
        ' The script needs the execute bit to run; WaitForExit makes sure it is set before any
        ' test starts.
        Process.Start("chmod", "+x """ & Path.Combine(dir, "notepad.exe") & """").WaitForExit()
        ' Prepended so this notepad.exe is found ahead of any other; the change affects only this
        ' process and the processes it starts.
        Environment.SetEnvironmentVariable("PATH", dir & ":" & Environment.GetEnvironmentVariable("PATH"))
    End Sub

    Private Shared Function FindRoot(ByVal dir As String) As String
        ' TrimEnd drops a trailing separator so GetDirectoryName returns the parent: "/a/b/bin/"
        ' becomes "/a/b/bin", then "/a/b".
        Do Until File.Exists(Path.Combine(dir, "CodeLibSQLVS.sln"))
            dir = Path.GetDirectoryName(dir.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Return dir
    End Function

    Public ReadOnly Property Profile(ByVal name As String, ByVal selected As String, Optional ByVal port As Integer = 0) As String
        Get
            ' One profile item in the add-in's XML; port 0 means this library's own port, and the
            ' password is stored through ExecEncrypt with GLBunion, so the file never holds it in
            ' plain text.
            Return String.Format("<item name='{0}' selected='{1}'><ServerName>127.0.0.1,{2}</ServerName><UseTrusted>False</UseTrusted><UserName>sa</UserName><Password>{3}</Password></item>",
                                 name, selected, If(port = 0, Me.Port, port), ExecEncrypt("sa-pw", GLBunion))
        End Get
    End Property

    ''' <summary>The profile file beside the add-in, with the example profile as default or none.</summary>
    Public Sub WriteProfiles(ByVal withDefault As Boolean, ParamArray more As String())
        ' Extra items follow the default; WriteProfiles(True, Profile("Other", "0")) writes
        ' Example, marked selected, and Other after it.
        File.WriteAllText(xmlPath, "<CodeLib><ConnectionProfileList>" & If(withDefault, Profile("Example", "1"), "") & String.Concat(more) & "</ConnectionProfileList></CodeLib>")
    End Sub

    Public Shared Sub DeleteSettings()
        Try
            ' DeleteSetting raises ArgumentException when nothing is stored under AppName; it is
            ' ignored so cleanup works with no settings.
            DeleteSetting(AppName)
        Catch ex As ArgumentException
        End Try
    End Sub

    ''' <summary>Starts the host with the add-in; with a user, presses its button and logs in.</summary>
    Public Sub Start(Optional ByVal user As String = "admin", Optional ByVal document As String = "Document.txt")
        ' A Nothing document starts the host with no open document; any other name is taken from
        ' the example folder.
        Host = New VisualStudio.MainWindow(AddInPath, If(document Is Nothing, Nothing, Path.Combine(Root, "example", document)))
        Host.Show()
        If user Is Nothing Then Return
        ' The login answer must be registered before the button is pressed, because the login form
        ' opens modally inside PressButton.
        Answer(Of frmLogin)(Sub(f)
                                f.txtUser.Text = user
                                f.txtPassword.Text = "secret"
                                f.btnOK.PerformClick()
                            End Sub)
        Host.PressButton("CodeLibSQLVS")
    End Sub

    Public ReadOnly Property Main As Global.CodeLibSQLVS.CodeLibSQLVS
        Get
            ' The add-in's shared main control; it is Nothing after the add-in unloads, as J19
            ' checks.
            Return _CodeLibSQLVS
        End Get
    End Property

    Public ReadOnly Property Viewer As CodeLibViewer
        Get
            Return Main._CodeLibViewer
        End Get
    End Property

    ''' <summary>Runs SQL on the library through its own connection; values are @p0, @p1...</summary>
    Public Function Query(ByVal sql As String, ParamArray values As Object()) As Object
        ' A separate connection to the CodeLib database, independent of the add-in's own SqlConn.
        Using conn As New SqlConnection(String.Format("initial catalog=CodeLib;data source=127.0.0.1,{0};user id=sa;password=sa-pw;", Port))
            conn.Open()
            Dim cmd As New SqlCommand(sql, conn)
            ' Values are bound by position: values(0) is @p0, values(1) is @p1.
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            ' ExecuteScalar returns the first column of the first row, Nothing for UPDATE or
            ' INSERT, and bit columns come back as Boolean, so tests compare with True and False.
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Public Sub Toolbar(ByVal button As ToolBarButton)
        ' Raised through the toolbar's protected handler, as a click on that button would.
        Raise(Main.ToolBar1, "OnButtonClick", New ToolBarButtonClickEventArgs(button))
    End Sub

    Public Shared Function Texts(ByVal lv As ListView, Optional ByVal column As Integer = 0) As String()
        ' SubItems(0) is the item's own text, so column 0 gives the item captions.
        Return lv.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(column).Text).ToArray()
    End Function

    Public Function Tables() As String()
        ' Nodes(0) is the root node; its children are the open tables.
        Return Main.tvCodeItems.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray()
    End Function

    Public Sub ShowItem(ByVal text As String, ByVal tab As TabPage)
        ' The node is selected first so the viewer fills with that item, then the wanted tab is
        ' shown.
        Main.tvCodeItems.SelectedNode = Node(text)
        Viewer.tbContent.SelectedTab = tab
    End Sub

    ''' <summary>The tree node with this text, anywhere under the root.</summary>
    Public Function Node(ByVal text As String) As TreeNode
        Return Find(Main.tvCodeItems.Nodes, text)
    End Function

    ''' <summary>
    ''' Depth-first, parent before children; with duplicate texts the first node in tree order is
    ''' returned, and Nothing when none matches.
    ''' </summary>
    Private Function Find(ByVal nodes As TreeNodeCollection, ByVal text As String) As TreeNode
        For Each n As TreeNode In nodes
            If n.Text = text Then Return n
            Dim hit As TreeNode = Find(n.Nodes, text)
            If hit IsNot Nothing Then Return hit
        Next
        Return Nothing
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ' Shutdown and CloseAll run on the UI thread that owns the forms; closing leftover
            ' dialogs keeps the next test's Tick from finding them.
            Run(Sub()
                    If Host IsNot Nothing AndAlso Not Host.IsDisposed Then Host.Shutdown()
                    CloseAll()
                End Sub)
        Finally
            ' In Finally, so the server is killed and the database removed even when shutdown
            ' throws.
            DeleteSettings()
            server.Kill()
            ' Waiting for exit lets the server release the database file before it is deleted.
            server.WaitForExit()
            File.Delete(db)
        End Try
    End Sub
End Class
