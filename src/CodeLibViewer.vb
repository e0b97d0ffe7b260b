Imports System.IO
Imports System.Data.SqlClient
Imports ICSharpCode.TextEditor
Imports EnvDTE

''' <summary>
''' Viewer for one code-library entry: notes, code, files, dependencies and child nodes. A file
''' whose name contains ':' after its first character is a path on disk. Any other file is a row in
''' the Files table, keyed by the ID stored in the item's Tag.
''' </summary>
Public Class CodeLibViewer
    'This object provides the custom sorting
    Private lvFileItemSorter As ListViewItemComparer

    'This keeps track of the columns that are being sorted.
    Private lvFilePrevSortColumn As Integer
    ''' <summary>
    ''' A single find window shared by the notes and code editors.
    ''' </summary>
    Private frmFind As frmFind

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'imagelist for tab icons
        tbContent.ImageList = CodeLibSQLVS.imageList2

        'Ctrl+F opens the find window in the code editor
        AddHandler tacCode.ActiveTextAreaControl.TextArea.KeyDown, AddressOf connFindTextEditor

        '------------- Multi-column list sorting -------------
        lvFileItemSorter = New ListViewItemComparer(0, System.Windows.Forms.SortOrder.None, ListViewItemComparer.ComparerMode.String)
        'Set up the modes for the sorting of each column.
        With lvFileItemSorter
            ' One mode per lvFile column, in column order: Filename, Modified, Date Added, Size.
            ' Adding or moving a column in the designer means updating this array to match.
            .ComparerModes = New ListViewItemComparer.ComparerMode() {ListViewItemComparer.ComparerMode.String, ListViewItemComparer.ComparerMode.DateTime, ListViewItemComparer.ComparerMode.DateTime, ListViewItemComparer.ComparerMode.Integer}
        End With
        'Assign the sorter to the listview.
        lvFile.ListViewItemSorter = lvFileItemSorter
        '------------- END: Multi-column list sorting -------------
    End Sub

    'handle listview_DoubleClick in parent
    Public Event lvDoubleClick(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Passes the double-click to the hosting control, which decides which node to open.
    ''' </summary>
    Private Sub lvChildParent_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvChildParent.DoubleClick
        RaiseEvent lvDoubleClick(sender, e)
    End Sub

    Private Sub miExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miExport.Click
        'export selected FILES
        With lvFile.SelectedItems
            If .Count <> 0 Then
                ' Starts at the last extract path stored under AppName/Settings, or at My
                ' Documents when none is stored.
                FolderBrowserDialog1.SelectedPath = GetSetting(gVariables.AppName, "Settings", "LastExtractPath", System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments))
                If FolderBrowserDialog1.ShowDialog = DialogResult.OK Then
                    Me.ExtractAttachments(FolderBrowserDialog1.SelectedPath, lvFile)
                End If
            End If
        End With
    End Sub

    Private Sub ShowFile(ByVal sender As Object, ByVal e As System.EventArgs) Handles miView.Click

        Dim strResults As ArrayList

        If lvFile.SelectedItems.Count = 0 Then
            Exit Sub
        End If

        Dim sql(4) As String

        With Me

            'view selected FILE/attachment
            If .lvFile.Focused Then
                ' Only the focused item decides which branch runs. The extract branch below then
                ' acts on every selected item.
                gVariables.fileLVI = .lvFile.FocusedItem

                ' A ':' after the first character marks a path on disk. Names without it are rows
                ' in the database table.
                If gVariables.fileLVI.SubItems.Item(0).Text.IndexOf(":"c) > 0 Then
                    '------ CHECK IF FILE EXISTS on users machine here
                    'if it exists - open it
                    Dim filename As New FileInfo(gVariables.fileLVI.SubItems.Item(0).Text)
                    ' Both are checked so that an entry pointing at a folder also counts as
                    ' present.
                    Dim directoryname As New DirectoryInfo(gVariables.fileLVI.SubItems.Item(0).Text)
                    If filename.Exists OrElse directoryname.Exists Then
                        'open the attachment
                        Try
                            ' Opens the file with its associated program. If that throws, for
                            ' example when no program is associated, Notepad is used instead.
                            System.Diagnostics.Process.Start(gVariables.fileLVI.SubItems(0).Text)
                        Catch exc As Exception
                            System.Diagnostics.Process.Start("notepad.exe", gVariables.fileLVI.SubItems(0).Text)
                        End Try
                    Else
                        'if it does not exist - msg box asking to remove from indexes/list
                        Dim result As DialogResult = MessageBox.Show(gVariables.fileLVI.SubItems.Item(0).Text + " is missing." + vbCrLf + " Do you want to remove it from the file list?", "Question!", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

                        If result = DialogResult.Yes Then
                            sql(0) = "DELETE FROM [Files"
                            sql(1) = gVariables.strMDB.Replace("]", "]]")
                            sql(2) = "] WHERE ID="
                            ' CInt throws on a Tag that is not a whole number, before any SQL
                            ' runs.
                            sql(3) = CStr(CInt(gVariables.fileLVI.Tag))
                            sql(4) = ""
                            'create new SqlCommand
                            gVariables.SqlComm = New SqlCommand(String.Concat(sql), gVariables.SqlConn)

                            'delete file in database
                            gVariables.SqlComm.ExecuteNonQuery()
                            gVariables.SqlComm.Dispose()

                            ' The item is removed only after the delete returns. If the delete
                            ' throws, the item stays in the list.
                            gVariables.fileLVI.Remove()
                            gVariables.fileLVI = Nothing
                        End If
                    End If
                Else
                    'extract the attachments from the database and open them
                    strResults = .ExtractAttachments(CreateTempFolder("ZipTemp"), .lvFile)
                    For i As Integer = 0 To strResults.Count - 1
                        ' An empty result is a file SaveFile did not write: nothing to open.
                        If strResults(i).ToString = "" Then Continue For
                        Try
                            System.Diagnostics.Process.Start(strResults(i).ToString)
                        Catch exc As Exception
                            System.Diagnostics.Process.Start("notepad.exe", strResults(i).ToString)
                        End Try
                    Next
                End If
            End If
        End With

    End Sub

    ''' <summary>
    ''' Copies the selected files of lvr into the folder. Disk files are copied; database files are
    ''' written by SaveFile. The returned list holds only the SaveFile results, including the empty
    ''' string SaveFile returns when it writes nothing.
    ''' </summary>
    Private Function ExtractAttachments(ByVal folder As String, ByRef lvr As System.Windows.Forms.ListView, Optional ByVal table As String = "") As ArrayList

        Dim strNewfile As String
        Dim result As DialogResult

        If table = "" Then
            table = "Files" + gVariables.strMDB.Replace("]", "]]")
        End If

        Dim savedFiles As ArrayList = New ArrayList
        Dim intLast As Integer = lvr.SelectedItems.Count - 1

        'for each SELECTED FILE - copy over to extract folder
        '------------------------------------------------------------------------------
        For i As Integer = 0 To intLast
            ' A For bound is fixed when the loop starts. This check uses intLast, which shrinks
            ' after removals, so the loop stops early once items are gone.
            If i > intLast Then Exit For

            result = DialogResult.Yes

            If lvr.SelectedItems(i).Text.IndexOf(":"c) > 0 Then
                'what happens if file is missing?
                Dim source As New FileInfo(lvr.SelectedItems(i).Text)
                If source.Exists Then
                    strNewfile = folder + System.IO.Path.DirectorySeparatorChar + System.IO.Path.GetFileName(lvr.SelectedItems(i).Text)

                    'does file exists already
                    Dim target As New FileInfo(strNewfile)
                    If target.Exists Then
                        result = MessageBox.Show(strNewfile + " already exists." + vbCrLf + " Do you want to replace it?", "Question!", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    End If
                Else
                    result = MessageBox.Show(lvr.SelectedItems(i).Text + " is missing." + vbCrLf + " Do you want to remove it from the file list?", "Question!", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If result = DialogResult.Yes Then
                        '-----remove from location and file list
                        RemoveNode(i)
                        ' RemoveNode takes the item out of SelectedItems, so the next item moves
                        ' down to index i and has to be visited again.
                        i = i - 1
                        intLast = intLast - 1
                    End If
                    ' A missing file is never copied, whether or not it was removed from the list.
                    result = DialogResult.No
                End If
            Else
                'OVERWRITE????--------------------------------------------------
                Dim target As New FileInfo(folder + System.IO.Path.DirectorySeparatorChar + lvr.SelectedItems(i).Text)
                If target.Exists Then
                    result = MessageBox.Show(lvr.SelectedItems(i).Text + " already exists." + vbCrLf + " Do you want to replace it?", "Question!", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                End If
            End If

            If result = DialogResult.Yes Then
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

                If lvr.SelectedItems(i).Text.IndexOf(":"c) > 0 Then
                    'Copy file from network TO selected folder
                    '-----------------------------------------------
                    Try
                        File.Copy(lvr.SelectedItems(i).Text, strNewfile, True)
                    Catch exc As Exception
                        MessageBox.Show(exc.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End Try
                    '-----------------------------------------------
                Else
                    ' The shared reader is closed first, because SaveFile runs commands on the
                    ' same connection and only one reader may be open on it.
                    If Not gVariables.SqlReader Is Nothing Then
                        gVariables.SqlReader.Close()
                    End If

                    'save file from SQL Server TO selected folder
                    savedFiles.Add(Me.SaveFile(folder + System.IO.Path.DirectorySeparatorChar + lvr.SelectedItems(i).Text, CInt(lvr.SelectedItems(i).Tag), table))
                End If

                'reset to regular cursor
                System.Windows.Forms.Cursor.Current = Cursors.Default
            End If
        Next i

        GC.Collect()
        Return savedFiles
    End Function


    ''' <summary>
    ''' Streams the [File] column of one row to localfile in chunks, using TEXTPTR and READTEXT.
    ''' Returns localfile, or an empty string when the column is NULL or the file cannot be created.
    ''' </summary>
    Private Function SaveFile(ByVal localfile As String, ByVal id As Integer, ByVal table As String) As String

        Dim fs As FileStream = Nothing
        Dim fieldIndex As Integer = 0
        ' Bytes read per READTEXT call, also the size of the reused buffer. For example, a
        ' 2,500,000 byte file is read as 1,000,000, 1,000,000 and 500,000 bytes at offsets 0,
        ' 1,000,000 and 2,000,000.
        Dim ChunkSize As Integer = 1000000

        ' Setup the command strings
        Dim cmdText As String = "SELECT @Pointer=TEXTPTR([File]), @Length=DataLength([File]) " & _
          "FROM [" & table & "] WHERE ID=" & id & ""

        ' Create the Get Pointer command
        Dim cmd_GetPointer As SqlCommand = New SqlCommand(cmdText, gVariables.SqlConn)

        ' Add parameters to the Get Pointer command
        Dim prm_Pointer As SqlParameter = cmd_GetPointer.Parameters.Add( _
          "@Pointer", SqlDbType.VarBinary, 100)
        prm_Pointer.Direction = ParameterDirection.Output

        Dim prm_Length As SqlParameter = cmd_GetPointer.Parameters.Add( _
          "@Length", SqlDbType.Int)
        prm_Length.Direction = ParameterDirection.Output

        ' Execute the Get Pointer Command (to fill the TextPointer
        ' and Length parameters)
        cmd_GetPointer.ExecuteNonQuery()
        cmd_GetPointer.Dispose()

        ' A NULL column yields no text pointer, so this returns before any local file is created.
        If prm_Pointer.Value Is DBNull.Value Then
            Return ""
        End If

        Dim ReadChunk As String = "READTEXT [" & table & "].[File] @Pointer @Offset @Size HOLDLOCK"

        ' Create the Get Data command
        Dim cmd_ReadData As SqlCommand = New SqlCommand(ReadChunk, gVariables.SqlConn)

        ' Add parameters to the Get Data command
        Dim prm_ReadPointer As SqlParameter = cmd_ReadData.Parameters.Add( _
          "@Pointer", SqlDbType.Binary, 16)

        Dim prm_Offset As SqlParameter = cmd_ReadData.Parameters.Add( _
          "@Offset", SqlDbType.Int)

        Dim prm_Size As SqlParameter = cmd_ReadData.Parameters.Add( _
          "@Size", SqlDbType.Int)

        ' Now we have the pointer, open the FileStream
        Try
            ' FileMode.Create truncates an existing file. Any overwrite prompt has to happen in
            ' the caller before this point.
            fs = New FileStream(localfile, FileMode.Create, FileAccess.Write)
        Catch e As Exception
            MessageBox.Show(e.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            If Not fs Is Nothing Then fs.Close()
            Return ""
        End Try

        Dim offset As Integer = 0
        prm_Offset.Value = offset

        ' Create the byte array that's used to write the data chunk to disk.  
        Dim buffer(ChunkSize - 1) As Byte

        ' Write the data out to the file; the file is closed even when a chunk fails.
        Try
            Do
                ' The pointer comes back as a VarBinary output and is passed in as the Binary(16)
                ' parameter READTEXT expects.
                prm_ReadPointer.Value = prm_Pointer.Value

                ' Get the data
                If offset + ChunkSize < CInt(prm_Length.Value) Then
                    prm_Size.Value = ChunkSize
                Else
                    prm_Size.Value = CInt(prm_Length.Value) - offset
                End If

                ' Each chunk gets its own reader, closed before the next ExecuteReader, because one
                ' connection allows only one open reader at a time.
                Using reader As SqlDataReader = cmd_ReadData.ExecuteReader(CommandBehavior.SequentialAccess)
                    reader.Read()

                    ' Write the chunk to disk
                    reader.GetBytes(fieldIndex, 0, buffer, 0, CInt(prm_Size.Value))

                End Using
                ' Only Size bytes are written, so a short final chunk does not also write bytes left
                ' in the buffer by the previous chunk.
                fs.Write(buffer, 0, CInt(prm_Size.Value))

                offset = offset + CInt(prm_Size.Value)

                prm_Offset.Value = offset
            Loop While offset < CInt(prm_Length.Value)
        Finally
            fs.Close()
        End Try
        Return localfile

    End Function

    ''' <summary>
    ''' ind indexes lvFile.SelectedItems, not Items. The database row is deleted before the list
    ''' item is removed.
    ''' </summary>
    Private Sub RemoveNode(Optional ByVal ind As Integer = 0)

        'deselects SELECTED file in SQLData
        gVariables.fileLVI = Nothing
        With lvFile.SelectedItems

            Dim sql(4) As String
            sql(0) = "DELETE FROM [Files"
            sql(1) = gVariables.strMDB.Replace("]", "]]")
            sql(2) = "] WHERE ID="
            sql(3) = CStr(CInt(.Item(ind).Tag))
            sql(4) = ""

            'create new SqlCommand
            gVariables.SqlComm = New SqlCommand(String.Concat(sql), gVariables.SqlConn)

            'delete file in database
            gVariables.SqlComm.ExecuteNonQuery()
            gVariables.SqlComm.Dispose()

        End With
        lvFile.SelectedItems(ind).Remove()

    End Sub

    ''' <summary>
    ''' Deletes and recreates the folder on every call, so files from an earlier extraction are
    ''' discarded. Errors are swallowed and the path is returned even if the folder could not be
    ''' created. The process current directory moves to the folder when it exists.
    ''' </summary>
    Public Shared Function CreateTempFolder(Optional ByVal FolderName As String = "ZipTemp") As String

        Dim tempdir As String = System.IO.Path.GetTempPath()
        ' GetTempPath ends with a separator, so plain concatenation gives a valid path such as
        ' ...\Temp\ZipTemp.
        Dim strFullPath As String = tempdir + FolderName
        Try
            If IO.Directory.Exists(strFullPath) Then
                IO.Directory.Delete(strFullPath, True)
            End If
            IO.Directory.CreateDirectory(strFullPath)
        Catch exc As Exception
        Finally
            If IO.Directory.Exists(strFullPath) Then
                IO.Directory.SetCurrentDirectory(strFullPath)
            End If
        End Try

        Return strFullPath
    End Function

    Private Sub lvChildParent_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvChildParent.KeyDown

        If e.KeyCode = System.Windows.Forms.Keys.Enter Then
            If CType(sender, ListView).Focused Then

                ' Enter reuses the double-click path and passes Nothing as the event args, so
                ' lvDoubleClick handlers must not rely on e.
                lvChildParent_DoubleClick(sender, Nothing)

            End If
        End If
    End Sub

    Private Sub miNotesCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miNotesCopy.Click
        rtbNotes.Copy()
    End Sub
    Private Sub miNotesSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miNotesSelectAll.Click
        rtbNotes.SelectAll()
    End Sub

    '-----------------------------------------------------
    Private Sub miCodeCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miCodeCopy.Click
        Try
            Dim tc As ICSharpCode.TextEditor.TextAreaClipboardHandler
            tc = New ICSharpCode.TextEditor.TextAreaClipboardHandler(tacCode.ActiveTextAreaControl.TextArea)
            tc.Copy(sender, e)
        Catch ex As ArgumentOutOfRangeException
            MessageBox.Show(ex.Message, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
    Private Sub miCodeSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miCodeSelectAll.Click
        Try
            Dim tc As ICSharpCode.TextEditor.TextAreaClipboardHandler
            tc = New ICSharpCode.TextEditor.TextAreaClipboardHandler(tacCode.ActiveTextAreaControl.TextArea)
            tc.SelectAll(sender, e)
        Catch ex As ArgumentOutOfRangeException
            MessageBox.Show(ex.Message, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Public Function GetTextDocument(ByVal pi As EnvDTE.ProjectItem, ByVal opendocument As Boolean) As EnvDTE.TextDocument
        Dim td As EnvDTE.TextDocument = Nothing

        '--------------------------------------------------------------
        ' the Document property only works on ProjectItems that
        ' represent open documents.
        ' calling the Document property on ProjectItems that don't 
        ' represent an opened document will throw.
        ' Therefore, you need to handle the exceptions by opening the 
        ' document before attempting to get the corresponding 
        ' TextDocument.  
        '--------------------------------------------------------------

        Try
            td = CType(pi.Document.Object("TextDocument"), EnvDTE.TextDocument)
        Catch
            ' View kind that opens the item as code text. Visible is set from opendocument, so
            ' with False the document is opened without being shown.
            Const vsViewKindCode As String = "{7651A701-06E5-11D1-8EBD-00A0C90F26EA}"
            pi.Open(vsViewKindCode).Visible = opendocument
            td = CType(pi.Document.Object("TextDocument"), EnvDTE.TextDocument)
        End Try

        Return td
    End Function

    Private Sub miInsert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miInsert.Click

        ' Code that is empty or only whitespace is never inserted. The same check enables the menu
        ' item in cmCode_Popup.
        Dim source_len As Integer = tacCode.Text.Trim.Length
        If source_len > 0 AndAlso gVariables.applicationObject.ActiveDocument IsNot Nothing Then
            Dim target_doc As EnvDTE.TextDocument
            target_doc = GetTextDocument(gVariables.applicationObject.ActiveDocument.ProjectItem, False)
            If Not target_doc Is Nothing Then
                Dim target_ep As EnvDTE.EditPoint = Nothing
                Try
                    ' Inserts at the active point of the current selection without replacing the
                    ' selected text. If no edit point can be made, nothing is inserted.
                    target_ep = target_doc.CreateEditPoint(CType(target_doc.Selection.ActivePoint, EnvDTE.TextPoint))
                Catch
                    target_ep = Nothing
                End Try
                If Not target_ep Is Nothing Then

                    target_ep.Insert(tacCode.Text.Trim)
                End If
            End If
        End If
    End Sub

    Private Sub cmCode_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmCode.Popup
        With cmCode
            ' MenuItems(0) is miInsert. This depends on the item order set in cmCode.
            .MenuItems(0).Enabled = (tacCode.Text.Trim.Length > 0) AndAlso (gVariables.applicationObject.ActiveDocument IsNot Nothing)
        End With
    End Sub

    '----------------------------------------------

    Private Sub lvFile_ColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs) Handles lvFile.ColumnClick

        Cursor = Cursors.WaitCursor
        With Me.lvFileItemSorter
            ' Set the sort column to the new column.
            .SortColumn = e.Column
        End With
        ' Perform the sort with these new sort options.
        lvFile.Sort()
        ' Save the new last column clicked.
        lvFilePrevSortColumn = e.Column
        Cursor = Cursors.Default

    End Sub

    Private Sub connFindRichTextBox(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles rtbNotes.KeyDown

        If e.Control Then
            If e.KeyCode = System.Windows.Forms.Keys.F Then
                rtbNotes.Focus()

                If Not frmFind Is Nothing Then

                    'REFRESH the find window here
                    frmFind.Close()
                End If

                frmFind = New frmFind(rtbNotes)
                frmFind.Mode = "Notes"
                frmFind.bReadOnly = True
                frmFind.Show()
            End If
        End If
    End Sub

    Private Sub connFindTextEditor(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        If e.Control Then
            If e.KeyCode = System.Windows.Forms.Keys.F Then
                tacCode.Focus()

                If Not frmFind Is Nothing Then

                    'REFRESH the find window here
                    frmFind.Close()
                End If

                ' Any open find window is closed first, so at most one exists and it targets
                ' whichever editor asked last.
                frmFind = New frmFind(tacCode)
                frmFind.Mode = "Code"
                frmFind.bReadOnly = True
                frmFind.Show()
            End If
        End If
    End Sub

End Class
