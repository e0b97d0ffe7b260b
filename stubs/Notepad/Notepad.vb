' Stand-in for Notepad, the Windows text viewer that the add-in falls back to when the system
' opens no program for a file. Run as: notepad.exe FILE. One window, titled with the file's name,
' shows the file's text.
Imports System.Windows.Forms

Module Notepad
    <STAThread>
    Sub Main(ByVal args As String())
        Dim form As New Form With {.Text = IO.Path.GetFileName(args(0)), .Size = New Drawing.Size(600, 400)}
        form.Controls.Add(New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .WordWrap = False,
                                            .Dock = DockStyle.Fill, .Text = IO.File.ReadAllText(args(0))})
        Application.Run(form)
    End Sub
End Module
