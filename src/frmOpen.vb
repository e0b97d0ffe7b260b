''' <summary>
''' A dialog that lists every CodeTable row with no CodeLink row for the current user, lets the user
''' select one or more, and hands their names back through RetVal once it closes. Load fills the
''' list from the database through SqlConn; OK, or a double-click, copies the selected names and
''' closes the form, while Cancel empties the list. An empty RetVal after the dialog closes
''' therefore means nothing was chosen.
''' </summary>
Public Class frmOpen

    Private _RetVal As New ArrayList

    Public Sub New()
        InitializeComponent()
    End Sub

    Public ReadOnly Property RetVal() As ArrayList
        Get
            Return _RetVal
        End Get
    End Property

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Clearing makes an empty RetVal the caller's sign of a cancel.
        _RetVal.Clear()
        Me.Close()
    End Sub



    Private Sub ListView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.DoubleClick
        ' A double-click goes through the OK handler, so it gets the same checks.
        ButtonOK_Click(Me, Nothing)
    End Sub


    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' The names returned come from every selected row, so the first of them gates the check.
        Dim Selected As ListViewItem = If(ListView1.SelectedItems.Count > 0, ListView1.SelectedItems(0), Nothing)
        If Selected Is Nothing Then
            MessageBox.Show(Me, "Nothing Selected!")
        Else
            Dim s As String = Selected.SubItems(0).Text
            If s = "" Then
                MessageBox.Show(Me, "Nothing Selected!")
            Else
                For i As Integer = 0 To ListView1.SelectedItems.Count - 1
                    ' Text is the first column, so each entry is a TableName.
                    _RetVal.Add(ListView1.SelectedItems(i).Text)
                Next
                Me.Close()
            End If
        End If
    End Sub

    Private Sub frmOpen_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        With ListView1
            .Columns.Add("Name", 108, HorizontalAlignment.Left)
            ListView1.Columns.Add("LastOpenTime", 142, HorizontalAlignment.Left)
            ListView1.Columns.Add("CreateTime", 142, HorizontalAlignment.Left)
            Dim i As System.Windows.Forms.ListViewItem

            ' Rows with a CodeLink entry for this user are excluded. COLLATE database_default lets
            ' the two TableName columns compare even if their collations differ.
            SqlComm = New SqlClient.SqlCommand("SELECT TableName, bCheck, CreateTime, LastOpenTime FROM [CodeTable] WHERE NOT EXISTS(SELECT * FROM CodeLink WHERE TableName=CodeTable.TableName COLLATE database_default AND Username=@Username)", SqlConn)
            SqlComm.Parameters.AddWithValue("@Username", lUsername)
            SqlReader = SqlComm.ExecuteReader(CommandBehavior.Default)
            While SqlReader.Read
                i = .Items.Add(SqlReader.Item("TableName").ToString)
                i.SubItems.Add(SqlReader.Item("LastOpenTime").ToString)
                i.SubItems.Add(SqlReader.Item("CreateTime").ToString)
                ' CType throws if bCheck is DBNull. Checked rows are drawn brown with image 1.
                Dim bCheck As Boolean = CType(SqlReader.Item("bCheck"), Boolean)
                If bCheck Then
                    i.ForeColor = System.Drawing.Color.Brown
                    i.ImageIndex = 1
                Else
                    i.ImageIndex = 0
                End If
            End While
            SqlReader.Close()
            SqlComm.Dispose()

            ' The first row is preselected so OK works at once.
            If .Items.Count > 0 Then
                .Items(0).Selected = True
                btnOK.Enabled = True
            End If
        End With
    End Sub

End Class
