Imports EnvDTE

''' <summary>One test a job of JOBS.md, each from the start: the host loads the add-in.</summary>
Public Class JobTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new test class instance for each test, so every test gets its own server,
    ''' database and profile file, torn down by Dispose.
    ''' </summary>
    Private ReadOnly library As New Library

    Public Sub Dispose() Implements IDisposable.Dispose
        library.Dispose()
    End Sub

    ''' <summary>
    ''' With no user, only the host and add-in load; the command's full name and its toolbar button
    ''' must be registered.
    ''' </summary>
    <Fact>
    Public Sub J01_LoadAddsTheCommandAndItsButton()
        Run(Sub()
                library.Start(Nothing)
                Assert.Contains("CodeLibSQLVS.Connect.CodeLibSQLVS", library.Host.CommandNames)
                Assert.Contains("CodeLibSQLVS", library.Host.ButtonCaptions)
            End Sub)
    End Sub

    <Fact>
    Public Sub J02_QueryStatusEnablesOnlyThisCommand()
        ' QueryStatus is called directly on a new Connect, with no host or UI thread; status is
        ' filled by reference.
        Dim c As New Connect, status As vsCommandStatus, text As Object = Nothing
        c.QueryStatus("CodeLibSQLVS.Connect.CodeLibSQLVS", vsCommandStatusTextWanted.vsCommandStatusTextWantedNone, status, text)
        Assert.Equal(vsCommandStatus.vsCommandStatusEnabled Or vsCommandStatus.vsCommandStatusSupported, status)
        ' Reset so the second result does not keep flags from the first call; an unknown command
        ' must be supported but not enabled.
        status = 0
        c.QueryStatus("Other.Command", vsCommandStatusTextWanted.vsCommandStatusTextWantedNone, status, text)
        Assert.Equal(vsCommandStatus.vsCommandStatusSupported, status)
    End Sub

    ''' <summary>
    ''' Three tool windows must open in order, each hosting the expected control, all docked.
    ''' </summary>
    <Fact>
    Public Sub J03_ButtonOpensTheCodeLibraryWindows()
        Run(Sub()
                library.Start()
                Dim captions As String() = library.Host.ToolWindows.Select(Function(w) w.Caption).ToArray()
                Assert.Equal({"Code Library", "Code Library Viewer", "Code Library Search"}, captions)
                Assert.IsType(Of Global.CodeLibSQLVS.CodeLibSQLVS)(library.Host.ToolWindows(0).HostedControl)
                Assert.IsType(Of CodeLibViewer)(library.Host.ToolWindows(1).HostedControl)
                Assert.IsType(Of CodeLibSearch)(library.Host.ToolWindows(2).HostedControl)
                Assert.True(library.Host.ToolWindows.All(Function(w) w.Docked))
                ' With the main window hidden, pressing the button again must show it again
                ' without adding windows, so the count stays three.
                library.Host.ToolWindows(0).Form.Hide()
                Assert.True(library.Host.PressButton("CodeLibSQLVS"))
                Assert.Equal(3, library.Host.ToolWindows.Length)
                Assert.True(library.Host.ToolWindows(0).Visible)
            End Sub)
    End Sub

    ''' <summary>
    ''' Starts with no default profile, so pressing the button opens the connection manager, where a
    ''' new profile is made, set as default and opened.
    ''' </summary>
    <Fact>
    Public Sub J04_ProfileMadeInTheManagerIsDefaultAndOpens()
        library.WriteProfiles(False)
        Run(Sub()
                Answer(Of frmConnMgr)(Sub(m)
                                          ' Registered inside the manager's reply, so this answer
                                          ' waits until the manager is open; btnNew then opens
                                          ' frmConn modally and Tick answers it.
                                          Answer(Of frmConn)(Sub(c)
                                                                 c.txtName.Text = "Bob's"
                                                                 c.txtServer.Text = "127.0.0.1," & library.Port
                                                                 c.txtUser.Text = "sa"
                                                                 c.txtPassword.Text = "sa-pw"
                                                                 c.btnOK.PerformClick()
                                                             End Sub)
                                          m.btnNew.PerformClick()
                                          Assert.Equal("Bob's", m.ListView1.SelectedItems(0).Text)
                                          m.btnDefault.PerformClick()
                                          m.btnOpen.PerformClick()
                                      End Sub)
                ' Start adds the login answer after the manager answer; both are matched by type,
                ' so each reaches its own form.
                library.Start()
                Dim xml As String = File.ReadAllText(xmlPath)
                ' The add-in writes the attributes in this order with double quotes, unlike
                ' WriteProfiles; the apostrophe in the name must survive the round trip.
                Assert.Contains("<item selected=""1"" name=""Bob's"">", xml)
                Assert.DoesNotContain("sa-pw", xml)
                Assert.Equal(ConnectionState.Open, SqlConn.State)
                Assert.Equal("Bob's", ProfileName)
            End Sub)
    End Sub

    ''' <summary>
    ''' The same reply tries a wrong password and then the right one, so the login form must stay
    ''' open after a failed attempt.
    ''' </summary>
    <Fact>
    Public Sub J05_LoginRefusesAWrongPasswordThenLetsTheUserIn()
        Run(Sub()
                library.Start(Nothing)
                Answer(Of frmLogin)(Sub(f)
                                        ' Typed as "Admin", yet lUsername must become "admin", the
                                        ' name as stored in CodeUsers.
                                        f.txtUser.Text = "Admin"
                                        f.txtPassword.Text = "wrong"
                                        ' The failure message box opens inside this click; the
                                        ' timer answers it in its own modal loop before the second
                                        ' attempt runs.
                                        f.btnOK.PerformClick()
                                        f.txtPassword.Text = "secret"
                                        f.btnOK.PerformClick()
                                    End Sub)
                library.Host.PressButton("CodeLibSQLVS")
                Assert.Equal({"Login failed: wrong user name or password."}, Messages)
                Assert.Equal("admin", lUsername)
                ' A successful login must set Logged in CodeUsers.
                Assert.Equal(True, library.Query("SELECT Logged FROM CodeUsers WHERE Username = 'admin'"))
            End Sub)
    End Sub

    <Fact>
    Public Sub J06_OpensTheUsersCheckedTablesAndDeletesBlankNames()
        ' Every table is marked open, a row with a blank name is added, and a CodeLink row ties
        ' Algorithms to admin; only Snippets may then appear, in both the tree and the viewer
        ' tabs.
        library.Query("UPDATE CodeTable SET bCheck = 1")
        library.Query("INSERT INTO CodeTable (TableName, bCheck) VALUES (' ', 1)")
        library.Query("INSERT INTO CodeLink (TableName, Username) VALUES ('Algorithms', 'admin')")
        Run(Sub()
                library.Start()
                Assert.Equal({"Snippets"}, library.Main.tvCodeItems.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
                Assert.Equal({"Snippets"}, library.Viewer.tbRoot.TabPages.Cast(Of TabPage).Select(Function(p) p.Text))
                ' Loading the list must also delete the blank-named row.
                Assert.Equal(0, library.Query("SELECT COUNT(*) FROM CodeTable WHERE TableName = ' '"))
                ' A table list that fails to load is shown, and nothing is read from it.
                library.Query("DROP TABLE CodeLink")
                Answer(Of frmLogin)(Sub(f)
                                        f.txtUser.Text = "admin"
                                        f.txtPassword.Text = "secret"
                                        f.btnOK.PerformClick()
                                    End Sub)
                ' RefreshDB is private on the main control, so it is reached through reflection.
                CallPrivate(library.Main, "RefreshDB")
                Assert.Single(Messages)
            End Sub)
    End Sub

    ''' <summary>
    ''' Selecting an item, a category and a table must each switch the viewer to the matching panel
    ''' and fill it.
    ''' </summary>
    <Fact>
    Public Sub J07_SelectingAnItemShowsItsContent()
        Run(Sub()
                library.Start()
                library.Main.tvCodeItems.SelectedNode = library.Node("Reverse a string")
                Assert.True(library.Viewer.tbContent.Visible)
                Assert.Equal("Reverses the characters of a string.", library.Viewer.rtbNotes.Text)
                Assert.StartsWith("Function Reverse(", library.Viewer.tacCode.Text)
                Assert.Equal("Reverse.txt", library.Viewer.lvFile.Items(0).Text)
                Assert.Equal("Trim both ends", library.Viewer.lvDependencies.Items(0).Text)

                library.Main.tvCodeItems.SelectedNode = library.Node("Strings")
                ' Sorted before comparing, so the check does not depend on the order the children
                ' are listed in.
                Assert.Equal({"Reverse a string", "Trim both ends"}, library.Viewer.lvChildParent.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).OrderBy(Function(t) t))
                library.Node("Strings").Expand()
                ' A category's image index follows its state: 3 when expanded, 2 when collapsed.
                Assert.Equal(3, library.Node("Strings").ImageIndex)
                library.Node("Strings").Collapse()
                Assert.Equal(2, library.Node("Strings").ImageIndex)

                library.Main.tvCodeItems.SelectedNode = library.Node("Snippets")
                Assert.True(library.Viewer.tbRoot.Visible)
                Assert.False(library.Viewer.tbContent.Visible)
                ' The table node shows the table's own page, which lists five rows for Snippets.
                Assert.Equal(5, CType(library.Viewer.tbRoot.SelectedTab, ChildPage).lvRoot.Items.Count)
            End Sub)
    End Sub

    ''' <summary>
    ''' A protected node must refuse to expand with a wrong password and open with the right one.
    ''' </summary>
    <Fact>
    Public Sub J08_ProtectedNodeOpensOnlyWithItsPassword()
        Run(Sub()
                library.Start()
                Dim node As TreeNode = library.Node("Private")
                Answer(Of frmPassword)(Sub(f)
                                           f.txtPass.Text = "guess"
                                           f.btnOK.PerformClick()
                                       End Sub)
                node.Expand()
                Assert.False(node.IsExpanded)
                Assert.Equal({"'Private' Password is incorrect."}, Messages)
                Answer(Of frmPassword)(Sub(f)
                                           f.txtPass.Text = "open sesame"
                                           f.btnOK.PerformClick()
                                       End Sub)
                ' Expanded again with no answer left, so a third password prompt would never be
                ' answered; the node must stay open and no new message appear.
                node.Expand()
                Assert.True(node.IsExpanded)
                node.Collapse()
                node.Expand()
                Assert.True(node.IsExpanded)
                Assert.Single(Messages)
            End Sub)
    End Sub

    ''' <summary>
    ''' Open marks open tables in brown; Snippets is open and Algorithms is not.
    ''' </summary>
    <Fact>
    Public Sub J09_OpenAddsThePickedTable()
        Run(Sub()
                library.Start()
                Answer(Of frmOpen)(Sub(f)
                                       Assert.Equal(Color.Brown, f.ListView1.Items(0).ForeColor)
                                       Assert.NotEqual(Color.Brown, f.ListView1.Items(1).ForeColor)
                                       ' With every row deselected, OK says so and the dialog stays.
                                       f.ListView1.FocusedItem = f.ListView1.Items(0)
                                       f.ListView1.Items(0).Selected = False
                                       f.btnOK.PerformClick()
                                       Assert.True(f.Visible)
                                       ' Snippets, already open, is selected too: it is left as it is.
                                       f.ListView1.Items(0).Selected = True
                                       f.ListView1.Items(1).Selected = True
                                       f.btnOK.PerformClick()
                                   End Sub)
                ' The open dialog is modal inside this toolbar click; its reply runs there.
                library.Toolbar(library.Main.tbbOpen)
                Assert.Equal({"Nothing Selected!"}, Messages)
                ' Only Algorithms is added; Snippets, selected as well, is not opened twice, so
                ' two tables and two tabs remain.
                Assert.Equal({"Algorithms", "Snippets"}, library.Tables())
                Assert.Equal(2, library.Viewer.tbRoot.TabCount)
                Assert.Equal(True, library.Query("SELECT bCheck FROM CodeTable WHERE TableName = 'Algorithms'"))
                ' Opening must also stamp LastOpenTime.
                Assert.NotEqual(DBNull.Value, library.Query("SELECT LastOpenTime FROM CodeTable WHERE TableName = 'Algorithms'"))
            End Sub)
    End Sub

    ''' <summary>
    ''' Close removes only the selected page's table, Close All removes the rest; each must also
    ''' clear bCheck and drop that table's search results.
    ''' </summary>
    <Fact>
    Public Sub J10_CloseAndCloseAllRemoveTablesAndMarkThemClosed()
        library.Query("UPDATE CodeTable SET bCheck = 1")
        Run(Sub()
                library.Start()
                ' Searching "a" first puts Algorithms rows in the results, whose column 1 is the
                ' table name, so their removal on Close can be checked.
                library.Main.cbSearch.Text = "a"
                library.Toolbar(library.Main.tbbSearch)
                Assert.Contains("Algorithms", Library.Texts(library.Main._CodeLibSearch.lvSearch, 1))
                ' Close acts on the current viewer page, so the Algorithms page is selected first.
                library.Viewer.tbRoot.SelectedTab = library.Viewer.tbRoot.TabPages.Cast(Of TabPage).First(Function(p) p.Text = "Algorithms")
                library.Toolbar(library.Main.tbbClose)
                Assert.Equal({"Snippets"}, library.Tables())
                Assert.Equal({"Snippets"}, library.Viewer.tbRoot.TabPages.Cast(Of TabPage).Select(Function(p) p.Text))
                Assert.DoesNotContain("Algorithms", Library.Texts(library.Main._CodeLibSearch.lvSearch, 1))
                Assert.Equal(False, library.Query("SELECT bCheck FROM CodeTable WHERE TableName = 'Algorithms'"))
                ' With an item of the last table selected.
                library.Main.tvCodeItems.SelectedNode = library.Node("Trim both ends")
                library.Main.miCloseAll.PerformClick()
                Assert.Empty(library.Tables())
                Assert.Equal(0, library.Query("SELECT COUNT(*) FROM CodeTable WHERE bCheck = 1"))
            End Sub)
    End Sub

    ''' <summary>
    ''' A second profile, Other, points at the same server but is not selected; Connect must switch
    ''' to it and reopen the tables marked open there.
    ''' </summary>
    <Fact>
    Public Sub J11_ConnectSwitchesToTheChosenProfile()
        library.WriteProfiles(True, library.Profile("Other", "0"))
        Run(Sub()
                library.Start()
                ' Manager and login answers are both waiting when Connect is clicked; Tick matches
                ' each to its own form type as it opens.
                Answer(Of frmConnMgr)(Sub(m)
                                          m.ListView1.Items(1).Selected = True
                                          m.btnOpen.PerformClick()
                                      End Sub)
                Answer(Of frmLogin)(Sub(f)
                                        f.txtUser.Text = "admin"
                                        f.txtPassword.Text = "secret"
                                        f.btnOK.PerformClick()
                                    End Sub)
                library.Toolbar(library.Main.tbbConnect)
                ' The root node's caption names the profile now in use.
                Assert.Equal("Code Library (Other)", library.Main.tvCodeItems.Nodes(0).Text)
                Assert.Equal({"Snippets"}, library.Tables())
                Assert.Equal(1, library.Viewer.tbRoot.TabCount)
                Assert.Equal(True, library.Query("SELECT bCheck FROM CodeTable WHERE TableName = 'Snippets'"))
            End Sub)
    End Sub

    ''' <summary>
    ''' Surrounding spaces are trimmed from the term: the caption and history show "string", with
    ''' the count of matches found.
    ''' </summary>
    <Fact>
    Public Sub J12_SearchListsMatchesOfOpenTables()
        Run(Sub()
                library.Start()
                library.Main.cbSearch.Text = " string "
                library.Toolbar(library.Main.tbbSearch)
                Assert.Equal({"Connection string", "Reverse a string", "Strings", "Trim both ends"}, Library.Texts(library.Main._CodeLibSearch.lvSearch).OrderBy(Function(t) t))
                Assert.Equal("Code Library Search for string - 4 found", library.Host.ToolWindows(2).Caption)
                ' The term just searched must be first in the combo's history.
                Assert.Equal("string", library.Main.cbSearch.Items(0))
                ' An empty search is expected to leave four rows, the count the previous search
                ' found.
                library.Main.cbSearch.Text = ""
                library.Toolbar(library.Main.tbbSearch)
                Assert.Equal(4, library.Main._CodeLibSearch.lvSearch.Items.Count)
            End Sub)
    End Sub

    ''' <summary>
    ''' Enter or double-click on a row of the search list, the child list or a table page must
    ''' select the matching tree node.
    ''' </summary>
    <Fact>
    Public Sub J13_EnterAndDoubleClickGoToTheNode()
        Run(Sub()
                library.Start()
                library.Main.cbSearch.Text = "Trim"
                library.Toolbar(library.Main.tbbSearch)
                Dim lv As ListView = library.Main._CodeLibSearch.lvSearch
                lv.Items(0).Selected = True
                ' The key handler works on the focused list and item, so both are set before Enter
                ' is raised.
                lv.FocusedItem = lv.Items(0)
                lv.Focus()
                Raise(lv, "OnKeyDown", New KeyEventArgs(Keys.Enter))
                Assert.Equal("Trim both ends", library.Main.tvCodeItems.SelectedNode.Text)

                library.Main.tvCodeItems.SelectedNode = library.Node("Strings")
                library.Viewer.tbContent.SelectedTab = library.Viewer.tpChildParent
                Dim child As ListViewItem = library.Viewer.lvChildParent.Items(1)
                child.Selected = True
                Raise(library.Viewer.lvChildParent, "OnDoubleClick", EventArgs.Empty)
                Assert.Equal(child.Text, library.Main.tvCodeItems.SelectedNode.Text)
                library.Main.tvCodeItems.SelectedNode = library.Node("Strings")
                library.Viewer.tbContent.SelectedTab = library.Viewer.tpChildParent
                library.Viewer.lvChildParent.Focus()
                ' After Strings is reselected, no row has been selected in code, and Enter is
                ' expected to leave the tree on Strings.
                Raise(library.Viewer.lvChildParent, "OnKeyDown", New KeyEventArgs(Keys.Enter))
                Assert.Equal("Strings", library.Main.tvCodeItems.SelectedNode.Text)
                ' Open makes Algorithms the current page; the child is still found in Snippets.
                Answer(Of frmOpen)(Sub(f)
                                       f.ListView1.Items(1).Selected = True
                                       f.btnOK.PerformClick()
                                   End Sub)
                library.Toolbar(library.Main.tbbOpen)
                child = library.Viewer.lvChildParent.Items(0)
                child.Selected = True
                Raise(library.Viewer.lvChildParent, "OnDoubleClick", EventArgs.Empty)
                ' Assert.Same checks that the very node found in the tree is selected, not only
                ' one with the same text.
                Assert.Same(library.Node(child.Text), library.Main.tvCodeItems.SelectedNode)

                library.Main.tvCodeItems.SelectedNode = library.Node("Snippets")
                Dim rows As ListView = CType(library.Viewer.tbRoot.SelectedTab, ChildPage).lvRoot
                Dim row As ListViewItem = rows.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "Private")
                row.Selected = True
                rows.Focus()
                Raise(rows, "OnKeyDown", New KeyEventArgs(Keys.Enter))
                Assert.Equal("Private", library.Main.tvCodeItems.SelectedNode.Text)
            End Sub)
    End Sub

    ''' <summary>
    ''' Clicking a column header sorts that list, and clicking it again reverses the order.
    ''' </summary>
    <Fact>
    Public Sub J14_ColumnClicksSortTheLists()
        ' Two extra files for ItemID 2, the item whose file list is sorted below, with sizes 2000
        ' and 900.
        library.Query("INSERT INTO FilesSnippets (ItemID, FileName, FileSize) VALUES (2, 'big.bin', 2000), (2, 'small.bin', 900)")
        Run(Sub()
                library.Start()
                Dim rows As ListView = CType(library.Viewer.tbRoot.SelectedTab, ChildPage).lvRoot
                ' The first click on column 2 puts Strings first; the second reverses it so
                ' Connection string leads.
                Raise(rows, "OnColumnClick", New ColumnClickEventArgs(2))
                Assert.Equal("Strings", rows.Items(0).Text)
                Raise(rows, "OnColumnClick", New ColumnClickEventArgs(2))
                Assert.Equal("Connection string", rows.Items(0).Text)

                library.Main.tvCodeItems.SelectedNode = library.Node("Reverse a string")
                library.Viewer.tbContent.SelectedTab = library.Viewer.tpFiles
                Raise(library.Viewer.lvFile, "OnColumnClick", New ColumnClickEventArgs(3))
                ' Compared as text, "2000" would sort before "900"; the expected order small.bin
                ' then big.bin holds only when sizes compare as numbers.
                Assert.Equal({"Reverse.txt", "small.bin", "big.bin"}, Library.Texts(library.Viewer.lvFile))

                library.Main.cbSearch.Text = "s"
                library.Toolbar(library.Main.tbbSearch)
                Dim found As ListView = library.Main._CodeLibSearch.lvSearch
                Raise(found, "OnColumnClick", New ColumnClickEventArgs(0))
                Raise(found, "OnColumnClick", New ColumnClickEventArgs(0))
                ' Two clicks on column 0 must give descending order, compared case-insensitively
                ' in the current culture.
                Assert.Equal(Library.Texts(found).OrderByDescending(Function(t) t, StringComparer.CurrentCultureIgnoreCase), Library.Texts(found))
            End Sub)
    End Sub

    ''' <summary>
    ''' Viewing must write the file to the temp folder and open it; exporting must write every
    ''' selected file whole and ask before replacing one.
    ''' </summary>
    <Fact>
    Public Sub J15_FilesAreViewedAndExportedWhole()
        ' 2,500,000 bytes from a seeded Random, so the data is the same on every run and can be
        ' compared byte for byte.
        Dim big(2499999) As Byte
        Call New Random(7).NextBytes(big)
        library.Query("INSERT INTO FilesSnippets (ItemID, FileName, FileSize, [File]) VALUES (2, 'big.bin', @p0, @p1)", big.Length, big)
        Dim target As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
        ' An existing Reverse.txt in the export folder forces the replace prompt.
        File.WriteAllText(Path.Combine(target, "Reverse.txt"), "old")
        ' The saved LastExtractPath makes the export dialog start in the new folder.
        SaveSetting(AppName, "Settings", "LastExtractPath", target)
        Run(Sub()
                library.Start()
                library.ShowItem("Reverse a string", library.Viewer.tpFiles)
                Dim lv As ListView = library.Viewer.lvFile
                lv.Items(0).Selected = True
                lv.FocusedItem = lv.Items(0)
                lv.Focus()
                library.Viewer.miView.PerformClick()
                Dim viewed As String = Path.Combine(Path.GetTempPath(), "ZipTemp", "Reverse.txt")
                Assert.Equal("Reverse me !", File.ReadAllText(viewed))
                ' The opener runs as a separate process, so the test waits for it to write its
                ' log.
                Threading.Thread.Sleep(500)
                Assert.Equal(viewed, File.ReadAllText(Library.OpenLog).Trim())

                ' Row 0 stays selected, so export writes both files.
                lv.Items(1).Selected = True
                ' The folder dialog is matched by its runtime class name and closed with OK.
                Answer(Of Form)(Sub(f) f.DialogResult = DialogResult.OK, "DialogForm")
                library.Viewer.miExport.PerformClick()
                Assert.Equal(big, File.ReadAllBytes(Path.Combine(target, "big.bin")))
                ' MessageReply is Yes, so the old file is replaced with the stored content.
                Assert.Equal("Reverse me !", File.ReadAllText(Path.Combine(target, "Reverse.txt")))
                Assert.Equal({"Reverse.txt already exists." & vbCrLf & " Do you want to replace it?"}, Messages)
            End Sub)
    End Sub

    ''' <summary>
    ''' Select All and Copy must act on the notes box and the code editor; the clipboard works here
    ''' because Run's thread is STA.
    ''' </summary>
    <Fact>
    Public Sub J16_CopyAndSelectAllInNotesAndCode()
        Run(Sub()
                library.Start()
                library.ShowItem("Reverse a string", library.Viewer.tpNotes)
                library.Viewer.miNotesSelectAll.PerformClick()
                Assert.Equal(library.Viewer.rtbNotes.Text, library.Viewer.rtbNotes.SelectedText)
                library.Viewer.miNotesCopy.PerformClick()
                Assert.Equal("Reverses the characters of a string.", Clipboard.GetText())
                library.Viewer.tbContent.SelectedTab = library.Viewer.tpCode
                library.Viewer.miCodeSelectAll.PerformClick()
                Assert.Equal(library.Viewer.tacCode.Text, library.Viewer.tacCode.ActiveTextAreaControl.SelectionManager.SelectedText)
                library.Viewer.miCodeCopy.PerformClick()
                Assert.Equal(library.Viewer.tacCode.Text, Clipboard.GetText())
            End Sub)
    End Sub

    ''' <summary>
    ''' Insert must be disabled for a category and enabled for an item with code; the OnPopup call
    ''' runs the menu's popup handler that sets it.
    ''' </summary>
    <Fact>
    Public Sub J17_InsertInProjectPutsTheCodeAtTheCaret()
        Run(Sub()
                library.Start()
                library.ShowItem("Strings", library.Viewer.tpCode)
                Raise(library.Viewer.cmCode, "OnPopup", EventArgs.Empty)
                Assert.False(library.Viewer.miInsert.Enabled)
                library.ShowItem("Trim both ends", library.Viewer.tpCode)
                Raise(library.Viewer.cmCode, "OnPopup", EventArgs.Empty)
                Assert.True(library.Viewer.miInsert.Enabled)
                Dim before As String = library.Host.DocumentText
                ' The caret sits just before "End Sub", and the code must be inserted exactly
                ' there, with no line break added.
                library.Host.Caret = before.IndexOf("End Sub")
                library.Viewer.miInsert.PerformClick()
                Assert.Equal(before.Insert(before.IndexOf("End Sub"), "Dim trimmed As String = text.Trim()"), library.Host.DocumentText)
            End Sub)
    End Sub

    ''' <summary>
    ''' Ctrl+F opens a finder that is not modal, so it is fetched from OpenForms instead of
    ''' answered; Find and F3 step through the matches and wrap round.
    ''' </summary>
    <Fact>
    Public Sub J18_FindWalksTheMatchesInTheCode()
        Run(Sub()
                library.Start()
                library.ShowItem("Reverse a string", library.Viewer.tpCode)
                Dim editor As ICSharpCode.TextEditor.TextEditorControl = library.Viewer.tacCode
                Raise(editor.ActiveTextAreaControl.TextArea, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.F))
                Dim find As frmFind = Application.OpenForms.OfType(Of frmFind).Single()
                ' Find is disabled while the search box is empty.
                Assert.False(find.btnFind.Enabled)
                find.txtFind.Text = "chars"
                find.btnFind.PerformClick()
                Dim first As Integer = editor.ActiveTextAreaControl.Caret.Offset
                Assert.Equal("chars", editor.ActiveTextAreaControl.SelectionManager.SelectedText)
                ' ProcessCmdKey is given a key-down message (&H100) with F3, which finds the next
                ' match.
                CallPrivate(find, "ProcessCmdKey", Message.Create(IntPtr.Zero, &H100, IntPtr.Zero, IntPtr.Zero), Keys.F3)
                Assert.True(editor.ActiveTextAreaControl.Caret.Offset > first)
                find.btnFind.PerformClick()
                find.btnFind.PerformClick()
                ' Two more Finds are expected to wrap round to the first match.
                Assert.Equal(first, editor.ActiveTextAreaControl.Caret.Offset)
                find.txtFind.Text = "nowhere"
                find.btnFind.PerformClick()
                Assert.Equal({"The specified text was not found."}, Messages)
                Raise(library.Viewer.rtbNotes, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.F))
                ' Single also checks that only one finder is open, now in Notes mode.
                Assert.Equal("Notes", Application.OpenForms.OfType(Of frmFind).Single().Mode)
            End Sub)
    End Sub

    ''' <summary>
    ''' With SaveState on, unloading must save the selected item and table, log the user out and
    ''' remove the command and tool windows.
    ''' </summary>
    <Fact>
    Public Sub J19_UnloadSavesStateLogsOutAndRemovesTheCommand()
        SaveSetting(AppName, "Settings", "SaveState", "True")
        Run(Sub()
                library.Start()
                library.Main.tvCodeItems.SelectedNode = library.Node("Trim both ends")
                library.Host.Shutdown()
                Assert.Empty(library.Host.ToolWindows)
                Assert.Empty(library.Host.CommandNames)
                Assert.Null(_CodeLibSQLVS)
            End Sub)
        ' Checked after Run, on the test thread, once shutdown has saved the state: the selection
        ' as id 3 in table Snippets.
        Assert.Equal("3", GetSetting(AppName, "Settings", "StateID_SQL"))
        Assert.Equal("Snippets", GetSetting(AppName, "Settings", "StateDB_SQL"))
        Assert.Equal(False, library.Query("SELECT Logged FROM CodeUsers WHERE Username = 'admin'"))
        ' Logging out clears Logged and stamps Accessed.
        Assert.NotEqual(DBNull.Value, library.Query("SELECT Accessed FROM CodeUsers WHERE Username = 'admin'"))
    End Sub

    ''' <summary>
    ''' Decompress is Shared and is called directly, with no host or UI thread.
    ''' </summary>
    <Fact>
    Public Sub J20_DecompressInflatesBase64ZlibText()
        ' 5000 repeated lines give an input large enough that it cannot be inflated in one small
        ' buffer.
        Dim text As String = String.Concat(Enumerable.Repeat("Public Sub Main() ' code library" & vbCrLf, 5000))
        Dim packed As New MemoryStream
        ' DeflaterOutputStream writes a zlib stream; leaving Using finishes it, and
        ' MemoryStream.ToArray still works after the stream is closed.
        Using z As New ICSharpCode.SharpZipLib.Zip.Compression.Streams.DeflaterOutputStream(packed)
            Dim data As Byte() = System.Text.Encoding.ASCII.GetBytes(text)
            z.Write(data, 0, data.Length)
        End Using
        Assert.Equal(text, Global.CodeLibSQLVS.CodeLibSQLVS.Decompress(Convert.ToBase64String(packed.ToArray())))
    End Sub
End Class
