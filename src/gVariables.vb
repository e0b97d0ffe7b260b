Imports System.Data.SqlClient
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml

''' <summary>
''' State shared by the add-in, its tool windows and its dialogs.
''' </summary>
Public Module gVariables

    Public applicationObject As EnvDTE._DTE
    Public addInInstance As EnvDTE.AddIn
    Public ContentsWindow, ViewerWindow, SearchWindow As EnvDTE.Window
    Public ContentsCaption As String = "Code Library"
    Public ViewerCaption As String = "Code Library Viewer"
    Public SearchCaption As String = "Code Library Search"
    Public Caption As String
    Public _CodeLibSQLVS As CodeLibSQLVS

    ' Section name for GetSetting/SaveSetting.
    Public AppName As String = "CodeLibSQLVS"

    Public SqlConn As SqlConnection
    Public SqlComm As SqlCommand
    Public SqlReader As SqlDataReader
    Public strProvider As String
    Public lUsername As String = ""
    Public ProfileName As String = ""

    ' Connection profiles, kept beside the add-in.
    Public objDOC As New XmlDocument
    Public objNode As XmlNode
    Public objNodeList As XmlNodeList
    Public xmlPath As String = Path.Combine(Path.GetDirectoryName([Reflection].Assembly.GetExecutingAssembly.Location), "CodeLib.xml")

    Public collTabPages As Collection
    Public curTabPage As ChildPage
    Public strMDB As String = ""
    Public fileLVI As ListViewItem
    Public isProcessing As Boolean

    ' Key of the cipher for profile and node passwords.
    Public GLBunion As String = "CodeLibSQLVS.GLBunion"

    ' The same text and key always give the same Base64 text, so stored passwords can be
    ' compared in encrypted form.
    Public Function ExecEncrypt(ByVal text As String, ByVal key As String) As String
        Using tdes As TripleDES = CreateCipher(key)
            Dim data As Byte() = Encoding.UTF8.GetBytes(text)
            Return Convert.ToBase64String(tdes.CreateEncryptor.TransformFinalBlock(data, 0, data.Length))
        End Using
    End Function

    Public Function ExecDecrypt(ByVal text As String, ByVal key As String) As String
        Using tdes As TripleDES = CreateCipher(key)
            Dim data As Byte() = Convert.FromBase64String(text)
            Return Encoding.UTF8.GetString(tdes.CreateDecryptor.TransformFinalBlock(data, 0, data.Length))
        End Using
    End Function

    ' A profile name as an XPath string literal; concat() carries any apostrophe, so a name such as
    ' Bob's still selects its item.
    Public Function XPathString(ByVal text As String) As String
        Return "concat('" & text.Replace("'", "', ""'"", '") & "', '')"
    End Function

    Private Function CreateCipher(ByVal key As String) As TripleDES
        Dim hash As Byte() = New MD5CryptoServiceProvider().ComputeHash(Encoding.UTF8.GetBytes(key))
        Dim tdes As TripleDES = TripleDES.Create()
        tdes.Key = hash
        tdes.IV = New Byte(7) {}
        Return tdes
    End Function

End Module
