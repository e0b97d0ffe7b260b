Imports EnvDTE

''' <summary>One test a job of JOBS.md, each from the start: the host loads the add-in.</summary>
Public Class JobTests
    Implements IDisposable

    Private ReadOnly library As New Library

    Public Sub Dispose() Implements IDisposable.Dispose
        library.Dispose()
    End Sub

    <Fact>
    Public Sub J01_LoadAddsTheCommandAndItsButton()
        Run(Sub()
                library.Start(Nothing)
                Assert.Contains("CodeLibSQLVS.Connect.CodeLibSQLVS", library.Host.CommandNames)
                Assert.Contains("CodeLibSQLVS", library.Host.ButtonCaptions)
            End Sub)
    End Sub

    <Fact>
    Public Sub J02_QueryStatusEnablesOnlyThisCommand()
        Dim c As New Connect, status As vsCommandStatus, text As Object = Nothing
        c.QueryStatus("CodeLibSQLVS.Connect.CodeLibSQLVS", vsCommandStatusTextWanted.vsCommandStatusTextWantedNone, status, text)
        Assert.Equal(vsCommandStatus.vsCommandStatusEnabled Or vsCommandStatus.vsCommandStatusSupported, status)
        status = 0
        c.QueryStatus("Other.Command", vsCommandStatusTextWanted.vsCommandStatusTextWantedNone, status, text)
        Assert.Equal(vsCommandStatus.vsCommandStatusSupported, status)
    End Sub

    <Fact>
    Public Sub J03_ButtonOpensTheCodeLibraryWindows()
        Run(Sub()
                library.Start()
                Dim captions As String() = library.Host.ToolWindows.Select(Function(w) w.Caption).ToArray()
                Assert.Equal({"Code Library", "Code Library Viewer", "Code Library Search"}, captions)
                Assert.IsType(Of Global.CodeLibSQLVS.CodeLibSQLVS)(library.Host.ToolWindows(0).HostedControl)
                Assert.IsType(Of CodeLibViewer)(library.Host.ToolWindows(1).HostedControl)
                Assert.IsType(Of CodeLibSearch)(library.Host.ToolWindows(2).HostedControl)
                library.Host.ToolWindows(0).Form.Hide()
                Assert.True(library.Host.PressButton("CodeLibSQLVS"))
                Assert.Equal(3, library.Host.ToolWindows.Length)
                Assert.True(library.Host.ToolWindows(0).Visible)
            End Sub)
    End Sub
End Class
