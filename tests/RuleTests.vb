''' <summary>The rules, branches and error paths that the jobs rest on.</summary>
Public Class RuleTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own Library, and Dispose releases it, so settings, database rows and
    ''' windows from one test never reach the next.
    ''' </summary>
    Private ReadOnly library As New Library

    Public Sub Dispose() Implements IDisposable.Dispose
        library.Dispose()
    End Sub

    ''' <summary>
    ''' Wraps each cell in a ListViewItem whose column 1 holds the text and column 0 is empty. It
    ''' sets the sort column, sorts with the comparer's Compare and returns column 1 in sorted
    ''' order, so callers pass column 1 to sort on the cells themselves.
    ''' </summary>
    Private Shared Function Sorted(ByVal sorter As ListViewItemComparer, ByVal column As Integer, ParamArray cells As String()) As String()
        Dim items As List(Of ListViewItem) = cells.Select(Function(c) New ListViewItem({"", c})).ToList()
        sorter.SortColumn = column
        items.Sort(AddressOf sorter.Compare)
        Return items.Select(Function(i) i.SubItems(1).Text).ToArray()
    End Function

    <Fact>
    Public Sub ComparerSortsEachColumnByItsModeAndReversesOnTheSameColumn()
        Dim sorter As New ListViewItemComparer
        sorter.ComparerModes = {ListViewItemComparer.ComparerMode.String, ListViewItemComparer.ComparerMode.DateTime}
        ' In DateTime mode the text that is not a date sorts before both dates, and the two dates
        ' sort by time: 5 January at 10:00 comes before 6 January.
        Assert.Equal({"not a date", "2026-01-05 10:00:00", "2026-01-06"}, Sorted(sorter, 1, "2026-01-06", "not a date", "2026-01-05 10:00:00"))
        ' Setting SortColumn to the column already sorted on flips the order, so the identical
        ' input now comes back descending.
        Assert.Equal({"2026-01-06", "2026-01-05 10:00:00", "not a date"}, Sorted(sorter, 1, "2026-01-06", "not a date", "2026-01-05 10:00:00"))
        sorter.ComparerModes = {ListViewItemComparer.ComparerMode.String, ListViewItemComparer.ComparerMode.Integer}
        ' In Integer mode the empty cell sorts first and "2,000" is read as 2000, after 900. A
        ' plain string sort would have put "2,000" before "900".
        Assert.Equal({"", "13", "900", "2,000"}, Sorted(sorter, 1, "2,000", "13", "", "900"))
        ' Built already sorting column 1 ascending, so the first Sorted call on column 1 counts as
        ' a repeat of that column.
        Dim text As New ListViewItemComparer(1, System.Windows.Forms.SortOrder.Ascending, ListViewItemComparer.ComparerMode.String)
        ' Because column 1 was already the sort column, this call reverses the order to descending
        ' and gives "b" before "a".
        Assert.Equal({"b", "a"}, Sorted(text, 1, "a", "b"))
        ' A second repeat turns the order back to ascending. "a" before "B" shows the compare is
        ' not ordinal, since an ordinal compare would put "B" (code 66) ahead of "a" (code 97).
        Assert.Equal({"a", "B"}, Sorted(text, 1, "B", "a"))
    End Sub

    <Fact>
    Public Sub EscapeLikeWrapsWildcardsAndDoublesQuotes()
        ' Calls the private EscapeLike by reflection. Each of %, _ and [ is wrapped in brackets so
        ' a LIKE pattern matches it literally, and the single quote is doubled for a SQL string
        ' literal.
        Run(Sub() Assert.Equal("50[%][_]a[[]b''", CallPrivate(New Global.CodeLibSQLVS.CodeLibSQLVS, "EscapeLike", "50%_a[b'")))
    End Sub

    <Fact>
    Public Sub SearchTakesWildcardsLiterallyAndCutsTheCaption()
        ' The second row would match only if the % and _ in the search term acted as wildcards, so
        ' a literal search must return the first row alone.
        library.Query("INSERT INTO ItemsSnippets (ParentID, Description, bChild) VALUES (0, 'Top 50%_a [item]', 1), (0, 'Top 50xya item', 1)")
        Run(Sub()
                library.Start()
                library.Main.cbSearch.Text = "50%_a ["
                library.Toolbar(library.Main.tbbSearch)
                Assert.Equal({"Top 50%_a [item]"}, Library.Texts(library.Main._CodeLibSearch.lvSearch))
                library.Main.cbSearch.Text = "a term long enough for the cut"
                library.Toolbar(library.Main.tbbSearch)
                ' The caption keeps the first 26 characters of the term, "a term long enough for
                ' the", and adds "...". Tool window 2 is the search window.
                Assert.Equal("Code Library Search for a term long enough for the...", library.Host.ToolWindows(2).Caption)
            End Sub)
    End Sub

    <Fact>
    Public Sub CipherRoundTripsAndGivesTheSameTextEachTime()
        ' Encryption has no random part: the same text and key give the same output each time, and
        ' another key gives different output. The umlaut checks that non-ASCII text survives the
        ' round trip.
        Dim secret As String = ExecEncrypt("pässword", GLBunion)
        Assert.Equal(secret, ExecEncrypt("pässword", GLBunion))
        Assert.NotEqual(secret, ExecEncrypt("pässword", "other key"))
        Assert.Equal("pässword", ExecDecrypt(secret, GLBunion))
        ' Empty text also round-trips to an empty string.
        Assert.Equal("", ExecDecrypt(ExecEncrypt("", GLBunion), GLBunion))
    End Sub

    <Fact>
    Public Sub ParseFontReadsTheStoredFontAndTheEditorUsesIt()
        ' The input uses the same bracketed format that a Font's ToString produces, and the name
        ' and size are read back from it.
        Dim font As Font = Global.CodeLibSQLVS.CodeLibSQLVS.ParseFont("[Font: Name=Courier New, Size=10, Units=3, GdiCharSet=1, GdiVerticalFont=False]")
        Assert.Equal("Courier New", font.OriginalFontName)
        Assert.Equal(10.0F, font.Size)
        ' These stored settings are what Start reads, so the editor must open in 14-point Arial
        ' whatever the default is.
        SaveSetting(AppName, "Settings", "TextFont", "[Font: Name=Arial, Size=14, Units=3, GdiCharSet=1, GdiVerticalFont=False]")
        SaveSetting(AppName, "Settings", "TabPage", "1")
        Run(Sub()
                library.Start()
                ' Both the editor properties and the text area already in use must carry the
                ' stored size.
                Assert.Equal(14.0F, library.Viewer.tacCode.TextEditorProperties.Font.Size)
                Assert.Equal(14.0F, library.Viewer.tacCode.ActiveTextAreaControl.TextArea.Font.Size)
                ' With TabPage saved as 1, selecting a snippet node must still bring the code tab
                ' forward.
                library.Main.tvCodeItems.SelectedNode = library.Node("Trim both ends")
                Assert.Same(library.Viewer.tpCode, library.Viewer.tbContent.SelectedTab)
            End Sub)
    End Sub

    ''' <summary>
    ''' Runs a read-only Code-mode search in a fresh editor: it sets the term and options, clicks
    ''' Find the given number of times, then returns the caret offset and the selected text as
    ''' "offset:text".
    ''' </summary>
    Private Shared Function FindIn(ByVal text As String, ByVal term As String, ByVal matchCase As Boolean, ByVal wholeWord As Boolean, ByVal times As Integer) As String
        Dim editor As New ICSharpCode.TextEditor.TextEditorControl With {.Text = text}
        Dim find As New frmFind(editor) With {.Mode = "Code", .bReadOnly = True}
        find.Show()
        find.txtFind.Text = term
        find.chkMatchCase.Checked = matchCase
        find.chkMatchWord.Checked = wholeWord
        For i As Integer = 1 To times
            find.btnFind.PerformClick()
        Next
        find.Close()
        Return editor.ActiveTextAreaControl.Caret.Offset & ":" & editor.ActiveTextAreaControl.SelectionManager.SelectedText
    End Function

    <Fact>
    Public Sub FindHonoursMatchCaseWholeWordAndWraps()
        Run(Sub()
                ' With match case on, "String" (offsets 9 to 14) is skipped. The line break is at
                ' 15, so "string" runs from 20 to 25 and the caret ends at 26.
                Assert.Equal("26:string", FindIn("Dim a As String" & vbLf & "b = string", "string", True, False, 1))
                ' Without match case the first hit is "String" at 9, and the caret stops after it,
                ' at 15.
                Assert.Equal("15:String", FindIn("Dim a As String" & vbLf & "b = string", "string", False, False, 1))
                ' With whole word on, the "a" inside "ab" is skipped, and the lone "a" at offset 3
                ' leaves the caret at 4.
                Assert.Equal("4:a", FindIn("ab a abc", "a", False, True, 1))
                ' The three finds end at 2, then 5, then wrap back to the first "ab", so the caret
                ' is at 2 again. The wrap shows no message.
                Assert.Equal("2:ab", FindIn("ab ab", "ab", True, False, 3))
                Assert.Empty(Messages)
                ' A second whole-word find has no further match. It leaves the caret at 1 with
                ' nothing selected and shows the not-found message.
                Assert.Equal("1:", FindIn("ab a abc", "a", False, True, 2))
                Assert.Equal({"The specified text was not found."}, Messages)
            End Sub)
    End Sub

    <Fact>
    Public Sub FindInNotesReplacesWhenNotReadOnlyAndAsksForAnEmptyField()
        Run(Sub()
                ' The notes box is hosted on a shown form so that frmFind works on a control that
                ' is actually displayed.
                Dim notes As New RichTextBox With {.Text = "one two one"}
                Dim viewer As New Form
                viewer.Controls.Add(notes)
                viewer.Show()
                Dim find As New frmFind(notes) With {.Mode = "Notes", .bReadOnly = False}
                find.Show()
                find.txtFind.Text = "one"
                find.txtReplace.Text = "1"
                ' In Notes mode, one Find and then Replace changes the later "one" and leaves the
                ' first.
                find.btnFind.PerformClick()
                find.btnReplace.PerformClick()
                Assert.Equal("one two 1", notes.Text)
                ' Replace All changes the "one" that remains.
                find.btnReplaceAll.PerformClick()
                Assert.Equal("1 two 1", notes.Text)
                find.txtFind.Text = ""
                ' Sends F3 through the private ProcessCmdKey with a WM_KEYDOWN (&H100) message.
                ' With an empty find field, only the prompt to type text comes back.
                CallPrivate(find, "ProcessCmdKey", Message.Create(IntPtr.Zero, &H100, IntPtr.Zero, IntPtr.Zero), Keys.F3)
                Assert.Equal({"You must type in the text you want to find."}, Messages)
                find.Close()
                viewer.Close()
            End Sub)
    End Sub

    <Fact>
    Public Sub ReplaceInCodeTakesTheSelectedMatchAndHonoursTheOptions()
        Run(Sub()
                Dim editor As New ICSharpCode.TextEditor.TextEditorControl With {.Text = "one two one"}
                Dim find As New frmFind(editor) With {.Mode = "Code", .bReadOnly = False}
                find.Show()
                find.txtFind.Text = "one"
                find.txtReplace.Text = "1"
                ' In Code mode, Replace acts on the match that Find selected, which is the first
                ' "one" at offset 0.
                find.btnFind.PerformClick()
                find.btnReplace.PerformClick()
                Assert.Equal("1 two one", editor.Text)
                editor.Text = "Cat cat catalog"
                find.txtFind.Text = "cat"
                find.txtReplace.Text = "dog"
                ' With whole word on and match case off, "Cat" and "cat" are replaced but
                ' "catalog" is not.
                find.chkMatchWord.Checked = True
                find.btnReplaceAll.PerformClick()
                Assert.Equal("dog dog catalog", editor.Text)
                find.Close()
            End Sub)
    End Sub

    <Fact>
    Public Sub SavedNodeIsSelectedAgainAtStart()
        ' With SaveState on, Start reselects the node stored by ID and table. Item 3 in Snippets
        ' is "Trim both ends".
        SaveSetting(AppName, "Settings", "SaveState", "True")
        SaveSetting(AppName, "Settings", "StateID_SQL", "3")
        SaveSetting(AppName, "Settings", "StateDB_SQL", "Snippets")
        Run(Sub()
                library.Start()
                Assert.Equal("Trim both ends", library.Main.tvCodeItems.SelectedNode.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub FailedConnectionIsShownNotThrown()
        ' The only profile points to a server that cannot be reached. Pressing the button must end
        ' in one shown message and no open table, with no exception.
        library.WriteProfiles(False, library.Profile("Nowhere", "1", 1))
        Run(Sub()
                library.Start(Nothing)
                library.Host.PressButton("CodeLibSQLVS")
                Assert.Single(Messages)
                Assert.Empty(library.Tables())
            End Sub)
    End Sub

    <Fact>
    Public Sub CancelledLoginClosesTheWindows()
        Run(Sub()
                library.Start(Nothing)
                ' The login dialog that the button brings up is cancelled.
                Answer(Of frmLogin)(Sub(f) f.btnCancel.PerformClick())
                library.Host.PressButton("CodeLibSQLVS")
                ' After the cancelled login, only the main "Code Library" window stays visible and
                ' the shared connection is closed.
                Assert.Equal({"Code Library"}, library.Host.ToolWindows.Where(Function(w) w.Visible).Select(Function(w) w.Caption))
                Assert.Equal(ConnectionState.Closed, SqlConn.State)
                ' Open asks for the login first. A closed viewer is shown again, with its control,
                ' when an opened table is selected.
                Answer(Of frmLogin)(Sub(f)
                                        f.txtUser.Text = "admin"
                                        f.txtPassword.Text = "secret"
                                        f.btnOK.PerformClick()
                                    End Sub)
                ' The Open dialog is accepted with its defaults, which opens the Snippets table.
                Answer(Of frmOpen)(Sub(f) f.btnOK.PerformClick())
                library.Toolbar(library.Main.tbbOpen)
                library.Main.tvCodeItems.SelectedNode = library.Node("Snippets")
                ' Tool window 1 is the viewer. Selecting the opened table shows it again, with one
                ' root tab for Snippets.
                Assert.True(library.Host.ToolWindows(1).Visible)
                Assert.Equal({"Snippets"}, library.Viewer.tbRoot.TabPages.Cast(Of TabPage).Select(Function(p) p.Text))
            End Sub)
    End Sub

    <Fact>
    Public Sub ProfilesAreEditedDeletedOnlyWhenConfirmedAndCancelCloses()
        ' The names are stored XML-escaped, so the apostrophe is written as &apos;.
        library.WriteProfiles(False, library.Profile("Bob&apos;s", "0"), library.Profile("Spare&apos;s", "0"))
        Run(Sub()
                Answer(Of frmConnMgr)(Sub(m)
                                          Answer(Of frmConn)(Sub(c)
                                                                 ' The edit dialog shows the stored password as plain
                                                                 ' text before the profile is renamed.
                                                                 Assert.Equal("sa-pw", c.txtPassword.Text)
                                                                 c.txtName.Text = "Renamed"
                                                                 c.btnOK.PerformClick()
                                                             End Sub)
                                          m.ListView1.Items(0).Selected = True
                                          m.btnEdit.PerformClick()
                                          m.ListView1.Items(1).Selected = True
                                          ' MessageReply sets the answer to the delete
                                          ' confirmation. No must keep both profiles, and Yes then
                                          ' removes the selected one.
                                          MessageReply = DialogResult.No
                                          m.btnDelete.PerformClick()
                                          Assert.Equal(2, m.ListView1.Items.Count)
                                          MessageReply = DialogResult.Yes
                                          m.btnDelete.PerformClick()
                                          Assert.Equal({"Renamed"}, Library.Texts(m.ListView1))
                                          ' Cancel closes the manager without starting a
                                          ' connection, so the button below leaves no window
                                          ' visible.
                                          m.btnCancel.PerformClick()
                                      End Sub)
                library.Start(Nothing)
                library.Host.PressButton("CodeLibSQLVS")
                Assert.DoesNotContain(library.Host.ToolWindows, Function(w) w.Visible)
                ' The button shows the closed window again.
                Assert.True(library.Host.PressButton("CodeLibSQLVS"))
                Assert.True(library.Host.ToolWindows(0).Visible)
            End Sub)
        ' The rename and the confirmed delete must both have been written to the profile XML file
        ' by the time Run returns.
        Dim xml As String = File.ReadAllText(xmlPath)
        Assert.Contains("name=""Renamed""", xml)
        Assert.DoesNotContain("Spare", xml)
    End Sub

    <Fact>
    Public Sub CancelledOpenAddsNoTable()
        Run(Sub()
                library.Start()
                Answer(Of frmOpen)(Sub(f) f.btnCancel.PerformClick())
                library.Toolbar(library.Main.tbbOpen)
                Assert.Equal({"Snippets"}, library.Tables())
            End Sub)
    End Sub

    <Fact>
    Public Sub DiskFilesOpenAndMissingOnesAreRemovedWhenConfirmed()
        ' The folder name contains a colon, so paths with a colon must still open.
        Dim present As String = Path.Combine(Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "disk:files")).FullName, "here.txt")
        File.WriteAllText(present, "on disk")
        ' Both rows belong to item 3. The first path exists on disk and the second never does.
        library.Query("INSERT INTO FilesSnippets (ItemID, FileName) VALUES (3, @p0), (3, '/tmp/nowhere:x/gone.txt')", present)
        Run(Sub()
                library.Start()
                library.ShowItem("Trim both ends", library.Viewer.tpFiles)
                Dim lv As ListView = library.Viewer.lvFile
                lv.Focus()
                ' Each file is selected and focused in turn before View is clicked, since the view
                ' command acts on the selection.
                For Each name As String In {present, "/tmp/nowhere:x/gone.txt"}
                    Dim item As ListViewItem = lv.Items.Cast(Of ListViewItem).First(Function(i) i.Text = name)
                    item.Selected = True
                    lv.FocusedItem = item
                    library.Viewer.miView.PerformClick()
                    item.Selected = False
                Next
                ' Only the missing file was offered for removal. After the confirmation it is gone
                ' from the list, and the present file stays.
                Assert.Equal({present}, Library.Texts(lv))
                Assert.Equal({"/tmp/nowhere:x/gone.txt is missing." & vbCrLf & " Do you want to remove it from the file list?"}, Messages)
            End Sub)
        ' Gives the file opening time to write its log before the log is read.
        Threading.Thread.Sleep(500)
        Assert.Equal(present, File.ReadAllText(Library.OpenLog).Trim())
        ' The confirmed removal also deletes the row in the database, leaving one file row for
        ' item 3.
        Assert.Equal(1, library.Query("SELECT COUNT(*) FROM FilesSnippets WHERE ItemID = 3"))
    End Sub

    <Fact>
    Public Sub InsertIsDisabledWithoutAnActiveDocument()
        Run(Sub()
                ' Starts with no active document, so there is nothing to insert the code into.
                library.Start(document:=Nothing)
                library.ShowItem("Trim both ends", library.Viewer.tpCode)
                ' Raises the code menu's OnPopup as it would fire before showing, which is when
                ' the Insert item's state is set.
                Raise(library.Viewer.cmCode, "OnPopup", EventArgs.Empty)
                Assert.False(library.Viewer.miInsert.Enabled)
            End Sub)
    End Sub
End Class
