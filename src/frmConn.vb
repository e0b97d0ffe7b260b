Imports System.Xml

''' <summary>
''' Edits one connection profile, an item of /CodeLib/ConnectionProfileList in objDOC. OK saves
''' objDOC to xmlPath and leaves the profile's name in strProfile; Cancel changes nothing.
''' </summary>
Public Class frmConn

    Public strProfile As String = ""
    ''' <summary>
    ''' Stays Nothing for a new profile or a name not found; btnOK then builds the item, so an
    ''' unknown name creates a profile instead of failing.
    ''' </summary>
    Private _item As XmlElement

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal profileName As String)
        Me.New()
        _item = CType(objDOC.SelectSingleNode("/CodeLib/ConnectionProfileList/item[@name=" & XPathString(profileName) & "]"), XmlElement)
        If _item Is Nothing Then Exit Sub

        txtName.Text = profileName
        txtServer.Text = _item.Item("ServerName").InnerText
        ' CBool reads the "True" or "False" that btnOK writes with Boolean.ToString.
        chkTrusted.Checked = CBool(_item.Item("UseTrusted").InnerText)
        txtUser.Text = _item.Item("UserName").InnerText
        If _item.Item("Password").InnerText <> "" Then
            txtPassword.Text = ExecDecrypt(_item.Item("Password").InnerText, GLBunion)
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If _item Is Nothing Then
            _item = objDOC.CreateElement("item")
            _item.SetAttribute("selected", "0")
            ' All four children must exist before the assignments below, which look them up with
            ' Item(name).
            For Each name As String In New String() {"ServerName", "UseTrusted", "UserName", "Password"}
                _item.AppendChild(objDOC.CreateElement(name))
            Next
            objDOC.SelectSingleNode("/CodeLib/ConnectionProfileList").AppendChild(_item)
        End If

        _item.SetAttribute("name", txtName.Text.Trim)
        _item.Item("ServerName").InnerText = txtServer.Text.Trim
        _item.Item("UseTrusted").InnerText = chkTrusted.Checked.ToString
        _item.Item("UserName").InnerText = txtUser.Text.Trim
        ' An empty password still encrypts to a padded, non-empty Base64 block, so the
        ' constructor's decrypt branch runs on it next time.
        _item.Item("Password").InnerText = ExecEncrypt(txtPassword.Text, GLBunion)
        objDOC.Save(xmlPath)

        ' Only set on OK; after Cancel the caller still reads "".
        strProfile = txtName.Text.Trim
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
