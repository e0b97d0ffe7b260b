''' <summary>
''' Manages connection profiles kept as item elements under /CodeLib/ConnectionProfileList in the
''' shared XML document, and turns the chosen one into a SQL Server connection string. Load builds
''' the icon list and fills the list view. New, Edit, Delete and Default change the XML, either
''' through frmConn or directly, save it to xmlPath and refill the list. Open reads the selected
''' profile, writes connString, records ProfileName and closes the dialog with OK.
''' </summary>
Public Class frmConnMgr
    Private _connString As String

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Holds a value only after btnOpen finds the selected profile, so callers should read it only
    ''' when the dialog returned OK.
    ''' </summary>
    Public ReadOnly Property connString() As String
        Get
            Return _connString
        End Get

    End Property
    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        Dim objFrm As New frmConn
        If objFrm.ShowDialog() = DialogResult.OK Then
            ' Passing the profile name frmConn reports makes the refilled list select that
            ' profile.
            PopulateListview(objFrm.strProfile)
        End If
        objFrm.Dispose()
    End Sub
    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        ' Edit is enabled only while a row is selected (see SelectedIndexChanged), so index 0 is
        ' the first selected row.
        Dim sItem As ListViewItem = ListView1.SelectedItems(0)
        Dim objFrm As New frmConn(sItem.SubItems(0).Text)
        If objFrm.ShowDialog() = DialogResult.OK Then
            PopulateListview(objFrm.strProfile)
        End If
        objFrm.Dispose()
    End Sub
    Friend WithEvents imageList2 As System.Windows.Forms.ImageList
    Private Sub frmConnMgr_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        imageList2 = New ImageList
        imageList2.ColorDepth = ColorDepth.Depth32Bit
        imageList2.ImageSize = New Size(16, 16)
        ' Image index 0 marks the active profile and index 1 all other profiles, as
        ' PopulateListview assigns them.
        imageList2.Images.Add(CodeLibSQLVS.LoadImage("DBconnect"))
        imageList2.Images.Add(CodeLibSQLVS.LoadImage("DBdisconnect"))
        imageList2.Images.Add(CodeLibSQLVS.LoadImage(""))
        imageList2.TransparentColor = Color.Transparent
        ListView1.SmallImageList = imageList2
        PopulateListview()
    End Sub
    Private Sub ListView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged
        If ListView1.SelectedItems Is Nothing OrElse ListView1.SelectedItems.Count = 0 Then
            btnEdit.Enabled = False
            btnDelete.Enabled = False
            btnOpen.Enabled = False
            btnDefault.Enabled = False
        Else
            btnEdit.Enabled = True
            btnDelete.Enabled = True
            btnOpen.Enabled = True
            btnDefault.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds every row from the XML with the columns name, server, user and default flag, and
    ''' skips items whose name is blank; Profile, when not empty, names the row to select.
    ''' </summary>
    Private Sub PopulateListview(Optional ByVal Profile As String = "")

        ListView1.BeginUpdate()
        objNodeList = objNode.SelectNodes("/CodeLib/ConnectionProfileList/item")
        Dim Ctr1 As Integer
        ListView1.Items.Clear()

        For Ctr1 = 0 To objNodeList.Count - 1
            If objNodeList(Ctr1).Attributes("name").InnerText.Trim = "" Then
                Continue For
            End If
            With ListView1.Items.Add(objNodeList(Ctr1).Attributes("name").InnerText)
                .SubItems.Add(objNodeList(Ctr1).Item("ServerName").InnerText)
                .SubItems.Add(objNodeList(Ctr1).Item("UserName").InnerText)

                If Profile <> "" Then
                    If StrComp(objNodeList(Ctr1).Attributes("name").InnerText, Profile) = 0 Then
                        .Selected = True
                    End If
                End If

                ' ProfileName is the profile last opened, so only its row is brown with the
                ' connect icon.
                If StrComp(ProfileName, objNodeList(Ctr1).Attributes("name").InnerText) = 0 Then
                    .ForeColor = Color.Brown
                    .ImageIndex = 0
                Else
                    .ForeColor = Color.Gray
                    .ImageIndex = 1
                End If

                ' Only a "selected" value of exactly "1" shows "Yes"; any other value leaves the
                ' default column blank.
                If objNodeList(Ctr1).Attributes("selected").InnerText <> "1" Then

                    .SubItems.Add("")

                Else
                    .SubItems.Add("Yes")
                End If

            End With
        Next

        ' Called directly so the button states follow the rebuilt selection even if no selection
        ' event fired.
        ListView1_SelectedIndexChanged(Me, Nothing)
        btnOpen.Focus()
        ListView1.EndUpdate()
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        Dim prompt As String = "Are you sure you want to delete " & vbCrLf & ListView1.SelectedItems(0).SubItems(0).Text & " Profile?"
        Dim result As DialogResult = MessageBox.Show(prompt, "Confirm Profile Delete", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
        If result = DialogResult.Yes Then

            ' Every item with this name is removed, so duplicate names go together, and the file
            ' is saved before the row leaves the list.
            objNodeList = objNode.SelectNodes("/CodeLib/ConnectionProfileList/item[@name=" & XPathString(ListView1.SelectedItems(0).SubItems(0).Text) & "]")
            Dim ctr As Integer
            For ctr = 0 To objNodeList.Count - 1

                objNodeList.Item(ctr).ParentNode.RemoveChild(objNodeList(ctr))

            Next
            objDOC.Save(xmlPath)

            ListView1.SelectedItems(0).Remove()
        End If
    End Sub

    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click

        ' Only the first item matching the name is used to build the string.
        objNodeList = objNode.SelectNodes("/CodeLib/ConnectionProfileList/item[@name=" & XPathString(Me.ListView1.SelectedItems(0).SubItems(0).Text) & "]")

        If objNodeList.Count > 0 Then
            _connString = "initial catalog=CodeLib;Connect Timeout=20;"
            _connString = _connString & "data source=" & objNodeList(0).Item("ServerName").InnerText & ";"
            ' VB converts the UseTrusted text to Boolean; a true value gives Windows
            ' authentication and leaves out the user and password.
            If objNodeList(0).Item("UseTrusted").InnerText Then
                _connString &= "integrated security=SSPI;persist security info=False;"
            Else

                _connString &= "user id=" & objNodeList(0).Item("UserName").InnerText & ";"
                ' The stored password is decrypted with GLBunion before it goes into the string.
                _connString &= "password=" & ExecDecrypt(objNodeList(0).Item("Password").InnerText, GLBunion) & ";"
            End If
            ProfileName = objNodeList(0).Attributes("name").InnerText
            ' Setting DialogResult closes the modal form; if no item matches, the form stays open
            ' and connString keeps its old value.
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub btnDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDefault.Click

        objNodeList = objNode.SelectNodes("/CodeLib/ConnectionProfileList/item")
        Dim ctr As Integer
        ' Toggles the chosen profile's flag and sets every other item to "0", so at most one item
        ' is the default; with A="1" and B="0", choosing A gives A="0", and choosing B gives B="1"
        ' and A="0".
        For ctr = 0 To objNodeList.Count - 1
            If StrComp(ListView1.SelectedItems(0).SubItems(0).Text, objNodeList(ctr).Attributes("name").InnerText) = 0 Then
                If StrComp(objNodeList(ctr).Attributes("selected").InnerText, "1") <> 0 Then
                    objNodeList(ctr).Attributes("selected").InnerText = "1"
                Else
                    objNodeList(ctr).Attributes("selected").InnerText = "0"
                End If
            Else
                objNodeList(ctr).Attributes("selected").InnerText = "0"
            End If
        Next
        objDOC.Save(xmlPath)

        ' Refilling with the same name keeps that profile selected after the rebuild.
        PopulateListview(ListView1.SelectedItems(0).SubItems(0).Text)

    End Sub

    Private Sub ListView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.DoubleClick
        ' A double-click runs the same lookup as the Open button.
        btnOpen_Click(Me, Nothing)
    End Sub
End Class
