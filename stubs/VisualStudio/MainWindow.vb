' Stand-in for Visual Studio itself: the host that loads an add-in, with a "Standard" toolbar,
' one text document, a status bar and tool windows. Run as: VisualStudio.exe ADDIN.dll [DOCUMENT.txt]
Imports System.Collections.Generic
Imports System.Linq
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports EnvDTE
Imports Extensibility
Imports Microsoft.VisualStudio.CommandBars

Public Class MainWindow
    Inherits Form

    Private ReadOnly addInPath As String
    Private ReadOnly toolBar As New ToolStrip With {.Text = "Standard"}
    Private ReadOnly statusLabel As New ToolStripStatusLabel
    Private ReadOnly progress As New ToolStripProgressBar With {.Visible = False}
    Private ReadOnly document As TextBox
    ' Full command name -> {button text, tooltip}.
    Private ReadOnly commandTable As New Dictionary(Of String, String())
    Private ReadOnly windowList As New List(Of ToolWindow)
    Private addIn As Object
    Private dte As _DTE
    Private loaded As Boolean

    <STAThread>
    Public Shared Sub Main(ByVal args As String())
        If args.Length < 1 Then
            Console.Error.WriteLine("usage: VisualStudio.exe ADDIN.dll [DOCUMENT.txt]")
            Return
        End If
        Application.EnableVisualStyles()
        Application.Run(New MainWindow(args(0), If(args.Length > 1, args(1), Nothing)))
    End Sub

    ''' <summary>The add-in is loaded when the window is first shown, or by LoadAddIn.</summary>
    Public Sub New(ByVal addInPath As String, Optional ByVal documentPath As String = Nothing)
        Me.addInPath = IO.Path.GetFullPath(addInPath)
        Text = "Visual Studio"
        Size = New Drawing.Size(800, 600)
        If documentPath IsNot Nothing Then
            document = New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Both, .WordWrap = False,
                                         .Dock = DockStyle.Fill, .Text = IO.File.ReadAllText(documentPath)}
            Text = IO.Path.GetFileName(documentPath) & " - Visual Studio"
            document.Select(0, 0) ' the caret starts at the top, nothing selected
            Controls.Add(document)
        End If
        Dim status As New StatusStrip
        status.Items.AddRange(New ToolStripItem() {statusLabel, progress})
        Controls.Add(toolBar)
        Controls.Add(status)
    End Sub

#Region " Surface for tests "

    ''' <summary>Loads the add-in and calls OnConnection (once; later calls do nothing).</summary>
    Public Sub LoadAddIn()
        If loaded Then Return
        loaded = True
        ' An assembly asked for by name (e.g. a resource reader's type) that only the add-in's
        ' folder has, in whatever version it has there.
        AddHandler AppDomain.CurrentDomain.AssemblyResolve,
            Function(s, e)
                Dim file As String = IO.Path.Combine(IO.Path.GetDirectoryName(addInPath), New AssemblyName(e.Name).Name & ".dll")
                Return If(IO.File.Exists(file), Assembly.LoadFrom(file), Nothing)
            End Function
        Dim asm As Assembly = Assembly.LoadFrom(addInPath)
        Dim t As Type = TypesOf(asm).First(Function(x) x.IsClass AndAlso GetType(IDTExtensibility2).IsAssignableFrom(x))
        Dim progId As String = If(t.GetCustomAttribute(Of ProgIdAttribute)()?.Value, t.FullName)
        addIn = Activator.CreateInstance(t)
        dte = Fake.Make(Of _DTE)(Nothing, AddressOf DteCall)
        Dim addInObject As AddIn = Fake.Make(Of AddIn)(progId, AddressOf AddInCall)
        Dim custom As Array = New Object() {}
        CType(addIn, IDTExtensibility2).OnConnection(dte, ext_ConnectMode.ext_cm_AfterStartup, addInObject, custom)
    End Sub

    ''' <summary>
    ''' Does what a click on the toolbar button with this caption does: QueryStatus, then Exec
    ''' when the command is enabled. Returns Exec's handled (False when not enabled).
    ''' </summary>
    Public Function PressButton(ByVal caption As String) As Boolean
        Return Execute(toolBar.Items.Cast(Of ToolStripItem)().First(Function(i) i.Text = caption).Name)
    End Function

    Public ReadOnly Property ButtonCaptions As String()
        Get
            Return toolBar.Items.Cast(Of ToolStripItem)().Select(Function(i) i.Text).ToArray()
        End Get
    End Property

    ''' <summary>Full names of the commands that add-ins added.</summary>
    Public ReadOnly Property CommandNames As String()
        Get
            Return commandTable.Keys.ToArray()
        End Get
    End Property

    ''' <summary>Tool windows created, shown or closed (hidden), until shutdown disposes them.</summary>
    Public ReadOnly Property ToolWindows As ToolWindow()
        Get
            Return windowList.ToArray()
        End Get
    End Property

    ''' <summary>The document's text; Nothing when no document was given.</summary>
    Public ReadOnly Property DocumentText As String
        Get
            Return document?.Text
        End Get
    End Property

    ''' <summary>The caret's character offset in the document.</summary>
    Public Property Caret As Integer
        Get
            Return document.SelectionStart
        End Get
        Set(ByVal value As Integer)
            document.SelectionStart = value
            document.SelectionLength = 0
        End Set
    End Property

    ''' <summary>Closes the main window: OnBeginShutdown, then OnDisconnection(ext_dm_HostShutdown).</summary>
    Public Sub Shutdown()
        Disconnect()
        Close()
    End Sub

#End Region

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        LoadAddIn()
        MyBase.OnLoad(e)
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        Disconnect()
        MyBase.OnFormClosed(e)
    End Sub

    Private Sub Disconnect()
        If addIn Is Nothing Then Return
        Dim ext As IDTExtensibility2 = CType(addIn, IDTExtensibility2)
        addIn = Nothing
        Dim custom As Array = New Object() {}
        ext.OnBeginShutdown(custom)
        ext.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, custom)
        ' Each window goes; the control it hosted lives on until its add-in disposes it.
        For Each w As ToolWindow In windowList
            w.Form.Controls.Remove(w.Host)
            w.Form.Dispose()
        Next
        windowList.Clear()
    End Sub

    Private Function Execute(ByVal commandName As String) As Boolean
        If addIn Is Nothing Then Return False
        Dim target As IDTCommandTarget = CType(addIn, IDTCommandTarget)
        Dim status As vsCommandStatus = vsCommandStatus.vsCommandStatusUnsupported
        Dim text As Object = Nothing
        target.QueryStatus(commandName, vsCommandStatusTextWanted.vsCommandStatusTextWantedNone, status, text)
        If (status And vsCommandStatus.vsCommandStatusEnabled) = 0 Then Return False
        Dim varIn As Object = Nothing, varOut As Object = Nothing, handled As Boolean
        target.Exec(commandName, vsCommandExecOption.vsCommandExecOptionDoDefault, varIn, varOut, handled)
        Return handled
    End Function

    Private Shared Function TypesOf(ByVal asm As Assembly) As IEnumerable(Of Type)
        Try
            Return asm.GetTypes()
        Catch ex As ReflectionTypeLoadException
            Return ex.Types.Where(Function(t) t IsNot Nothing)
        End Try
    End Function

    ''' <summary>
    ''' The class with this ProgId attribute, from the loaded assemblies or those beside the
    ''' add-in (each loaded by name first, so a copy the host already has is the one used).
    ''' </summary>
    Private Function FindProgId(ByVal progId As String) As Type
        Dim beside As IEnumerable(Of Assembly) =
            IO.Directory.GetFiles(IO.Path.GetDirectoryName(addInPath), "*.dll").Select(
                Function(file)
                    Try
                        Try
                            Return Assembly.Load(AssemblyName.GetAssemblyName(file))
                        Catch ex As IO.FileNotFoundException
                            Return Assembly.LoadFrom(file)
                        End Try
                    Catch ex As BadImageFormatException
                        Return Nothing
                    End Try
                End Function)
        For Each asm As Assembly In AppDomain.CurrentDomain.GetAssemblies().Where(Function(a) Not a.IsDynamic AndAlso Not a.GlobalAssemblyCache).Concat(beside)
            If asm Is Nothing Then Continue For
            For Each t As Type In TypesOf(asm)
                If t.GetCustomAttribute(Of ProgIdAttribute)()?.Value = progId Then Return t
            Next
        Next
        Throw New COMException("Class not registered: " & progId, &H80040154)
    End Function

#Region " The objects handed to the add-in, one handler per kind "

    Private Function DteCall(ByVal target As Object, ByVal member As String, ByVal a As Object()) As Object
        Select Case member
            Case "get_Commands" : Return Fake.Make(Of Commands)(Nothing, AddressOf CommandsCall)
            Case "get_CommandBars" : Return Fake.Make(Of _CommandBars)(Nothing, AddressOf CommandBarsCall)
            Case "get_Windows" : Return Fake.Make(Of Windows)(Nothing, AddressOf WindowsCall)
            Case "get_MainWindow" : Return Fake.Make(Of Window)(Nothing, AddressOf WindowCall)
            Case "get_StatusBar" : Return Fake.Make(Of EnvDTE.StatusBar)(Nothing, AddressOf StatusBarCall)
            Case "get_ActiveDocument"
                If document Is Nothing Then Return Nothing
                Return Fake.Make(Of Document)(Nothing, AddressOf DocumentCall)
        End Select
        Return Fake.Missing(member)
    End Function

    ' target: the add-in's ProgID.
    Private Function AddInCall(ByVal target As Object, ByVal member As String, ByVal a As Object()) As Object
        Select Case member
            Case "get_ProgID" : Return target
            Case "get_Object" : Return addIn
            Case "get_DTE" : Return dte
        End Select
        Return Fake.Missing(member)
    End Function

    Private Function CommandsCall(ByVal target As Object, ByVal member As String, ByVal a As Object()) As Object
        Select Case member
            Case "AddNamedCommand"
                ' (AddInInstance, Name, ButtonText, Tooltip, MSOButton, Bitmap, ContextUIGUIDs, DisabledFlags)
                Dim name As String = CType(a(0), AddIn).ProgID & "." & CStr(a(1))
                If commandTable.ContainsKey(name) Then Throw New ArgumentException("Command already exists: " & name)
                commandTable(name) = {CStr(a(2)), CStr(a(3))}
                Return Fake.Make(Of Command)(name, AddressOf CommandCall)
            Case "Item"
                Dim name As String = CStr(a(0))
                If Not commandTable.ContainsKey(name) Then Throw New ArgumentException("No such command: " & name)
                Return Fake.Make(Of Command)(name, AddressOf CommandCall)
        End Select
        Return Fake.Missing(member)
    End Function

    ' target: the command's full name.
    Private Function CommandCall(ByVal target As Object, ByVal member As String, ByVal a As Object()) As Object
        Dim name As String = CStr(target)
        Select Case member
            Case "get_Name" : Return name
            Case "AddControl"
                ' (Owner As CommandBar, Position): 1-based position on the bar.
                Dim bar As ToolStrip = CType(CType(a(0), Fake).Target, ToolStrip)
                Dim button As New ToolStripButton(commandTable(name)(0)) With {.Name = name, .ToolTipText = commandTable(name)(1)}
                AddHandler button.Click, Sub() Execute(name)
                bar.Items.Insert(Math.Max(0, Math.Min(CInt(a(1)) - 1, bar.Items.Count)), button)
                Return Fake.Make(Of CommandBarButton)(button, AddressOf ButtonCall)
            Case "Delete"
                commandTable.Remove(name)
                For Each item As ToolStripItem In toolBar.Items.Cast(Of ToolStripItem)().Where(Function(i) i.Name = name).ToArray()
                    toolBar.Items.Remove(item)
                    item.Dispose()
                Next
                Return Nothing
        End Select
        Return Fake.Missing(member)
    End Function

    Private Function CommandBarsCall(ByVal target As Object, ByVal member As String, ByVal a As Object()) As Object
        If member = "get_Item" AndAlso CStr(a(0)) = toolBar.Text Then Return Fake.Make(Of CommandBar)(toolBar, AddressOf CommandBarCall)
        If member = "get_Item" Then Throw New ArgumentException("No such command bar: " & CStr(a(0)))
        Return Fake.Missing(member)
    End Function

    ' The CommandBar and its CommandBarControls; target: the ToolStrip.
    Private Function CommandBarCall(ByVal target As Object, ByVal member As String, ByVal a As Object()) As Object
        Dim bar As ToolStrip = CType(target, ToolStrip)
        Select Case member
            Case "get_Name" : Return bar.Text
            Case "get_Controls" : Return Fake.Make(Of CommandBarControls)(bar, AddressOf CommandBarCall)
            Case "get_Count" : Return bar.Items.Count
            Case "FindControl"
                ' (Type, Id, Tag, Visible, Recursive): found by Tag.
                Dim item As ToolStripItem = bar.Items.Cast(Of ToolStripItem)().FirstOrDefault(Function(i) i.Tag IsNot Nothing AndAlso Equals(i.Tag, a(2)))
                If item Is Nothing Then Return Nothing
                Return Fake.Make(Of CommandBarButton)(item, AddressOf ButtonCall)
        End Select
        Return Fake.Missing(member)
    End Function

    ' target: the ToolStripButton.
    Private Function ButtonCall(ByVal target As Object, ByVal member As String, ByVal a As Object()) As Object
        Dim button As ToolStripItem = CType(target, ToolStripItem)
        Select Case member
            Case "get_Caption" : Return button.Text
            Case "get_Tag" : Return If(button.Tag, "")
            Case "set_Tag" : button.Tag = a(0)
            Case "set_Style", "set_Picture" ' the button keeps showing its caption
            Case Else : Return Fake.Missing(member)
        End Select
        Return Nothing
    End Function

    Private Function WindowsCall(ByVal target As Object, ByVal member As String, ByVal a As Object()) As Object
        If member <> "CreateToolWindow" Then Return Fake.Missing(member)
        ' (AddInInst, ProgID, Caption, GuidPosition, ByRef DocObj)
        Dim host As Control = CType(Activator.CreateInstance(FindProgId(CStr(a(1)))), Control)
        Dim w As New ToolWindow(CStr(a(2)), host)
        windowList.Add(w)
        a(4) = host
        Return Fake.Make(Of Window)(w, AddressOf WindowCall)
    End Function

    ' A tool window, or the main window when target is Nothing.
    Private Function WindowCall(ByVal target As Object, ByVal member As String, ByVal a As Object()) As Object
        Dim w As ToolWindow = CType(target, ToolWindow)
        If w Is Nothing Then
            If member = "get_LinkedWindows" Then Return Fake.Make(Of LinkedWindows)(Nothing, AddressOf LinkedWindowsCall)
            Return Fake.Missing(member)
        End If
        Select Case member
            Case "get_Visible" : Return w.Form.Visible
            Case "set_Visible" : w.Form.Visible = CBool(a(0))
            Case "get_Caption" : Return w.Form.Text
            Case "set_Caption" : w.Form.Text = CStr(a(0))
            Case "get_AutoHides" : Return False
            Case "Close"
                ' As in Visual Studio, the window only hides: the same Window object shows it
                ' again with its control. Shutdown disposes it.
                w.Form.Hide()
            Case Else : Return Fake.Missing(member)
        End Select
        Return Nothing
    End Function

    Private Function LinkedWindowsCall(ByVal target As Object, ByVal member As String, ByVal a As Object()) As Object
        If member <> "Add" Then Return Fake.Missing(member)
        CType(CType(a(0), Fake).Target, ToolWindow).Docked = True
        Return Nothing
    End Function

    Private Function StatusBarCall(ByVal target As Object, ByVal member As String, ByVal a As Object()) As Object
        If member <> "Progress" Then Return Fake.Missing(member)
        ' (InProgress, Label, AmountCompleted, Total)
        Dim inProgress As Boolean = CBool(a(0))
        statusLabel.Text = If(inProgress, CStr(a(1)), "")
        progress.Visible = inProgress
        If inProgress Then
            progress.Maximum = Math.Max(1, CInt(a(3)))
            progress.Value = Math.Max(0, Math.Min(CInt(a(2)), progress.Maximum))
        End If
        Return Nothing
    End Function

    ' The active Document, its ProjectItem, its TextDocument and TextSelection.
    Private Function DocumentCall(ByVal target As Object, ByVal member As String, ByVal a As Object()) As Object
        Select Case member
            Case "get_ProjectItem" : Return Fake.Make(Of ProjectItem)(Nothing, AddressOf DocumentCall)
            Case "get_Document" : Return Fake.Make(Of Document)(Nothing, AddressOf DocumentCall)
            Case "Object"
                If CStr(a(0)) = "TextDocument" Then Return Fake.Make(Of TextDocument)(Nothing, AddressOf DocumentCall)
            Case "get_Selection" : Return Fake.Make(Of TextSelection)(Nothing, AddressOf DocumentCall)
            Case "get_ActivePoint" : Return Fake.Make(Of VirtualPoint)(New StrongBox(Of Integer)(Caret), AddressOf PointCall)
            Case "CreateEditPoint"
                Dim at As Integer = If(a(0) Is Nothing, 0, CType(CType(a(0), Fake).Target, StrongBox(Of Integer)).Value)
                Return Fake.Make(Of EditPoint)(New StrongBox(Of Integer)(at), AddressOf PointCall)
        End Select
        Return Fake.Missing(member)
    End Function

    ' A VirtualPoint or EditPoint; target: its character offset in the document.
    Private Function PointCall(ByVal target As Object, ByVal member As String, ByVal a As Object()) As Object
        If member <> "Insert" Then Return Fake.Missing(member)
        Dim at As StrongBox(Of Integer) = CType(target, StrongBox(Of Integer))
        Dim text As String = CStr(a(0))
        at.Value = Math.Min(at.Value, document.TextLength)
        document.Text = document.Text.Insert(at.Value, text)
        at.Value += text.Length
        Caret = at.Value
        Return Nothing
    End Function

#End Region

End Class

''' <summary>A tool window made by Windows.CreateToolWindow: a form hosting the ProgID's control.</summary>
Public Class ToolWindow
    Public ReadOnly Property Form As New Form With {.Size = New Drawing.Size(400, 300)}
    ''' <summary>The control created from the ProgID (handed back as DocObj).</summary>
    Public ReadOnly Property Host As Control
    Public Property Docked As Boolean

    Friend Sub New(ByVal caption As String, ByVal host As Control)
        Me.Host = host
        Form.Text = caption
        host.Dock = DockStyle.Fill
        Form.Controls.Add(host)
        ' As in Visual Studio, the user closing a tool window only hides it.
        AddHandler Form.FormClosing,
            Sub(s, e)
                If e.CloseReason = CloseReason.UserClosing Then
                    e.Cancel = True
                    Form.Hide()
                End If
            End Sub
    End Sub

    Public ReadOnly Property Caption As String
        Get
            Return Form.Text
        End Get
    End Property

    Public ReadOnly Property Visible As Boolean
        Get
            Return Form.Visible
        End Get
    End Property

    ''' <summary>The control the host control hosts (Nothing before HostUserControl).</summary>
    Public ReadOnly Property HostedControl As Control
        Get
            Return If(Host.Controls.Count > 0, Host.Controls(0), Nothing)
        End Get
    End Property
End Class
