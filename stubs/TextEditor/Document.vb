' Stands in for the ICSharpCode.TextEditor editor control, with only the members the add-in calls,
' working on a plain text box. This file: the document, positions and selections.
Imports System

Namespace ICSharpCode.TextEditor.Document

    ''' <summary>How new lines are indented. Only kept; the text box does no indenting.</summary>
    Public Enum IndentStyle
        None = 0
        Auto = 1
        Smart = 2
    End Enum

    ''' <summary>A zero-based line and column in the document text.</summary>
    Public Structure TextLocation
        Public Sub New(ByVal line As Integer, ByVal column As Integer)
            Me.Line = line
            Me.Column = column
        End Sub
        Public Property Line As Integer
        Public Property Column As Integer
    End Structure

    ''' <summary>
    ''' The text of the editor, which is the text box's own Text. Offsets index that string, line
    ''' breaks included (CR LF counts as two), the same as the text box's SelectionStart.
    ''' A line ends at LF, at CR LF or at a lone CR.
    ''' </summary>
    Public Class DefaultDocument
        Private ReadOnly area As TextArea
        Friend Sub New(ByVal area As TextArea)
            Me.area = area
        End Sub
        ''' <summary>Stops the user editing the text box; Insert and the selection manager still work.</summary>
        Public Property [ReadOnly] As Boolean
            Get
                Return area.ReadOnly
            End Get
            Set(ByVal value As Boolean)
                area.ReadOnly = value
            End Set
        End Property
        Public Property TextContent As String
            Get
                Return area.Text
            End Get
            Set(ByVal value As String)
                area.Text = value
            End Set
        End Property
        Public ReadOnly Property TextLength As Integer
            Get
                Return TextContent.Length
            End Get
        End Property
        Private Shared Function IsLineEnd(ByVal text As String, ByVal i As Integer) As Boolean
            Return text(i) = ControlChars.Lf OrElse (text(i) = ControlChars.Cr AndAlso (i + 1 = text.Length OrElse text(i + 1) <> ControlChars.Lf))
        End Function
        Public Function OffsetToPosition(ByVal offset As Integer) As TextLocation
            Dim text As String = TextContent
            offset = Math.Max(0, Math.Min(offset, text.Length))
            Dim line As Integer = 0, lineStart As Integer = 0
            For i As Integer = 0 To offset - 1
                If IsLineEnd(text, i) Then line += 1 : lineStart = i + 1
            Next
            Return New TextLocation(line, offset - lineStart)
        End Function
        Public Function PositionToOffset(ByVal position As TextLocation) As Integer
            Dim text As String = TextContent
            Dim i As Integer = 0, line As Integer = 0
            While line < position.Line AndAlso i < text.Length
                If IsLineEnd(text, i) Then line += 1
                i += 1
            End While
            Return Math.Min(text.Length, i + Math.Max(0, position.Column))
        End Function
        ''' <summary>Inserts text at offset and leaves the caret just after it.</summary>
        Public Sub Insert(ByVal offset As Integer, ByVal text As String)
            area.Edit(offset, 0, text)
        End Sub
    End Class

    ''' <summary>The text between two positions, as offsets taken when it is made.</summary>
    Public Class DefaultSelection
        Public Sub New(ByVal document As DefaultDocument, ByVal startPosition As TextLocation, ByVal endPosition As TextLocation)
            Me.StartPosition = startPosition
            Me.EndPosition = endPosition
            Dim a As Integer = document.PositionToOffset(startPosition), b As Integer = document.PositionToOffset(endPosition)
            Offset = Math.Min(a, b)
            Length = Math.Abs(b - a)
        End Sub
        Public ReadOnly Property StartPosition As TextLocation
        Public ReadOnly Property EndPosition As TextLocation
        Public ReadOnly Property Offset As Integer
        Public ReadOnly Property Length As Integer
    End Class

End Namespace
