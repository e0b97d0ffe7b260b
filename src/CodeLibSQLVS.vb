' Runs a code-library browser inside the IDE. It creates the viewer and search tool windows,
' builds a SQL Server connection string from the selected profile in an XML file or from a
' connection dialog, logs in, and opens the library tables marked open. Each open table gets a
' ChildPage registered in collTabPages under its name, plus a tree node under the root that holds
' its items nested by ParentID; selecting a node loads that item's notes, code, files,
' dependencies and children into the viewer. The current table travels between methods through the
' shared curTabPage and strMDB, and one shared SqlConn, SqlComm and SqlReader serve every query,
' so handlers must keep these in step. CreateViewer has to run before anything touches
' _CodeLibViewer or _CodeLibSearch, which is why OnLoad calls it first.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports System.Reflection
Imports System.Resources
Imports ICSharpCode.TextEditor.Document
Imports ICSharpCode.SharpZipLib.Zip.Compression.Streams
Imports VSUserControlHostLib
Imports EnvDTE
Imports CodeLibSQLVS.gVariables

<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual), _
 System.Runtime.InteropServices.Guid("57A93D3E-E9D3-4f42-92D1-66EAFB522D5C"), _
 System.Runtime.InteropServices.ProgId("CodeLibSQLVS.CodeLibSQLVS")> _
Partial Public Class CodeLibSQLVS

    ''' <summary>
    ''' Set by CreateViewer from the control hosted in the search tool window; its lvDoubleClick is
    ''' handled below, so if that window cannot be created this stays Nothing and the handler never
    ''' fires.
    ''' </summary>
    Friend WithEvents _CodeLibSearch As CodeLibSearch
    ''' <summary>
    ''' Set by CreateViewer from the control hosted in the viewer tool window; RefreshCode,
    ''' ClearViewer and the tab handlers all write into its controls.
    ''' </summary>
    Friend WithEvents _CodeLibViewer As CodeLibViewer

#Region " Private declarations "
    ''' <summary>
    ''' RefreshDB sets tnParent to whatever node is selected once the saved state has been restored.
    ''' </summary>
    Private tnParent, tnNew As TreeNode
    Private PrevNodeTag As Int32 = -1, PrevNodeDB As String = ""
    ''' <summary>
    ''' Scratch text for the queries that RefreshDB and SearchTables build.
    ''' </summary>
    Private sqlStr As String
    ''' <summary>
    ''' The tbRoot index that tabRoot_SelectedIndexChanged last acted on. Resetting it to -1 makes
    ''' the next call re-read the current page from the selected tab, and RemoveTab and RefreshDB
    ''' rely on this.
    ''' </summary>
    Private tbRootSelectedIndex As Integer = -1
    ''' <summary>
    ''' Shared by all instances; LoadImage looks toolbar bitmaps up by name in the ToolBarImages
    ''' resources of this assembly.
    ''' </summary>
    Private Shared rmToolBarItems As New ResourceManager("CodeLibSQLVS.ToolBarImages", [Assembly].GetExecutingAssembly)
#End Region

#Region " Friend functions "
    ''' <summary>
    ''' Builds the designer controls and places cbSearch inside the toolbar. No database or
    ''' tool-window work happens here; that waits for OnLoad.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.cbSearch.Left = Me.tbbSearch.Rectangle.Left + Me.tbbSearch.Rectangle.Width + 2
        ' Left was taken from the search button's rectangle, so a button at x=100 with width 23
        ' puts the combo box at 125, just right of the button.
        Me.ToolBar1.Controls.Add(Me.cbSearch)

    End Sub

    ''' <summary>
    ''' Creates both tool windows, builds strProvider, then sets up the toolbar and tree and loads
    ''' the open tables. If no profile is selected and the connection dialog is cancelled, the
    ''' windows are closed and nothing is loaded.
    ''' </summary>
    Public Sub CreateViewer()

        ' Create the window and set the object for whatever should show up in
        ' the window.

        Dim ctlObj As Object
        ' Each window is created in its own Try. A failure is swallowed and leaves its field
        ' unset, but the second window is still attempted.
        Try
            ctlObj = Nothing
            ' CreateToolWindow hands back the hosted control through its last, by-reference
            ' argument, so ctlObj is cleared first and read afterwards.
            ViewerWindow = applicationObject.Windows.CreateToolWindow(addInInstance, _
                                    "VSUserControlHost.VSUserControlHostCtl", _
                                    ViewerCaption, _
                                    "{74B5AB23-3F47-4ee8-9E1D-3C2CFB644409}", _
                                    ctlObj)
            ' The window is shown only while its control is hosted and then hidden.
            ' ShowTabCollection and SearchTables show the windows again once there is something to
            ' display.
            ViewerWindow.Visible = True

            ' Pass the name of the user control DLL to VSUserControlHostCtl
            ' It loads the DLL and loads the specified class from it
            ' into the display area.
            Dim hostCtl As IVSUserControlHostCtl = CType(ctlObj, IVSUserControlHostCtl)
            ctlObj = hostCtl.HostUserControl( _
                                    System.Reflection.Assembly.GetExecutingAssembly.Location, "CodeLibSQLVS.CodeLibViewer")
            _CodeLibViewer = CType(ctlObj, CodeLibViewer)
            ' The viewer's tab control is not a WithEvents field here, so its tab changes are
            ' wired to tabRoot_SelectedIndexChanged by hand.
            AddHandler _CodeLibViewer.tbRoot.SelectedIndexChanged, AddressOf tabRoot_SelectedIndexChanged
            ViewerWindow.Visible = False
        Catch ex As Exception
        End Try
        Try
            ctlObj = Nothing
            SearchWindow = applicationObject.Windows.CreateToolWindow(addInInstance, _
                                    "VSUserControlHost.VSUserControlHostCtl", _
                                    SearchCaption, _
                                    "{C0347867-BABC-47f0-B9C4-4F5CDB7AEF66}", _
                                    ctlObj)
            SearchWindow.Visible = True

            ' Pass the name of the user control DLL to VSUserControlHostCtl
            ' It loads the DLL and loads the specified class from it
            ' into the display area.
            Dim hostCtl As IVSUserControlHostCtl = CType(ctlObj, IVSUserControlHostCtl)
            ctlObj = hostCtl.HostUserControl( _
                                    System.Reflection.Assembly.GetExecutingAssembly.Location, "CodeLibSQLVS.CodeLibSearch")
            _CodeLibSearch = CType(ctlObj, CodeLibSearch)
            SearchWindow.Visible = False
        Catch ex As Exception
        End Try

        ' Recreated on every call so that AddTab's Contains check starts out empty.
        collTabPages = New Collection
        'XML for server profile/source
        objDOC.Load(xmlPath)
        objNode = objDOC.DocumentElement
        ' Only the first profile flagged selected='1' is used.
        objNodeList = objNode.SelectNodes("/CodeLib/ConnectionProfileList/item[@selected='1']")

        ' With no selected profile, the user picks a connection in frmConnMgr and its connString
        ' becomes strProvider as it is; ProfileName is not set on this path.
        If Not objNodeList.Count > 0 Then
            Dim frmConnMgr As New frmConnMgr

            If frmConnMgr.ShowDialog = DialogResult.Cancel Then
                frmConnMgr.Dispose()
                ' On Cancel all three windows close without saving, and the method returns before
                ' the toolbar, tree or connection are set up.
                ViewerWindow.Close(vsSaveChanges.vsSaveChangesNo)
                SearchWindow.Close(vsSaveChanges.vsSaveChangesNo)
                ContentsWindow.Close(vsSaveChanges.vsSaveChangesNo)
                Return
            Else
                strProvider = frmConnMgr.connString
            End If

            frmConnMgr.Dispose()
        Else
            ' Example: server SRV1 with trusted login gives "initial catalog=CodeLib;Connect
            ' Timeout=20;data source=SRV1;integrated security=SSPI;persist security info=False;".
            strProvider = "initial catalog=CodeLib;Connect Timeout=20;"
            strProvider &= "data source=" & objNodeList(0).Item("ServerName").InnerText & ";"

            ' UseTrusted must hold text that CBool accepts, such as True, False or a number; any
            ' other text throws here.
            If CBool(objNodeList(0).Item("UseTrusted").InnerText) Then
                strProvider &= "integrated security=SSPI;persist security info=False;"
            Else
                strProvider &= "user id=" & objNodeList(0).Item("UserName").InnerText & ";"
                ' The stored Password text goes through ExecDecrypt with GLBunion before it is
                ' placed in the connection string.
                strProvider &= "password=" & ExecDecrypt(objNodeList(0).Item("Password").InnerText, GLBunion) & ";"
            End If

            ' ProfileName shows up in the caption of the root node that SetupTreeView builds.
            ProfileName = objNodeList(0).Attributes("name").InnerText
        End If

        ' The order matters. SetupTreeView must lay down the root node before RefreshDB logs in
        ' and AddTab hangs table nodes under Nodes(0).
        SetupToolBar()
        SetupTreeView()
        RefreshDB()

    End Sub

#End Region

    ''' <summary>
    ''' ResourceManager.GetObject returns Nothing for a name it does not hold, so a missing image
    ''' comes back as Nothing.
    ''' </summary>
    Public Shared Function LoadImage(ByVal s As String) As Bitmap
        Return CType(rmToolBarItems.GetObject(s), Bitmap)
    End Function

    ''' <summary>
    ''' Reads each editor option from the per-user settings under AppName/Settings, using the given
    ''' default when the setting is absent, then calls OptionsChanged so the control applies them. A
    ''' stored value that CBool or CInt cannot convert throws.
    ''' </summary>
    Friend Shared Sub SetEditorOptions(ByVal tmpEditor As ICSharpCode.TextEditor.TextEditorControl)

        With tmpEditor.TextEditorProperties
            .AllowCaretBeyondEOL = CBool(GetSetting(AppName, "Settings", "AllowCaretBeyondEOL", "True"))
            .AutoInsertCurlyBracket = CBool(GetSetting(AppName, "Settings", "AutoInsertCurlyBracket", "True"))
            .ConvertTabsToSpaces = CBool(GetSetting(AppName, "Settings", "ConvertTabsToSpaces", "False"))
            .EnableFolding = CBool(GetSetting(AppName, "Settings", "Folding", "True"))
            ' The font is stored in Font.ToString form, and ParseFont keeps only its name and
            ' size.
            .Font = ParseFont(GetSetting(AppName, "Settings", "TextFont", "[Font: Name=Courier New, Size=10, Units=3, GdiCharSet=1, GdiVerticalFont=False]"))
            .HideMouseCursor = CBool(GetSetting(AppName, "Settings", "HideMouseCursor", "True"))
            ' IndentStyle is stored as its integer value; the default is 2.
            .IndentStyle = CType(CInt(GetSetting(AppName, "Settings", "IndentStyle", "2")), IndentStyle)
            .ShowEOLMarker = CBool(GetSetting(AppName, "Settings", "EOL", "False"))
            .ShowHorizontalRuler = CBool(GetSetting(AppName, "Settings", "HorizontalRuler", "False"))
            .ShowInvalidLines = CBool(GetSetting(AppName, "Settings", "InvalidLine", "False"))
            .ShowLineNumbers = CBool(GetSetting(AppName, "Settings", "LineNumber", "True"))
            .ShowMatchingBracket = CBool(GetSetting(AppName, "Settings", "ShowMatchingBracket", "True"))
            .ShowSpaces = CBool(GetSetting(AppName, "Settings", "Space", "False"))
            .ShowTabs = CBool(GetSetting(AppName, "Settings", "Tab", "False"))
            .ShowVerticalRuler = CBool(GetSetting(AppName, "Settings", "ColumnRuler", "False"))
            .TabIndent = CInt(GetSetting(AppName, "Settings", "TabIndent", "4"))
            .UseAntiAliasedFont = CBool(GetSetting(AppName, "Settings", "AntiAlias", "False"))
            .VerticalRulerRow = CInt(GetSetting(AppName, "Settings", "ColumnRulerRow", "80"))
        End With
        tmpEditor.ActiveTextAreaControl.TextArea.AllowDrop = CBool(GetSetting(AppName, "Settings", "AllowDrop", "True"))
        tmpEditor.OptionsChanged()

    End Sub

    ''' <summary>
    ''' Splitting on both ',' and '=' turns "[Font: Name=Courier New, Size=10, Units=3, ...]" into
    ''' "[Font: Name", "Courier New", " Size", "10", and so on. args(1) is therefore the name and
    ''' args(3) the size; CInt rounds a size such as 9.75 to 10, and every other field is ignored.
    ''' Text with fewer than four parts throws.
    ''' </summary>
    Public Shared Function ParseFont(ByVal str As String) As Font

        Dim args() As String = str.Split(","c, "="c)

        Return New Font(args(1), CInt(args(3)))

    End Function

    ''' <summary>
    ''' Resets the tree to a lone root node, empties the current page's list and the search results,
    ''' and clears strMDB. RefreshCode then finds no usable selection and shows the table view. The
    ''' root gets no Tag, which is how RefreshCode and the expand and collapse handlers recognise
    ''' it.
    ''' </summary>
    Private Sub SetupTreeView()

        With Me.tvCodeItems.Nodes
            .Clear()
            .AddRange(New TreeNode() {New TreeNode("Code Library (" & ProfileName & ")", 14, 14)})
        End With

        If Not curTabPage Is Nothing Then
            If Not curTabPage.lvRoot Is Nothing Then
                curTabPage.lvRoot.Items.Clear()
                curTabPage.lvRoot.Invalidate()
            End If
        End If

        _CodeLibSearch.lvSearch.Items.Clear()
        _CodeLibSearch.lvSearch.Invalidate()

        strMDB = ""

        RefreshCode()

    End Sub

    ''' <summary>
    ''' CreateViewer must run first, because SetEditorOptions reads _CodeLibViewer.tacCode, which
    ''' exists only once the viewer control is hosted.
    ''' </summary>
    Public Overloads Sub OnLoad()

        CreateViewer()
        SetEditorOptions(_CodeLibViewer.tacCode)

        ' The tool windows are docked into the main window's frame.
        Connect.dock2IDE(ContentsWindow, applicationObject)
        ' The viewer and search windows may not exist if CreateViewer failed or was cancelled.
        Connect.dock2IDE(ViewerWindow, applicationObject)
        Connect.dock2IDE(SearchWindow, applicationObject)

    End Sub

    Private Sub SetupToolBar()

        ' The toolbar gets its own images, in button order; the separator takes none.
        Dim tbImages As New ImageList
        tbImages.ColorDepth = ColorDepth.Depth32Bit
        tbImages.ImageSize = New Size(16, 16)
        tbImages.Images.Add(LoadImage("Connect"))
        tbImages.Images.Add(LoadImage("Open"))
        tbImages.Images.Add(LoadImage("Close"))
        tbImages.Images.Add(LoadImage("Search"))
        Me.ToolBar1.ImageList = tbImages
        ' Each index matches the position in which that image was added above.
        Me.tbbConnect.ImageIndex = 0
        Me.tbbOpen.ImageIndex = 1
        Me.tbbClose.ImageIndex = 2
        Me.tbbSearch.ImageIndex = 3

    End Sub

    ''' <summary>
    ''' Opens one library table: its page in the viewer and collTabPages, and a tree node under the
    ''' root holding its items nested by ParentID. bOpen marks it open in CodeTable. A table
    ''' already open is left as it is.
    ''' </summary>
    Private Sub AddTab(ByVal tableName As String, ByVal bOpen As Boolean)
        ' Collection.Contains checks the key, so opening a table that is already open does
        ' nothing, and with bOpen set CodeTable is not touched either.
        If collTabPages.Contains(tableName) Then Exit Sub
        Dim tPage As New ChildPage(Me)
        Dim tnTable, tn As TreeNode
        Dim items As New ArrayList
        Dim row As Object()

        tPage.Text = tableName
        tPage.lvRoot.SmallImageList = imageList2
        ' The page is current before it is added, because adding the first tab raises
        ' SelectedIndexChanged.
        curTabPage = tPage
        strMDB = tableName
        ' The key is the table name. RemoveTab, RefreshCode, the BeforeExpand handler and both
        ' double-click handlers find the page through it.
        collTabPages.Add(tPage, tableName)
        _CodeLibViewer.tbRoot.TabPages.Add(tPage)

        tnTable = New TreeNode(tableName, 0, 0)
        ' Tag 0 marks a table node; item nodes carry their database ID instead.
        tnTable.Tag = 0
        Me.tvCodeItems.Nodes(0).Nodes.Add(tnTable)

        ' Doubling "]" keeps the table name inside the brackets. Soft-deleted rows (bDelete = 1)
        ' are left out.
        SqlComm = New SqlCommand("SELECT ID, ParentID, Description, bChild, DateAdded, Password FROM [Items" & tableName.Replace("]", "]]") & "] WHERE bDelete = 0 ORDER BY ParentID, ID", SqlConn)
        SqlReader = SqlComm.ExecuteReader()
        While SqlReader.Read
            ' A child item is a leaf (images 5/6); any other item is a folder (image 2).
            If CBool(SqlReader("bChild")) Then
                tn = New TreeNode(SqlReader("Description").ToString, 5, 6)
            Else
                tn = New TreeNode(SqlReader("Description").ToString, 2, 2)
            End If
            tn.Tag = CInt(SqlReader("ID"))
            ' curNodeKeys maps ID text to node. Parent placement, dependency names, state restore
            ' and search jumps all use it.
            tPage.curNodeKeys.Add(tn, CStr(tn.Tag))
            ' Items with a non-empty Password go into arrNodePass, so that the BeforeExpand
            ' handler asks for the password before they expand.
            If SqlReader("Password").ToString <> "" Then tPage.arrNodePass.Add(CInt(tn.Tag))
            ' Each row keeps the node, the ParentID as text, bChild and DateAdded for the
            ' placement pass below.
            items.Add(New Object() {tn, SqlReader("ParentID").ToString, CBool(SqlReader("bChild")), SqlReader("DateAdded").ToString})
        End While
        SqlReader.Close()
        SqlComm.Dispose()

        ' Every node exists before any is placed, so a parent is found whatever the row order.
        For Each row In items
            tn = CType(row(0), TreeNode)
            ' A ParentID that names no loaded item, such as 0 or a deleted parent, puts the node
            ' directly under the table node. Example: rows ID 3/ParentID 0 and ID 7/ParentID 3
            ' place 3 under the table and 7 under 3.
            If tPage.curNodeKeys.Contains(CStr(row(1))) Then
                CType(tPage.curNodeKeys(CStr(row(1))), TreeNode).Nodes.Add(tn)
            Else
                tnTable.Nodes.Add(tn)
            End If
            ' The node is placed before this call because AddtoLV reads nodeItem.Parent.Text.
            AddtoLV(tPage, tn, CBool(row(2)), CStr(row(3)))
        Next

        ' Only the Open dialog passes True. RefreshDB passes False because the tables it opens
        ' already have bCheck = 1.
        If bOpen Then
            SqlComm = New SqlCommand("UPDATE [CodeTable] SET bCheck = 1, LastOpenTime = @LastOpenTime WHERE TableName = @TableName", SqlConn)
            SqlComm.Parameters.AddWithValue("@LastOpenTime", DateTime.Now)
            SqlComm.Parameters.AddWithValue("@TableName", tableName)
            SqlComm.ExecuteNonQuery()
            SqlComm.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Closes the current table (bCurrent) or the named one: its tree node, its search results,
    ''' its page. bUpdate marks it closed in CodeTable.
    ''' </summary>
    Private Sub RemoveTab(ByVal bUpdate As Boolean, ByVal tableName As String, ByVal bCurrent As Boolean)
        Dim tPage As ChildPage

        If bCurrent Then
            tPage = curTabPage
        Else
            tPage = CType(collTabPages(tableName), ChildPage)
        End If
        ' The page's own name replaces tableName, so the bCurrent path, which callers give an
        ' empty name, still updates and removes the right table.
        tableName = tPage.Text

        If bUpdate Then
            SqlComm = New SqlCommand("UPDATE [CodeTable] SET bCheck = 0 WHERE TableName = @TableName", SqlConn)
            SqlComm.Parameters.AddWithValue("@TableName", tableName)
            SqlComm.ExecuteNonQuery()
            SqlComm.Dispose()
        End If

        ' Only the first table node whose text matches is removed.
        For Each tn As TreeNode In Me.tvCodeItems.Nodes(0).Nodes
            If tn.Text = tableName Then
                tn.Remove()
                Exit For
            End If
        Next
        ' Search hits whose table column equals this name are dropped as well.
        DeleteFromLV(tableName)
        collTabPages.Remove(tableName)
        _CodeLibViewer.tbRoot.TabPages.Remove(tPage)
        ' The page is disposed only after it has left both collTabPages and the tab control.
        tPage.Dispose()

        ' The page left selected becomes current; with none left the tree is rebuilt.
        tbRootSelectedIndex = -1
        tabRoot_SelectedIndexChanged(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Shows the selected node: the table pages for the root or a table, else the item's notes,
    ''' code, files, dependencies and child nodes.
    ''' </summary>
    Private Sub RefreshCode()
        Dim tn As TreeNode = Me.tvCodeItems.SelectedNode
        Dim tPage As ChildPage
        Dim table, dependencies As String

        ' Under Mono a node stays selected after its table's node is removed; it counts as none.
        If tn Is Nothing OrElse tn.Tag Is Nothing OrElse tn.TreeView Is Nothing Then
            ShowTabCollection("tbRoot")
            Exit Sub
        End If

        ' Segment 1 of FullPath is the table name; "Code Library (P)\Snippets\Sort" yields
        ' "Snippets". This relies on the tree's "\" path separator.
        tPage = CType(collTabPages(Split(tn.FullPath, "\")(1)), ChildPage)
        _CodeLibViewer.tbRoot.SelectedTab = tPage
        curTabPage = tPage
        strMDB = tPage.Text
        ' A table node shows its page's item list rather than any item content.
        If CInt(tn.Tag) = 0 Then
            ShowTabCollection("tbRoot")
            Exit Sub
        End If

        ClearViewer()
        table = strMDB.Replace("]", "]]")

        SqlComm = New SqlCommand("SELECT NotesText, Code, Dependencies FROM [Items" & table & "] WHERE ID = @ID", SqlConn)
        SqlComm.Parameters.AddWithValue("@ID", CInt(tn.Tag))
        SqlReader = SqlComm.ExecuteReader()
        dependencies = ""
        ' When no row matches, the viewer fields stay empty after ClearViewer.
        If SqlReader.Read Then
            _CodeLibViewer.rtbNotes.Text = SqlReader("NotesText").ToString
            _CodeLibViewer.tacCode.Text = SqlReader("Code").ToString
            dependencies = SqlReader("Dependencies").ToString
        End If
        SqlReader.Close()
        SqlComm.Dispose()

        SqlComm = New SqlCommand("SELECT ID, FileName, DateModified, DateAdded, FileSize FROM [Files" & table & "] WHERE ItemID = @ItemID", SqlConn)
        SqlComm.Parameters.AddWithValue("@ItemID", CInt(tn.Tag))
        SqlReader = SqlComm.ExecuteReader()
        While SqlReader.Read
            ' Val turns non-numeric size text into 0, which AddtoLV shows as a blank size with
            ' image 17.
            AddtoLV(SqlReader("FileName").ToString, CInt(SqlReader("ID")), SqlReader("DateModified").ToString, SqlReader("DateAdded").ToString, CLng(Val(SqlReader("FileSize").ToString)))
        End While
        SqlReader.Close()
        SqlComm.Dispose()

        ' Dependencies holds item IDs of the same table, comma separated.
        For Each id As String In dependencies.Split(","c)
            If tPage.curNodeKeys.Contains(id.Trim) Then
                _CodeLibViewer.lvDependencies.Items.Add(CType(tPage.curNodeKeys(id.Trim), TreeNode).Text)
            End If
        Next

        ' Child items come from the tree already built by AddTab, not from a new query.
        For Each child As TreeNode In tn.Nodes
            AddtoLV(child.Text, CInt(child.Tag))
        Next

        ShowTabCollection("tbContent")
        ' With no argument, the content tab saved in settings is selected again.
        SetUserState()
    End Sub

    ''' <summary>
    ''' An empty db reads the saved TabPage setting, default "0". Val turns non-numeric text into 0,
    ''' but an index past the last tab throws.
    ''' </summary>
    Private Sub SetUserState(Optional ByVal db As String = "")

        Select Case (db)
            Case ""
                db = GetSetting(AppName, "Settings", "TabPage", "0")
        End Select

        _CodeLibViewer.tbContent.SelectedIndex = CInt(Val(db))

    End Sub

    ''' <summary>
    ''' Base64 text is decoded, inflated with SharpZipLib's zlib-format InflaterInputStream, and
    ''' read back in chunks of up to 100001 bytes. Each chunk is decoded as ASCII, which is
    ''' single-byte so chunk borders cannot split a character, but bytes above 127 come out as '?'.
    ''' </summary>
    Public Shared Function Decompress(ByVal str As String) As String

        Dim data As Byte() = Convert.FromBase64String(str)
        Dim ms As New MemoryStream(data)
        Dim zis As New InflaterInputStream(ms)
        Dim sb As New StringBuilder
        Dim buffer(100000) As Byte
        Dim size As Integer

        Do
            size = zis.Read(buffer, 0, buffer.Length)
            If size > 0 Then
                sb.Append(Encoding.ASCII.GetString(buffer, 0, size))
            Else
                Exit Do
            End If
        Loop

        Return sb.ToString

    End Function

    Private Sub ClearViewer()

        _CodeLibViewer.rtbNotes.Clear()
        _CodeLibViewer.tacCode.Text = ""
        _CodeLibViewer.lvFile.Items.Clear()
        _CodeLibViewer.lvFile.Invalidate()
        ' fileLVI is cleared along with the file list it pointed into.
        fileLVI = Nothing
        _CodeLibViewer.lvDependencies.Items.Clear()
        _CodeLibViewer.lvDependencies.Invalidate()
        _CodeLibViewer.lvChildParent.Items.Clear()
        _CodeLibViewer.lvChildParent.Invalidate()

    End Sub

    ''' <summary>
    ''' Opens a new connection from strProvider and shows the login dialog. It returns False if the
    ''' open fails, after the error is shown, or if the login is cancelled.
    ''' </summary>
    Private Function SetConnection() As Boolean

        Try
            SqlConn = New SqlConnection(strProvider)
            SqlConn.Open()
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

        ' Makes the session read date strings as year-month-day, whatever the server's language
        ' setting.
        SqlComm = New SqlCommand("SET DATEFORMAT ymd", SqlConn)
        SqlComm.ExecuteNonQuery()
        SqlComm.Dispose()

        Dim frmLogin As New frmLogin
        Dim loginResult As DialogResult = frmLogin.ShowDialog
        ' Disposed here: under Mono a dialog left to the finalizer can crash the host.
        frmLogin.Dispose()

        ' Cancelling the login closes the viewer and search windows and the connection, so the next
        ' Open asks for the login again.
        If loginResult = DialogResult.Cancel Then
            ' The connection is closed first, so tbbOpen_Click sees it Closed and calls
            ' SetConnection again.
            SqlConn.Close()
            Try
                ViewerWindow.Close(vsSaveChanges.vsSaveChangesNo)
                SearchWindow.Close(vsSaveChanges.vsSaveChangesNo)
            Catch ex As Exception
            End Try
            Return False
        End If

        ' Repaints the control once the dialog has closed.
        Me.Refresh()
        Return True

    End Function

    ''' <summary>
    ''' Logs in, then reopens every table marked open in CodeTable that is not linked to this user
    ''' in CodeLink. If SaveState is on, it then selects the last node saved, and finally syncs the
    ''' current page with the selected tab.
    ''' </summary>
    Private Sub RefreshDB()

        Dim alTables As ArrayList
        Dim tableName, curTable, strCurDB, strNodeID As String
        Dim prevPage As ChildPage
        Dim prevMDB As String

        If SetConnection() Then
            ' A table is left out when CodeLink holds a row with the same name for lUsername.
            ' COLLATE database_default lets the two name columns compare even when their
            ' collations differ.
            sqlStr = "SELECT TableName, bCheck FROM [CodeTable] WHERE NOT EXISTS(SELECT * FROM CodeLink WHERE TableName=CodeTable.TableName COLLATE database_default AND Username=@Username)"
            SqlComm = New SqlCommand(sqlStr, SqlConn)
            SqlComm.Parameters.AddWithValue("@Username", lUsername)
            Try
                SqlReader = SqlComm.ExecuteReader(CommandBehavior.Default)
            Catch ex As Exception
                MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                SqlComm.Dispose()
                Exit Sub
            End Try

            alTables = New ArrayList
            Do While SqlReader.Read
                tableName = SqlReader("TableName").ToString
                ' Only tables whose bCheck flag is set are reopened.
                If CBool(SqlReader("bCheck")) Then
                    alTables.Add(tableName)
                End If
            Loop
            SqlReader.Close()
            SqlComm.Dispose()

            For Each curTable In alTables
                ' Blank table names are deleted from CodeTable rather than opened.
                If curTable.Trim <> "" Then
                    AddTab(curTable, False)
                Else
                    SqlComm = New SqlCommand("DELETE FROM [CodeTable] WHERE TableName = @TableName", SqlConn)
                    SqlComm.Parameters.AddWithValue("@TableName", curTable)
                    SqlComm.ExecuteNonQuery()
                    SqlComm.Dispose()
                End If
            Next
            alTables = Nothing

            If CBool(GetSetting(AppName, "Settings", "SaveState", "False")) Then
                strNodeID = GetSetting(AppName, "Settings", "StateID_SQL", "0")
                strCurDB = GetSetting(AppName, "Settings", "StateDB_SQL", "")

                ' These are the defaults, meaning nothing was saved, so the root is expanded and
                ' selected.
                If strNodeID = "0" AndAlso strCurDB = "" Then
                    Me.tvCodeItems.Nodes(0).Expand()
                    Me.tvCodeItems.SelectedNode = Me.tvCodeItems.Nodes(0)
                Else
                    Try
                        prevPage = curTabPage
                        prevMDB = strMDB
                        ' The page is looked up by table name and the node by its ID key in
                        ' curNodeKeys; if either lookup fails, the previous page and database are
                        ' put back.
                        curTabPage = CType(collTabPages(strCurDB), ChildPage)
                        strMDB = curTabPage.Text
                        ' Assigning SelectedNode raises AfterSelect, which runs RefreshCode for
                        ' the restored node.
                        Me.tvCodeItems.SelectedNode = CType(curTabPage.curNodeKeys(strNodeID), TreeNode)
                    Catch ex As Exception
                        curTabPage = prevPage
                        strMDB = prevMDB
                        Me.tvCodeItems.Nodes(0).Expand()
                    End Try
                End If

                Me.tnParent = Me.tvCodeItems.SelectedNode
                prevPage = Nothing
            Else
                Me.tvCodeItems.Nodes(0).Expand()
            End If

            ' Forcing -1 makes the tab handler load the selected tab's page, or rebuild the tree
            ' when no tabs are open.
            tbRootSelectedIndex = -1
            tabRoot_SelectedIndexChanged(Me, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' The count is taken once at the start and each pass removes one page. After each removal the
    ''' tab handler points strMDB at the page left selected, so the next pass closes that one.
    ''' </summary>
    Private Sub CloseAllTabs(ByVal sender As Object, ByVal e As System.EventArgs)
        For r As Integer = 0 To collTabPages.Count - 1
            RemoveTab(True, strMDB, False)
        Next
    End Sub

    Private Sub tabRoot_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        ' SelectedIndex is -1 only when no tabs remain, and the tree is then reset to its root
        ' alone.
        If (Not _CodeLibViewer.tbRoot.SelectedIndex = -1) Then
            Dim tPage As ChildPage = curTabPage

            ' The page is re-read only when the selected index differs from the last one handled,
            ' or when the current page has no list.
            If tPage.lvRoot Is Nothing OrElse tbRootSelectedIndex <> _CodeLibViewer.tbRoot.SelectedIndex Then
                tbRootSelectedIndex = _CodeLibViewer.tbRoot.SelectedIndex
                Try
                    ' A failed lookup is ignored and curTabPage keeps its previous value.
                    curTabPage = CType(collTabPages(_CodeLibViewer.tbRoot.TabPages(tbRootSelectedIndex).Text), ChildPage)
                Catch ex As Exception
                End Try
                strMDB = curTabPage.Text
            End If
        Else
            SetupTreeView()
        End If

    End Sub

    Private Sub ShowTabCollection(ByVal ctrl As String)

        ' Either view needs the viewer window, so it is shown first; "panelMain" does nothing
        ' beyond that.
        If Not ViewerWindow.Visible Then ViewerWindow.Visible = True

        Select Case (ctrl)
            Case "panelMain"
            Case "tbRoot"
                _CodeLibViewer.tbContent.Visible = False
                _CodeLibViewer.tbRoot.Visible = True
            Case "tbContent"
                _CodeLibViewer.tbRoot.Visible = False
                _CodeLibViewer.tbContent.Visible = True
        End Select

    End Sub

    Private Sub tvCodeItems_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvCodeItems.BeforeExpand

        ' The root's path has no "\", so it never asks for a password.
        If e.Node.FullPath.IndexOf("\") = -1 Then Return

        Dim tPage As ChildPage
        Dim nodeID As Integer
        Dim frmPass As frmPassword

        For Each tPage In collTabPages
            If tPage.Text = Split(e.Node.FullPath, "\")(1) Then
                If Not tPage Is Nothing Then
                    If tPage.arrNodePass.Count > 0 Then
                        nodeID = CInt(e.Node.Tag)

                        ' Only nodes still listed in arrNodePass ask for a password.
                        If tPage.arrNodePass.IndexOf(nodeID) > -1 Then
                            frmPass = New frmPassword(frmPassword.Mode.CheckPass)
                            frmPass.Text = "Node Password Protection"
                            frmPass.lblDesc.Text = "Node '" & e.Node.Text & "' is password protected."

                            If frmPass.ShowDialog = DialogResult.OK Then
                                ' The password is checked by fetching the item with this ID and
                                ' the entered password; any returned value means they match.
                                SqlComm = New SqlCommand("SELECT Description FROM [Items" & tPage.Text.Replace("]", "]]") & "] WHERE [ID]=@ID AND [Password]=@Password", SqlConn)
                                SqlComm.Parameters.AddWithValue("@ID", nodeID)
                                ' The entered text is trimmed and passed through ExecEncrypt with
                                ' GLBunion, then compared with the stored column.
                                SqlComm.Parameters.AddWithValue("@Password", ExecEncrypt(frmPass.txtPass.Text.Trim, GLBunion))

                                If (SqlComm.ExecuteScalar Is Nothing) Then
                                    e.Cancel = True

                                    MessageBox.Show("'" & e.Node.Text & "' Password is incorrect.", "Node Password Protection", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Else
                                    ' After a correct password the node opens freely until its
                                    ' table is reopened, because AddTab rebuilds arrNodePass.
                                    tPage.arrNodePass.Remove(nodeID)
                                End If
                                SqlComm.Dispose()
                            Else
                                ' Closing the password dialog without OK also keeps the node
                                ' collapsed.
                                e.Cancel = True
                            End If

                            frmPass.Dispose()
                        End If
                    End If
                End If
                Exit For
            End If
        Next

    End Sub

    Private Sub tvCodeItems_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvCodeItems.AfterSelect

        RefreshCode()

        ' Focus goes back to the tree once the viewer is filled.
        Me.tvCodeItems.Select()

    End Sub

    Private Sub tvCodeItems_AfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvCodeItems.AfterExpand

        ' Image choice: a node with no Tag is the root (14); Tag 0 is a table (1 when open, 0 when
        ' closed); a node with no children is a leaf (5/6); any other node is a folder (3 when
        ' open, 2 when closed).
        If e.Node.Tag Is Nothing Then
            e.Node.ImageIndex = 14
            e.Node.SelectedImageIndex = 14
        Else
            If CInt(e.Node.Tag) = 0 Then
                e.Node.ImageIndex = 1
                e.Node.SelectedImageIndex = 1
            ElseIf e.Node.LastNode Is Nothing Then
                e.Node.ImageIndex = 5
                e.Node.SelectedImageIndex = 6
            Else
                e.Node.ImageIndex = 3
                e.Node.SelectedImageIndex = 3
            End If
        End If

    End Sub

    Private Sub tvCodeItems_AfterCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvCodeItems.AfterCollapse
        If e.Node.Tag Is Nothing Then
            e.Node.ImageIndex = 14
            e.Node.SelectedImageIndex = 14
        Else
            If CInt(e.Node.Tag) = 0 Then
                e.Node.ImageIndex = 0
                e.Node.SelectedImageIndex = 0
            ElseIf e.Node.LastNode Is Nothing Then
                e.Node.ImageIndex = 5
                e.Node.SelectedImageIndex = 6
            Else
                e.Node.ImageIndex = 2
                e.Node.SelectedImageIndex = 2
            End If
        End If
    End Sub

    Private Sub tvCodeItems_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvCodeItems.KeyDown
        Select Case e.KeyCode
            Case Keys.Up, Keys.Down, Keys.PageUp, Keys.PageDown, Keys.Home, Keys.End
                ' While a search runs, navigation keys are swallowed so the selection cannot move
                ' and start RefreshCode queries.
                If isProcessing Then e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Columns are description, parent node text and date added. For a top-level item the parent is
    ''' the table node, so the table name is shown.
    ''' </summary>
    Private Sub AddtoLV(ByVal tmpPage As ChildPage, ByVal nodeItem As TreeNode, ByVal bChild As Boolean, ByVal dateAdded As String)
        Dim tmp As ListViewItem = tmpPage.lvRoot.Items.Add(nodeItem.Text)

        With tmp
            .Tag = nodeItem.Tag
            ' A child item gets image 5. Otherwise the item is drawn in RoyalBlue with image 2.
            If bChild Then
                .ImageIndex = 5
            Else
                .ForeColor = Color.RoyalBlue
                .ImageIndex = 2
            End If
            .SubItems.Add(nodeItem.Parent.Text)
            .SubItems.Add(dateAdded)
        End With
    End Sub

    ''' <summary>
    ''' Column 1 holds the table name, which DeleteFromLV and the search double-click read. The tag
    ''' is the item ID.
    ''' </summary>
    Private Sub AddtoLV(ByVal tmpLV As ListView, ByVal ItemText As String, ByVal tableName As String, ByVal DateAdded As String, ByVal tID As Integer, ByVal bChild As Boolean)
        tmpLV.BeginUpdate()

        With tmpLV
            Dim tmp As ListViewItem = .Items.Add(ItemText)

            With tmp
                .Tag = tID
                If bChild Then
                    .ImageIndex = 5
                Else
                    .ForeColor = Color.RoyalBlue
                    .ImageIndex = 2
                End If
                .SubItems.Add(tableName)
                .SubItems.Add(DateAdded)
            End With
        End With
        tmpLV.EndUpdate()
    End Sub

    ''' <summary>
    ''' The tag is the child's ID, which _CodeLibViewer_lvDoubleClick looks up in curNodeKeys.
    ''' </summary>
    Private Sub AddtoLV(ByVal id_Item As String, ByVal tID As Integer)
        With _CodeLibViewer.lvChildParent
            Dim itm As ListViewItem = .Items.Add(id_Item)

            itm.Tag = tID
        End With
    End Sub

    ''' <summary>
    ''' Sizes are formatted with group separators and no decimals, for example 12345 becomes
    ''' "12,345" under a US culture. fileLVI is left pointing at the last row added.
    ''' </summary>
    Private Sub AddtoLV(ByVal nTitle As String, ByVal nId As Integer, ByVal dModified As String, ByVal dAdded As String, ByVal lSize As Long)
        With _CodeLibViewer.lvFile.Items
            fileLVI = .Add(nTitle)

            With fileLVI
                .SubItems.Add(dModified)
                .SubItems.Add(dAdded)
                If lSize > 0 Then
                    .SubItems.Add(FormatNumber(lSize, 0).ToString)
                Else
                    .SubItems.Add("")
                    .ImageIndex = 17
                End If
                .Tag = nId
            End With
        End With
    End Sub

    Private Sub DeleteFromLV(ByVal strItem As String)
        Dim idx As Integer = 0

        ' idx advances only when an item is kept, because a removal shifts the next item into idx.
        ' Example: tables A, B, A with A removed: pass 0 removes index 0, pass 1 keeps B and moves
        ' to 1, pass 2 removes the second A.
        For i As Integer = 0 To _CodeLibSearch.lvSearch.Items.Count - 1
            If _CodeLibSearch.lvSearch.Items(idx).SubItems(1).Text = strItem Then
                _CodeLibSearch.lvSearch.Items(idx).Remove()
            Else
                idx += 1
            End If
        Next
    End Sub

    Private Sub AutoExpand(ByVal n As TreeNode)
        Dim bChild As Boolean
        Dim dateAdded As String

        ' The rebuilt item is appended, so it moves to the end of the list. BeginUpdate and
        ' EndUpdate hold off repainting during the remove and re-add.
        curTabPage.lvRoot.BeginUpdate()

        For i As Integer = 0 To curTabPage.lvRoot.Items.Count - 1
            ' The matching item is rebuilt from the node, keeping its table name and its image-5
            ' flag; bChild is False unless that image was set.
            If curTabPage.lvRoot.Items(i).Tag.ToString = n.Tag.ToString Then
                dateAdded = curTabPage.lvRoot.Items(i).SubItems(2).Text

                If curTabPage.lvRoot.Items(i).ImageIndex = 5 Then
                    bChild = True
                End If
                curTabPage.lvRoot.Items(i).Remove()

                AddtoLV(curTabPage, n, bChild, dateAdded)

                Exit For
            End If
        Next

        curTabPage.lvRoot.EndUpdate()
    End Sub

    Private Sub _CodeLibSearch_lvDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _CodeLibSearch.lvDoubleClick
        ' Only a focused list acts on its focused item.
        If CType(sender, ListView).Focused Then
            Dim tmpCurItem As ListViewItem = CType(sender, ListView).FocusedItem

            ' The sender is a ListView whose SubItems(1) holds the table name. The current page is
            ' switched when the item belongs to another table, then the item's ID Tag is looked up
            ' in that page's curNodeKeys.
            If tmpCurItem.SubItems(1).Text <> strMDB Then
                curTabPage = CType(collTabPages(tmpCurItem.SubItems(1).Text), ChildPage)
                strMDB = curTabPage.Text
            End If
            Try
                ' An ID missing from curNodeKeys throws here, and the error is shown instead of a
                ' selection. Selecting a node raises AfterSelect, which loads it.
                Me.tvCodeItems.SelectedNode = CType(curTabPage.curNodeKeys(CStr(tmpCurItem.Tag)), TreeNode)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    Private Sub _CodeLibViewer_lvDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _CodeLibViewer.lvDoubleClick
        Dim tmp As ListView.SelectedListViewItemCollection

        tmp = CType(sender, ListView).SelectedItems
        If tmp.Count = 0 Then Exit Sub
        ' The listed child nodes belong to the selected node's table, which an Open since may have
        ' left other than the current page.
        Dim tPage As ChildPage = CType(collTabPages(Split(Me.tvCodeItems.SelectedNode.FullPath, "\")(1)), ChildPage)
        ' Assigning SelectedNode raises AfterSelect, which loads the child into the viewer.
        Me.tvCodeItems.SelectedNode = CType(tPage.curNodeKeys(CStr(tmp(0).Tag)), TreeNode)
    End Sub

    Private Sub ToolBar1_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBar1.ButtonClick
        ' Buttons are told apart by their Tag text.
        Dim tpTag As String = CStr(e.Button.Tag)

        Select Case (tpTag)
            Case "tbbConnect"
                tbbConnect_Click(Me, Nothing)

            Case "tbbOpen"
                Me.tbbOpen_Click(Me, Nothing)

            Case "tbbClose"
                tbbClose_Click(Me, Nothing)

            Case "tbbSearch"
                StartSearch()

        End Select

    End Sub

    Private Sub tbbOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim i As Integer

        ' Check whether the login on the DB has already been done
        If SqlConn.State = ConnectionState.Closed Then
            ' SqlConn is closed after a cancelled login, so this asks for the login again.
            If Not SetConnection() Then Exit Sub
        End If

        With New frmOpen
            .ListView1.SmallImageList = imageList2
            .ShowDialog()

            ' RetVal holds the chosen table names. AddTab marks each one open in CodeTable and
            ' skips any already open.
            For i = 0 To .RetVal.Count - 1
                AddTab(.RetVal(i).ToString(), True)
            Next

            .Dispose()
        End With

    End Sub

    Private Sub tbbClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miClose.Click

        ' Closes the current page and clears its bCheck flag, and does nothing when no tables are
        ' open.
        If collTabPages.Count > 0 Then RemoveTab(True, "", True)

    End Sub

    Private Sub tbbCloseAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miCloseAll.Click

        Dim i As Integer

        ' Same loop as CloseAllTabs: each pass closes the page the previous removal left current.
        For i = 0 To collTabPages.Count - 1
            RemoveTab(True, strMDB, False)
        Next

    End Sub

    Private Sub tbbConnect_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim frmConnMgr As New frmConnMgr
        Dim i As Integer

        ' On OK every page is closed without clearing bCheck, and errors are ignored. The old
        ' connection is closed, and the tree is rebuilt and reloaded from the new connection
        ' string; ProfileName is not changed here.
        If frmConnMgr.ShowDialog() = DialogResult.OK Then

            For i = 0 To collTabPages.Count - 1
                Try
                    RemoveTab(False, "", True)
                Catch ex As Exception
                End Try
            Next

            If Not SqlConn Is Nothing Then
                SqlConn.Close()
            End If
            strProvider = frmConnMgr.connString
            SetupTreeView()
            RefreshDB()
        End If

        frmConnMgr.Dispose()
    End Sub

    ''' <summary>
    ''' isProcessing blocks a second search from starting and, through tvCodeItems_KeyDown, blocks
    ''' tree navigation while this one runs.
    ''' </summary>
    Private Sub StartSearch()
        If isProcessing Then Exit Sub

        isProcessing = True
        Dim alTables As New ArrayList
        Dim tPage As ChildPage

        For Each tPage In collTabPages
            alTables.Add(tPage.Text)
        Next

        Me.SearchTables(Me.cbSearch.Text.Trim, alTables)
        isProcessing = False
    End Sub

    ''' <summary>
    ''' Doubles single quotes for the SQL literal, then brackets LIKE wildcards so they match
    ''' literally. "[" is done first so the brackets added later are not escaped again. Example:
    ''' 50%_a'b becomes 50[%][_]a''b.
    ''' </summary>
    Private Function EscapeLike(ByVal str As String) As String
        Dim tmp As String = str.Replace("'", "''")

        Return tmp.Replace("[", "[[]").Replace("%", "[%]").Replace("_", "[_]")
    End Function

    Private Sub SearchTables(ByVal strSearch As String, ByVal alTables As ArrayList)
        Dim i, n As Integer
        Dim tableName As String

        ' An empty search term or no open tables ends the search before anything is cleared.
        If strSearch = "" OrElse alTables.Count < 1 Then Exit Sub

        If Not SearchWindow.Visible Then SearchWindow.Visible = True

        With Me.cbSearch.Items
            ' A new term goes to the top of the combo box history, and a term already listed is
            ' not added again.
            If .IndexOf(strSearch) = -1 Then
                .Insert(0, strSearch)
            End If
        End With

        n = 0
        _CodeLibSearch.lvSearch.Items.Clear()
        _CodeLibSearch.lvSearch.Invalidate()
        _CodeLibSearch.lvSearch.BeginUpdate()

        i = 1
        For Each tableName In alTables
            ' The status bar shows table i of the total, counting from 1.
            applicationObject.StatusBar.Progress(True, tableName & " Searching...", i, alTables.Count)
            i += 1

            sqlStr = "SELECT DISTINCT a.ID, a.Description, a.bChild, a.DateAdded FROM "
            sqlStr = sqlStr & "[Items" & tableName.Replace("]", "]]") & "] a"
            sqlStr = sqlStr & " WHERE a.bDelete = 0 AND (a.Description LIKE '%" & EscapeLike(strSearch) & "%'"
            sqlStr = sqlStr & " OR a.NotesText LIKE '%" & EscapeLike(strSearch) & "%'"
            sqlStr = sqlStr & " OR a.Code LIKE '%" & EscapeLike(strSearch) & "%'"
            sqlStr &= ")"

            SqlComm = New SqlCommand(sqlStr, SqlConn)
            ' An error in one table is reported, and the search goes on with the rest.
            Try
                SqlReader = SqlComm.ExecuteReader()
                While SqlReader.Read()
                    AddtoLV(_CodeLibSearch.lvSearch, SqlReader("Description").ToString, tableName, SqlReader("DateAdded").ToString, CInt(SqlReader("ID")), CBool(SqlReader("bChild")))
                    n += 1
                End While
            Catch ex As Exception
                MessageBox.Show(ex.Message, "[" & ex.Source & "] Error! :-(", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            If Not SqlReader Is Nothing Then SqlReader.Close()
            If Not SqlComm Is Nothing Then SqlComm.Dispose()
        Next

        ' Example: a caption longer than 50 characters keeps its first 50 and gets "..." appended.
        Caption = SearchCaption & " for " & strSearch & " - " & CStr(n) & " found"
        If Caption.Length > 50 Then
            Caption = Caption.Substring(0, 50) & "..."
        End If
        SearchWindow.Caption = Caption

        _CodeLibSearch.lvSearch.EndUpdate()
        Me.cbSearch.Focus()

        applicationObject.StatusBar.Progress(False, String.Empty, 0, 0)
    End Sub
End Class
