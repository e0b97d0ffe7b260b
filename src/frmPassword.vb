''' <summary>
''' Asks for a password. The caller sets the caption and lblDesc and reads txtPass after OK.
''' </summary>
Public Class frmPassword

    Public Enum Mode
        CheckPass
    End Enum

    Public Sub New(ByVal m As Mode)
        InitializeComponent()
    End Sub

End Class
