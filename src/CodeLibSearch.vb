' Shows search results in the lvSearch list view, which is declared with the form's designer code
' together with InitializeComponent. A click on a column header sorts the rows by that column.
' Enter pressed on a selected row raises lvDoubleClick, the same event a double click raises. The
' class is exposed to COM with a dual class interface.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

<ClassInterface(ClassInterfaceType.AutoDual), ProgId("CodeLibSQLVS.CodeLibSearch"), Guid("C0347867-BABC-47f0-B9C4-4F5CDB7AEF66")> _
Public Class CodeLibSearch

    Public Event lvDoubleClick(ByVal sender As Object, ByVal e As EventArgs)

    Private lvSearchItemSorter As ListViewItemComparer
    Private lvSearchPrevSortColumn As Integer

    Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.lvSearchItemSorter = New ListViewItemComparer()
        ' Three comparison modes are supplied, two String modes followed by DateTime.
        With Me.lvSearchItemSorter
            'the first column is text
            .ComparerModes = New ListViewItemComparer.ComparerMode() _
                {ListViewItemComparer.ComparerMode.String, ListViewItemComparer.ComparerMode.String, ListViewItemComparer.ComparerMode.DateTime}
        End With
        ' Once this sorter is assigned, the list view orders its rows through this comparer.
        Me.lvSearch.ListViewItemSorter = Me.lvSearchItemSorter

    End Sub

#Region "lvSearch"
    Private Sub OnLvDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent lvDoubleClick(sender, e)
    End Sub

    Private Sub lvSearch_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvSearch.KeyDown
        'raise a double click if the enter key is pressed while in the listview
        If e.KeyCode = Keys.Enter Then
            ' The Enter key counts only while the list view has focus and at least one row is
            ' selected, so an empty selection raises nothing.
            If CType(sender, ListView).Focused Then
                If CType(sender, ListView).SelectedItems.Count > 0 Then
                    OnLvDoubleClick(sender, Nothing)
                End If
            End If
        End If

    End Sub

    Private Sub lvSearch_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvSearch.ColumnClick
        Me.Cursor = Cursors.WaitCursor
        With Me.lvSearchItemSorter
            .SortColumn = e.Column
        End With
        ' Sort reorders the rows using the SortColumn just set on the comparer. The wait cursor
        ' stays up until it returns.
        Me.lvSearch.Sort()
        Me.lvSearchPrevSortColumn = e.Column
        Me.Cursor = Cursors.Default
    End Sub

#End Region
End Class
