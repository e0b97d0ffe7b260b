' Stands in for the ICSharpCode.TextEditor editor control, with only the members the add-in calls,
' working on a plain text box. This file: the control, its text area, caret, selection and options.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports ICSharpCode.TextEditor.Document

Namespace ICSharpCode.TextEditor

    ''' <summary>The editor: one multi-line text box filling a user control.</summary>
    Public Class TextEditorControl
        Inherits UserControl
        Private ReadOnly area As New TextArea()

        Public Sub New()
            area.Dock = DockStyle.Fill
            Controls.Add(area)
            Document = New DefaultDocument(area)
            ActiveTextAreaControl = New TextAreaControl(area, Document)
            AddHandler area.TextChanged, Sub(s, e) OnTextChanged(e)
            OptionsChanged()
        End Sub
        Public ReadOnly Property Document As DefaultDocument
        Public ReadOnly Property ActiveTextAreaControl As TextAreaControl
        Public ReadOnly Property TextEditorProperties As New TextEditorProperties()
        Public Overrides Property Text As String
            Get
                Return If(area Is Nothing, "", area.Text)
            End Get
            Set(ByVal value As String)
                If area Is Nothing Then Return
                area.Text = value
                ' The caret starts at the top, so a later focus does not select the whole text.
                area.Select(0, 0)
            End Set
        End Property
        ''' <summary>Applies the font of TextEditorProperties to the text box; Mono's text box has no tab stops, so TabIndent is only kept.</summary>
        Public Sub OptionsChanged()
            If TextEditorProperties.Font IsNot Nothing Then area.Font = TextEditorProperties.Font
        End Sub
        ''' <summary>Holds the text box's layout until the matching EndUpdate.</summary>
        Public Sub BeginUpdate()
            area.SuspendLayout()
        End Sub
        Public Sub EndUpdate()
            area.ResumeLayout()
            area.Refresh()
        End Sub
        Public Shadows Function Focus() As Boolean
            Return area.Focus()
        End Function
        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            area.Focus()
        End Sub
        Protected Overrides Sub OnContextMenuChanged(ByVal e As EventArgs)
            MyBase.OnContextMenuChanged(e)
            area.ContextMenu = ContextMenu
        End Sub
    End Class

    ''' <summary>Holds the text area with its caret, selection and document.</summary>
    Public Class TextAreaControl
        Friend Sub New(ByVal area As TextArea, ByVal document As DefaultDocument)
            TextArea = area
            Me.Document = document
            Caret = New Caret(area, document)
            SelectionManager = area.SelectionManager
        End Sub
        Public ReadOnly Property TextArea As TextArea
        Public ReadOnly Property Document As DefaultDocument
        Public ReadOnly Property Caret As Caret
        Public ReadOnly Property SelectionManager As SelectionManager
    End Class

    ''' <summary>The text box itself, so its KeyDown, AllowDrop and focus are the editor's.</summary>
    Public Class TextArea
        Inherits TextBox
        Friend Sub New()
            Multiline = True
            AcceptsReturn = True
            AcceptsTab = True
            WordWrap = False
            ScrollBars = ScrollBars.Both
            HideSelection = False
            MaxLength = 0
            BackColor = SystemColors.Window
            SelectionManager = New SelectionManager(Me)
        End Sub
        Public ReadOnly Property SelectionManager As SelectionManager
        ''' <summary>Replaces length characters at offset, read-only or not, and leaves the caret after the new text.</summary>
        Friend Sub Edit(ByVal offset As Integer, ByVal length As Integer, ByVal text As String)
            Dim wasReadOnly As Boolean = [ReadOnly]
            [ReadOnly] = False
            [Select](offset, length)
            SelectedText = text
            [ReadOnly] = wasReadOnly
        End Sub
    End Class

    ''' <summary>The caret is the end of the text box's selection.</summary>
    Public Class Caret
        Private ReadOnly area As TextArea
        Private ReadOnly document As DefaultDocument
        Friend Sub New(ByVal area As TextArea, ByVal document As DefaultDocument)
            Me.area = area
            Me.document = document
        End Sub
        Public ReadOnly Property Offset As Integer
            Get
                Return area.SelectionStart + area.SelectionLength
            End Get
        End Property
        ''' <summary>Setting it clears the selection and moves the caret there.</summary>
        Public Property Position As TextLocation
            Get
                Return document.OffsetToPosition(Offset)
            End Get
            Set(ByVal value As TextLocation)
                area.Select(document.PositionToOffset(value), 0)
                area.ScrollToCaret()
            End Set
        End Property
    End Class

    Public Class SelectionManager
        Private ReadOnly area As TextArea
        Friend Sub New(ByVal area As TextArea)
            Me.area = area
        End Sub
        Public ReadOnly Property SelectedText As String
            Get
                Return area.SelectedText
            End Get
        End Property
        ''' <summary>Unselects, keeping the caret where it is.</summary>
        Public Sub ClearSelection()
            area.Select(area.SelectionStart + area.SelectionLength, 0)
        End Sub
        ''' <summary>Selects the text of the selection in the text box, the caret at its end.</summary>
        Public Sub SetSelection(ByVal selection As DefaultSelection)
            area.Select(selection.Offset, selection.Length)
            area.ScrollToCaret()
        End Sub
        Public Sub RemoveSelectedText()
            area.Edit(area.SelectionStart, area.SelectionLength, "")
        End Sub
    End Class

    Public Class TextAreaClipboardHandler
        Private ReadOnly area As TextArea
        Public Sub New(ByVal textArea As TextArea)
            area = textArea
        End Sub
        ''' <summary>Puts the selected text on the clipboard; does nothing when nothing is selected.</summary>
        Public Sub Copy(ByVal sender As Object, ByVal e As EventArgs)
            If area.SelectionLength > 0 Then Clipboard.SetDataObject(area.SelectedText, True)
        End Sub
        Public Sub SelectAll(ByVal sender As Object, ByVal e As EventArgs)
            area.SelectAll()
        End Sub
    End Class

    ''' <summary>Editor options. OptionsChanged applies Font and TabIndent; the rest are only kept.</summary>
    Public Class TextEditorProperties
        Public Property AllowCaretBeyondEOL As Boolean
        Public Property AutoInsertCurlyBracket As Boolean = True
        Public Property ConvertTabsToSpaces As Boolean
        Public Property EnableFolding As Boolean = True
        Public Property Font As Font = New Font("Courier New", 10.0F)
        Public Property HideMouseCursor As Boolean
        Public Property IndentStyle As IndentStyle = IndentStyle.Smart
        Public Property ShowEOLMarker As Boolean
        Public Property ShowHorizontalRuler As Boolean
        Public Property ShowInvalidLines As Boolean
        Public Property ShowLineNumbers As Boolean = True
        Public Property ShowMatchingBracket As Boolean = True
        Public Property ShowSpaces As Boolean
        Public Property ShowTabs As Boolean
        Public Property ShowVerticalRuler As Boolean
        Public Property TabIndent As Integer = 4
        Public Property UseAntiAliasedFont As Boolean
        Public Property VerticalRulerRow As Integer = 80
    End Class

End Namespace
