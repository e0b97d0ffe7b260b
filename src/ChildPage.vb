''' <summary>
''' Shows a list of tree entries inside the main form and lets the user jump to one of them. Each
''' list item's Tag is a key into curNodeKeys, which maps it to a TreeNode, and pressing Enter on a
''' selected item selects that node in the main form's tree. Resizing stretches the first column,
''' and clicking a header re-sorts the list.
''' </summary>
Public Class ChildPage

    Private _curNodeKeys As New Collection
    Public arrNodePass As New ArrayList
    Private _frmMain As CodeLibSQLVS
    ''' <summary>
    ''' Width seen at the last resize, so the first column is only recomputed when the width really
    ''' changes.
    ''' </summary>
    Dim lvRootWidth As Integer
    Public lvRootItemSorter As ListViewItemComparer

    Public Sub New(ByRef sender As CodeLibSQLVS)
        MyBase.New()
        _frmMain = sender
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub lvRoot_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvRoot.Resize
        Dim snd_tag As String = CType(CType(sender, ListView).Tag, String)
        Dim nodeWidth As Integer

        Select Case snd_tag
            Case "lvRoot"
                If lvRootWidth <> Me.lvRoot.Width Then
                    If Me.lvRoot.Columns.Count = 3 Then
                        lvRootWidth = Me.lvRoot.Width
                        ' Example: an 800-pixel list gives 549, while a 500-pixel list gives 249,
                        ' which is raised to the 330 minimum.
                        nodeWidth = lvRootWidth - 251
                        If nodeWidth < 330 Then nodeWidth = 330
                        Me.lvRoot.Columns.Item(0).Width = nodeWidth
                    End If
                End If
            Case Else
        End Select
    End Sub

    Private Sub lvRoot_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Without a selection, SelectedItems(0) below would throw.
        If CType(sender, ListView).SelectedItems.Count = 0 Then Exit Sub
        _frmMain.tvCodeItems.SelectedNode = CType(_curNodeKeys.Item(CType(CType(sender, ListView).SelectedItems(0).Tag, String)), TreeNode)
    End Sub

    Private Sub lvRoot_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvRoot.KeyDown
        If e.KeyCode = Keys.Enter Then
            If Me.lvRoot.Focused = True Then
                lvRoot_ItemActivate(sender, Nothing)
            End If
        End If
    End Sub

    Public Property curNodeKeys() As Collection
        Get
            Return _curNodeKeys
        End Get
        Set(ByVal Value As Collection)
            _curNodeKeys = Value
        End Set
    End Property

    Private Sub lvRoot_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvRoot.ColumnClick
        Me.Cursor = Cursors.WaitCursor
        ' lvRootItemSorter is not created in this class, so it must be assigned before a header is
        ' clicked.
        lvRootItemSorter.SortColumn = e.Column
        lvRoot.Sort()
        Me.Cursor = Cursors.Default
    End Sub
End Class
