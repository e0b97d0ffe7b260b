' Gives a find and replace dialog that works on either a RichTextBox or a TextEditorControl,
' whichever was passed to the constructor. The button handlers and F3 check the search text and
' then route to a FindStringIn or ReplaceIn overload chosen by Mode. The RichTextBox overloads
' rely on RichTextBox.Find and its option flags. The TextEditorControl overloads search the
' document text themselves, move the caret and set the selection. Each search resumes from the
' current selection or caret and wraps to the start of the text.
Imports System.Text.RegularExpressions
Imports ICSharpCode.TextEditor.Document

Public Class frmFind

    ''' <summary>
    ''' Only rtbNotes is set here and tacCode stays Nothing, so Mode must be "Notes" for this
    ''' instance. Calling formActivated sets the buttons' enabled state from the still empty search
    ''' box.
    ''' </summary>
    Public Sub New(ByVal r As RichTextBox)
        MyBase.New()

        rtbNotes = r

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        formActivated(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Only tacCode is set here, so Mode must be something other than "Notes" for this instance.
    ''' </summary>
    Public Sub New(ByVal r As ICSharpCode.TextEditor.TextEditorControl)
        MyBase.New()

        tacCode = r

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        formActivated(Nothing, Nothing)
    End Sub

    Private rtbNotes As System.Windows.Forms.RichTextBox
    Private tacCode As ICSharpCode.TextEditor.TextEditorControl
    ''' <summary>
    ''' Compared only with "Notes"; any other value, Nothing included, selects the code editor
    ''' branch in every handler.
    ''' </summary>
    Public Mode As String
    ''' <summary>
    ''' Read in Load, so it must be set before the form is shown to take effect.
    ''' </summary>
    Public bReadOnly As Boolean

    Private Sub frmFind_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Read-only mode hides Panel3 and shrinks the form by its height.
        If bReadOnly Then
            Me.Text = "Find"
            Me.Height = Me.Height - Panel3.Height
            Panel3.Visible = False
        Else
            Me.Text = "Find / Replace"
        End If

        ' The search box is pre-filled with the target's current selection, so the buttons start
        ' enabled when text was selected.
        If Mode = "Notes" Then
            'Notes form is active
            txtFind.Text = rtbNotes.SelectedText

            chkMatchCase.Visible = True
            chkMatchWord.Visible = True
        Else
            'Code form is active
            txtFind.Text = tacCode.ActiveTextAreaControl.SelectionManager.SelectedText

            chkMatchCase.Visible = True
            chkMatchWord.Visible = True
        End If
    End Sub

    Private Sub closeButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub find_click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFind.Click
        If txtFind.Text = "" Then
            MessageBox.Show("You must type in the text you want to find.", "Find?", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            ' All three buttons are disabled while the search runs and are enabled again
            ' afterwards.
            Me.btnReplace.Enabled = False
            Me.btnReplaceAll.Enabled = False
            Me.btnFind.Enabled = False
            If Mode = "Notes" Then
                FindStringIn(rtbNotes, txtFind.Text, chkMatchCase.Checked, chkMatchWord.Checked, "Find")
            Else
                FindStringIn(tacCode, txtFind.Text, chkMatchCase.Checked, chkMatchWord.Checked, "Find")
            End If
            Me.btnFind.Enabled = True
            Me.btnReplace.Enabled = True
            Me.btnReplaceAll.Enabled = True
        End If
    End Sub

    Private Sub replaceButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReplace.Click
        If txtFind.Text = "" Then
            MessageBox.Show("You must type in the text you want to find.", "Find?", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            Me.btnReplace.Enabled = False
            Me.btnReplaceAll.Enabled = False
            Me.btnFind.Enabled = False
            If Mode = "Notes" Then
                FindStringIn(rtbNotes, txtFind.Text, chkMatchCase.Checked, chkMatchWord.Checked, "Replace")
            Else
                FindStringIn(tacCode, txtFind.Text, chkMatchCase.Checked, chkMatchWord.Checked, "Replace")
            End If
            Me.btnFind.Enabled = True
            Me.btnReplace.Enabled = True
            Me.btnReplaceAll.Enabled = True
        End If
    End Sub

    Private Sub replaceAllButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReplaceAll.Click
        If txtFind.Text = "" Then
            MessageBox.Show("You must type in the text you want to find.", "Find?", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            Me.btnReplace.Enabled = False
            Me.btnReplaceAll.Enabled = False
            Me.btnFind.Enabled = False
            If Mode = "Notes" Then
                ReplaceIn(rtbNotes, txtFind.Text, txtReplace.Text, chkMatchCase.Checked, chkMatchWord.Checked)
            Else
                ReplaceIn(tacCode, txtFind.Text, txtReplace.Text, chkMatchCase.Checked, chkMatchWord.Checked)
            End If
            Me.btnFind.Enabled = True
            Me.btnReplace.Enabled = True
            Me.btnReplaceAll.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Runs on activation and on every edit of txtFind, so no button can start a search for empty
    ''' text.
    ''' </summary>
    Private Sub formActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated, txtFind.TextChanged
        If Me.txtFind.Text = "" Then
            Me.btnFind.Enabled = False
            Me.btnReplace.Enabled = False
            Me.btnReplaceAll.Enabled = False
        Else
            Me.btnFind.Enabled = True
            Me.btnReplace.Enabled = True
            Me.btnReplaceAll.Enabled = True
        End If
    End Sub

    'Find or replace string in RichTextBox
    Private Sub FindStringIn(ByVal txt As RichTextBox, ByVal strFind As String, ByVal bMatchCase As Boolean, ByVal bMatchWholeWord As Boolean, ByVal strType As String)
        If strFind Is Nothing Then Exit Sub

        Dim lPos As Integer
        Dim fr As RichTextBoxFinds

        ' The checkboxes map to the find options: both give MatchCase Or WholeWord, case only gives
        ' MatchCase, word only gives WholeWord, and neither gives None.
        If bMatchCase And bMatchWholeWord Then
            fr = RichTextBoxFinds.MatchCase Or RichTextBoxFinds.WholeWord
        ElseIf bMatchCase Then
            fr = RichTextBoxFinds.MatchCase
        ElseIf bMatchWholeWord Then
            fr = RichTextBoxFinds.WholeWord
        Else
            fr = RichTextBoxFinds.None
        End If

        ' Replace searches from the selection start so the match selected by the last Find is the
        ' one replaced. Find starts one character later so it does not find that match again; for
        ' example, with "ab ab" and "ab" selected at 0, Find returns 3.
        If strType = "Replace" Then
            lPos = txt.Find(strFind, rtbNotes.SelectionStart, fr)
        Else
            ' A start past the end of the text makes Find throw. That is treated as no match,
            ' which leads to the wrap-around search from 0.
            Try
                lPos = txt.Find(strFind, rtbNotes.SelectionStart + 1, fr)
            Catch ex As Exception
                lPos = -1
            End Try
        End If

        ' With "ab ab" and the selection at 3, the search from 4 finds nothing, and the retry from
        ' 0 returns 0.
        If lPos = -1 Then
            lPos = txt.Find(strFind, 0, fr)
            If lPos = -1 Then
                MessageBox.Show("The specified text was not found.", "Find", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If

        If lPos <> -1 Then
            txt.Select(lPos, strFind.Length)
            If strType = "Replace" Then
                ' Assigning SelectedText overwrites the match that was just selected.
                txt.SelectedText = txtReplace.Text
            End If
        End If
    End Sub

    'Find or replace string in TextEditorControl
    Private Sub FindStringIn(ByRef txt As ICSharpCode.TextEditor.TextEditorControl, ByVal strFind As String, ByVal bMatchCase As Boolean, ByVal bMatchWholeWord As Boolean, ByVal strType As String)
        Dim index As Integer
        Dim cMatch As System.Text.RegularExpressions.Match
        ' Matches a single ASCII letter or digit. It is applied to the character just before and
        ' just after a match to decide the whole-word test.
        Dim wordRegex As New System.Text.RegularExpressions.Regex("[A-Za-z0-9]", RegexOptions.Compiled)

        If strFind Is Nothing Then Exit Sub

        ' Replace starts at the selection, as in the notes, so the match a Find selected is the one
        ' replaced; the caret is the selection's end.
        If strType = "Replace" Then
            ' For example, if "cat" is selected at offsets 7 to 10, the caret moves from 10 back
            ' to 7.
            txt.ActiveTextAreaControl.Caret.Position = txt.Document.OffsetToPosition(txt.ActiveTextAreaControl.Caret.Offset - txt.ActiveTextAreaControl.SelectionManager.SelectedText.Length)
        End If

        Do
            If bMatchCase Then
                ' Case-insensitive search upper-cases both the text and the pattern before
                ' IndexOf.
                index = txt.Document.TextContent.IndexOf(strFind, tacCode.ActiveTextAreaControl.Caret.Offset)
            Else
                index = txt.Document.TextContent.ToUpper().IndexOf(strFind.ToUpper(), tacCode.ActiveTextAreaControl.Caret.Offset)
            End If

            If index = -1 Then
                'Not found after the caret, search again from the start
                If bMatchCase Then
                    index = txt.Document.TextContent.IndexOf(strFind, 0)
                Else
                    index = txt.Document.TextContent.ToUpper().IndexOf(strFind.ToUpper(), 0)
                End If

                ' Clamping turns a miss (-1) into 0, so the offsets stay valid for
                ' OffsetToPosition, and the not-found message still relies on index.
                Dim iFirstPos As Integer = Math.Min(txt.Document.TextLength, Math.Max(0, index))
                Dim iOffset As Integer = Math.Min(txt.Document.TextLength, iFirstPos + strFind.Length)
                txt.ActiveTextAreaControl.Document.OffsetToPosition(iOffset)
                ' The caret is moved to the match end before the whole-word check, so the check on
                ' the following character reads at the caret offset.
                txt.ActiveTextAreaControl.Caret.Position = txt.Document.OffsetToPosition(iOffset)

                If bMatchWholeWord Then
                    If iFirstPos > 0 Then
                        cMatch = wordRegex.Match(txt.Document.TextContent.Substring(iFirstPos - 1, 1))
                        If cMatch.Success Then
                            index = -1
                        End If
                    End If

                    ' The following character is checked only when the match does not end the
                    ' text. A failure here counts as no match.
                    If index <> -1 AndAlso iOffset < txt.Document.TextLength Then
                        Try
                            cMatch = wordRegex.Match(txt.Document.TextContent.Substring(tacCode.ActiveTextAreaControl.Caret.Offset, 1))
                            If cMatch.Success Then
                                index = -1
                            End If
                        Catch ex As Exception
                            index = -1
                        End Try
                    End If
                End If

                ' In the wrapped search, a rejected whole-word match ends the search with the
                ' message instead of looping.
                If index = -1 Then
                    MessageBox.Show("The specified text was not found.", "Find", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    txt.ActiveTextAreaControl.TextArea.SelectionManager.ClearSelection()
                    txt.ActiveTextAreaControl.TextArea.SelectionManager.SetSelection(New DefaultSelection(txt.Document, txt.Document.OffsetToPosition(iFirstPos), txt.Document.OffsetToPosition(iOffset)))
                    txt.Refresh()

                    If strType = "Replace" Then
                        ' The match is removed and the replacement is inserted at its start
                        ' offset.
                        txt.ActiveTextAreaControl.SelectionManager.RemoveSelectedText()

                        txt.Document.Insert(iFirstPos, txtReplace.Text)
                        txt.ActiveTextAreaControl.Document.OffsetToPosition(iFirstPos + txtReplace.Text.Length)
                    End If
                End If
                Exit Do
            End If

            ' Trace with "cat concat", "cat", whole word and the caret at 3: IndexOf returns 7,
            ' and the character at 6 is "n", so the match is rejected and the caret moves to 10.
            ' The next pass finds nothing after 10, wraps and accepts offset 0.
            Dim startIndex As Integer = Math.Min(txt.Document.TextLength, Math.Max(0, index))
            Dim endIndex As Integer = Math.Min(txt.Document.TextLength, startIndex + strFind.Length)
            txt.ActiveTextAreaControl.Document.OffsetToPosition(endIndex)
            txt.ActiveTextAreaControl.Caret.Position = txt.Document.OffsetToPosition(endIndex)

            If bMatchWholeWord Then
                If startIndex > 0 Then
                    cMatch = wordRegex.Match(txt.Document.TextContent.Substring(startIndex - 1, 1))
                    If cMatch.Success Then
                        index = -1
                    End If
                End If

                If index <> -1 AndAlso endIndex < txt.Document.TextLength Then
                    cMatch = wordRegex.Match(txt.Document.TextContent.Substring(tacCode.ActiveTextAreaControl.Caret.Offset, 1))
                    If cMatch.Success Then
                        index = -1
                    End If
                End If
            End If

            ' On rejection the loop repeats from the caret, which now sits after the rejected
            ' match, so each pass moves forward.
            If index <> -1 Then
                txt.ActiveTextAreaControl.TextArea.SelectionManager.ClearSelection()
                txt.ActiveTextAreaControl.TextArea.SelectionManager.SetSelection(New DefaultSelection(txt.Document, txt.Document.OffsetToPosition(startIndex), txt.Document.OffsetToPosition(endIndex)))
                txt.Refresh()

                If strType = "Replace" Then
                    ' BeginUpdate and EndUpdate group the removal and insertion so the control
                    ' repaints once.
                    txt.BeginUpdate()
                    txt.ActiveTextAreaControl.SelectionManager.RemoveSelectedText()

                    txt.Document.Insert(startIndex, txtReplace.Text)
                    txt.ActiveTextAreaControl.Document.OffsetToPosition(startIndex + txtReplace.Text.Length)
                    txt.EndUpdate()
                End If
                Exit Do
            End If

            'Not a whole word, go on searching after it
        Loop
    End Sub

    'Replace string using RichTextBox control
    Private Sub ReplaceIn(ByRef txt As System.Windows.Forms.RichTextBox, ByVal strFind As String, ByVal strReplace As String, ByVal bMatchCase As Boolean, ByVal bMatchWholeWord As Boolean)
        Dim lLastPos As Integer

        If strFind Is Nothing Then Exit Sub

        Dim fr As RichTextBoxFinds
        Dim lPos As Integer

        If bMatchCase And bMatchWholeWord Then
            fr = RichTextBoxFinds.MatchCase Or RichTextBoxFinds.WholeWord
        ElseIf bMatchCase Then
            fr = RichTextBoxFinds.MatchCase
        ElseIf bMatchWholeWord Then
            fr = RichTextBoxFinds.WholeWord
        Else
            fr = RichTextBoxFinds.None
        End If

        ' The search starts at offset 0 of rtbNotes. Each replacement leaves the selection after
        ' the inserted text, and the next Find starts there.
        rtbNotes.SelectionStart = 0

        Do
            ' A missing match ends the loop with lLastPos unchanged.
            lPos = txt.Find(strFind, rtbNotes.SelectionStart, fr)

            If lPos <= -1 Then
                Exit Do
            End If

            ' lLastPos starts at 0. A match found before the previous one sets it to -1, which
            ' ends the loop.
            If lPos >= lLastPos Then
                lLastPos = lPos
                txt.Select(lPos, strFind.Length)
                txt.SelectedText = strReplace
            Else
                lLastPos = -1
            End If
        Loop While lLastPos > -1
    End Sub

    'Replace string using TextEditorControl
    Private Sub ReplaceIn(ByRef txt As ICSharpCode.TextEditor.TextEditorControl, ByVal strFind As String, ByVal strReplace As String, ByVal bMatchCase As Boolean, ByVal bMatchWholeWord As Boolean)
        ' Replaces every occurrence, honouring Match case and, with Whole word, the word characters
        ' Find uses, and reloads the whole text. strFind must not be empty; the Replace All handler
        ' checks txtFind first.
        Dim pattern As String = Regex.Escape(strFind)
        If bMatchWholeWord Then pattern = "(?<![A-Za-z0-9])" & pattern & "(?![A-Za-z0-9])"
        ' The evaluator returns strReplace unchanged, so "$" sequences in the replacement are not
        ' treated as group substitutions.
        txt.Text = Regex.Replace(txt.Text, pattern, Function(m As Match) strReplace, If(bMatchCase, RegexOptions.None, RegexOptions.IgnoreCase))
    End Sub

    'F3 finds the next match
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        ' Only key-down messages are handled, 0x100 (WM_KEYDOWN) and 0x104 (WM_SYSKEYDOWN), so F3
        ' fires once per press and not again on key-up.
        If msg.Msg = &H100 OrElse msg.Msg = &H104 Then
            Select Case keyData
                Case Keys.F3
                    ' Going through find_click keeps the empty-text message and the button
                    ' disabling. Returning True stops further handling of the key.
                    find_click(Me, Nothing)
                    Return True
            End Select
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

End Class
