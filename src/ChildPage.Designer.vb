Partial Class ChildPage
    Inherits System.Windows.Forms.TabPage

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.Container

    Friend WithEvents lvRoot As System.Windows.Forms.ListView
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lvRoot = New System.Windows.Forms.ListView
        Me.SuspendLayout()
        '
        'lvRoot
        '
        Me.lvRoot.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvRoot.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvRoot.FullRowSelect = True
        Me.lvRoot.GridLines = True
        Me.lvRoot.Location = New System.Drawing.Point(0, 26)
        Me.lvRoot.MultiSelect = False
        Me.lvRoot.Name = "lvRoot"
        Me.lvRoot.Size = New System.Drawing.Size(848, 369)
        Me.lvRoot.HideSelection = False
        Me.lvRoot.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lvRoot.TabIndex = 1
        Me.lvRoot.Tag = "lvRoot"
        Me.lvRoot.View = System.Windows.Forms.View.Details
        Me.lvRoot.Columns.Add("Node", 330, HorizontalAlignment.Left)
        Me.lvRoot.Columns.Add("Class", 90, HorizontalAlignment.Left)
        Me.lvRoot.Columns.Add("Date Added", 140, HorizontalAlignment.Left)

        Me.lvRootItemSorter = New ListViewItemComparer(0, SortOrder.None, ListViewItemComparer.ComparerMode.String)
        With Me.lvRootItemSorter
            Dim modes(2) As ListViewItemComparer.ComparerMode
            modes(0) = ListViewItemComparer.ComparerMode.String
            modes(1) = ListViewItemComparer.ComparerMode.String
            modes(2) = ListViewItemComparer.ComparerMode.DateTime
            .ComparerModes = modes
        End With

        Me.lvRoot.ListViewItemSorter = Me.lvRootItemSorter

        Me.Controls.Add(Me.lvRoot)
        '
        'ChildPage
        '
        Me.Size = New System.Drawing.Size(292, 266)

        Me.ResumeLayout(False)

    End Sub

End Class
