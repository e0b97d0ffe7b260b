Imports EnvDTE

''' <summary>One test a job of JOBS.md, each from the start: the host loads the add-in.</summary>
Public Class JobTests
    Implements IDisposable

    Private ReadOnly library As New Library

    Public Sub Dispose() Implements IDisposable.Dispose
        library.Dispose()
    End Sub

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
        Dim c As New Connect, status As vsCommandStatus, text As Object = Nothing
        c.QueryStatus("CodeLibSQLVS.Connect.CodeLibSQLVS", vsCommandStatusTextWanted.vsCommandStatusTextWantedNone, status, text)
        Assert.Equal(vsCommandStatus.vsCommandStatusEnabled Or vsCommandStatus.vsCommandStatusSupported, status)
        status = 0
        c.QueryStatus("Other.Command", vsCommandStatusTextWanted.vsCommandStatusTextWantedNone, status, text)
        Assert.Equal(vsCommandStatus.vsCommandStatusSupported, status)
    End Sub

    <Fact>
    Public Sub J03_ButtonOpensTheCodeLibraryWindows()
        Run(Sub()
                library.Start()
                Dim captions As String() = library.Host.ToolWindows.Select(Function(w) w.Caption).ToArray()
                Assert.Equal({"Code Library", "Code Library Viewer", "Code Library Search"}, captions)
                Assert.IsType(Of Global.CodeLibSQLVS.CodeLibSQLVS)(library.Host.ToolWindows(0).HostedControl)
                Assert.IsType(Of CodeLibViewer)(library.Host.ToolWindows(1).HostedControl)
                Assert.IsType(Of CodeLibSearch)(library.Host.ToolWindows(2).HostedControl)
                library.Host.ToolWindows(0).Form.Hide()
                Assert.True(library.Host.PressButton("CodeLibSQLVS"))
                Assert.Equal(3, library.Host.ToolWindows.Length)
                Assert.True(library.Host.ToolWindows(0).Visible)
            End Sub)
    End Sub

    <Fact>
    Public Sub J04_ProfileMadeInTheManagerIsDefaultAndOpens()
        library.WriteProfiles(False)
        Run(Sub()
                Answer(Of frmConnMgr)(Sub(m)
                                          Answer(Of frmConn)(Sub(c)
                                                                 c.txtName.Text = "Local"
                                                                 c.txtServer.Text = "127.0.0.1," & library.Port
                                                                 c.txtUser.Text = "sa"
                                                                 c.txtPassword.Text = "sa-pw"
                                                                 c.btnOK.PerformClick()
                                                             End Sub)
                                          m.btnNew.PerformClick()
                                          Assert.Equal("Local", m.ListView1.SelectedItems(0).Text)
                                          m.btnDefault.PerformClick()
                                          m.btnOpen.PerformClick()
                                      End Sub)
                library.Start()
                Dim xml As String = File.ReadAllText(xmlPath)
                Assert.Contains("<item selected=""1"" name=""Local"">", xml)
                Assert.DoesNotContain("sa-pw", xml)
                Assert.Equal(ConnectionState.Open, SqlConn.State)
                Assert.Equal("Local", ProfileName)
            End Sub)
    End Sub

    <Fact>
    Public Sub J05_LoginRefusesAWrongPasswordThenLetsTheUserIn()
        Run(Sub()
                library.Start(Nothing)
                Answer(Of frmLogin)(Sub(f)
                                        f.txtUser.Text = "Admin"
                                        f.txtPassword.Text = "wrong"
                                        f.btnOK.PerformClick()
                                        f.txtPassword.Text = "secret"
                                        f.btnOK.PerformClick()
                                    End Sub)
                library.Host.PressButton("CodeLibSQLVS")
                Assert.Equal({"Login failed: wrong user name or password."}, Messages)
                Assert.Equal("admin", lUsername)
                Assert.Equal(True, library.Query("SELECT Logged FROM CodeUsers WHERE Username = 'admin'"))
            End Sub)
    End Sub

    <Fact>
    Public Sub J06_OpensTheUsersCheckedTablesAndDeletesBlankNames()
        library.Query("UPDATE CodeTable SET bCheck = 1")
        library.Query("INSERT INTO CodeTable (TableName, bCheck) VALUES (' ', 1)")
        library.Query("INSERT INTO CodeLink (TableName, Username) VALUES ('Algorithms', 'admin')")
        Run(Sub()
                library.Start()
                Assert.Equal({"Snippets"}, library.Main.tvCodeItems.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
                Assert.Equal({"Snippets"}, library.Viewer.tbRoot.TabPages.Cast(Of TabPage).Select(Function(p) p.Text))
                Assert.Equal(0, library.Query("SELECT COUNT(*) FROM CodeTable WHERE TableName = ' '"))
            End Sub)
    End Sub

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
                Assert.Equal({"Reverse a string", "Trim both ends"}, library.Viewer.lvChildParent.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).OrderBy(Function(t) t))
                library.Node("Strings").Expand()
                Assert.Equal(3, library.Node("Strings").ImageIndex)
                library.Node("Strings").Collapse()
                Assert.Equal(2, library.Node("Strings").ImageIndex)

                library.Main.tvCodeItems.SelectedNode = library.Node("Snippets")
                Assert.True(library.Viewer.tbRoot.Visible)
                Assert.False(library.Viewer.tbContent.Visible)
                Assert.Equal(5, CType(library.Viewer.tbRoot.SelectedTab, ChildPage).lvRoot.Items.Count)
            End Sub)
    End Sub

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
                node.Expand()
                Assert.True(node.IsExpanded)
                node.Collapse()
                node.Expand()
                Assert.True(node.IsExpanded)
                Assert.Single(Messages)
            End Sub)
    End Sub
End Class
