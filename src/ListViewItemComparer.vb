Imports System.Globalization

''' <summary>
''' Sorts ListViewItems by the text of one column, each column compared by its own mode. Setting
''' SortColumn to the column already sorted reverses the order; a new column sorts ascending.
''' </summary>
Public Class ListViewItemComparer
    Implements IComparer

    Public Enum ComparerMode
        [String]
        DateTime
        [Integer]
    End Enum

    ''' <summary>
    ''' Index into SubItems, where 0 is the item's own text; a column past an item's last subitem
    ''' reads as "", so such items sort as empty cells.
    ''' </summary>
    Private _column As Integer
    Public Order As SortOrder
    ''' <summary>
    ''' Modes indexed by column number; a column at or past its length uses _defaultMode, so the
    ''' empty default leaves every column on the constructor's mode.
    ''' </summary>
    Public ComparerModes As ComparerMode() = New ComparerMode() {}
    Private _defaultMode As ComparerMode

    Public Sub New()
        Me.New(0, SortOrder.None, ComparerMode.String)
    End Sub

    Public Sub New(ByVal column As Integer, ByVal order As SortOrder, ByVal mode As ComparerMode)
        _column = column
        Me.Order = order
        _defaultMode = mode
    End Sub

    Public Property SortColumn() As Integer
        Get
            Return _column
        End Get
        Set(ByVal Value As Integer)
            ' Only Ascending flips to Descending; the same column while Descending or None goes
            ' through Else, so repeated choices run Ascending, Descending, Ascending.
            If Value = _column AndAlso Order = SortOrder.Ascending Then
                Order = SortOrder.Descending
            Else
                _column = Value
                Order = SortOrder.Ascending
            End If
        End Set
    End Property

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        ' The parameterless constructor starts here, so every pair ties until SortColumn is first
        ' set.
        If Order = SortOrder.None Then Return 0

        Dim a As String = CellText(CType(x, ListViewItem)), b As String = CellText(CType(y, ListViewItem))
        Dim mode As ComparerMode = _defaultMode
        If _column < ComparerModes.Length Then mode = ComparerModes(_column)

        Dim result As Integer
        Select Case mode
            Case ComparerMode.DateTime
                Dim da, db As Date
                ' A failed TryParse leaves its Date at the default, so da.CompareTo(db) only
                ' counts when both parse.
                result = CompareParsed(Date.TryParse(a, da), Date.TryParse(b, db), da.CompareTo(db), a, b)
            Case ComparerMode.Integer
                Dim na, nb As Decimal
                ' Parsed as Decimal with NumberStyles.Any, so fractions and group separators sort
                ' by value: "9" comes before "10", where String mode puts "10" first.
                result = CompareParsed(Decimal.TryParse(a, NumberStyles.Any, CultureInfo.CurrentCulture, na), _
                                       Decimal.TryParse(b, NumberStyles.Any, CultureInfo.CurrentCulture, nb), na.CompareTo(nb), a, b)
            Case Else
                result = String.Compare(a, b, StringComparison.CurrentCultureIgnoreCase)
        End Select

        ' Negating after CompareParsed also moves unparsed cells to the end in a descending sort.
        If Order = SortOrder.Descending Then result = -result
        Return result
    End Function

    ' A cell that does not parse sorts before one that does; two such cells compare as text.
    Private Shared Function CompareParsed(ByVal okA As Boolean, ByVal okB As Boolean, ByVal parsed As Integer, ByVal a As String, ByVal b As String) As Integer
        If okA AndAlso okB Then Return parsed
        If okA Then Return 1
        ' Example: "n/a" against "5" gives okA False and okB True, so -1, and "n/a" comes first
        ' when ascending.
        If okB Then Return -1
        Return String.Compare(a, b, StringComparison.CurrentCultureIgnoreCase)
    End Function

    Private Function CellText(ByVal item As ListViewItem) As String
        If _column < item.SubItems.Count Then Return item.SubItems(_column).Text
        Return ""
    End Function

End Class
