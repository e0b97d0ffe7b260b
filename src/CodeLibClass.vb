' Integrates the Code Library with the Visual Studio environment as an add-in. On connection it
' stores the environment and add-in objects in the shared gVariables module and registers one
' named command with a button on the Standard toolbar. Exec answers that command by opening a tool
' window that hosts the CodeLibSQLVS user control. OnBeginShutdown and OnDisconnection close the
' tool windows and clear their gVariables references. A ContentsWindow of Nothing in gVariables is
' what tells Exec it must build the window again.
Imports EnvDTE
Imports Extensibility
Imports Microsoft.Office.Core
Imports System.Runtime.InteropServices
Imports System.Resources
Imports System.Reflection
Imports System.Drawing.Graphics
Imports System.Drawing.Bitmap
Imports System.Windows.Forms
Imports Microsoft.VisualBasic

''' <summary>
''' The ProgId is the prefix of the full command name "CodeLibSQLVS.Connect.CodeLibSQLVS" that Exec,
''' QueryStatus and OnDisconnection compare as a literal string, so the ProgId and BUTTON_CAPTION
''' must change together with those literals.
''' </summary>
<GuidAttribute("B141710E-269A-4fde-944E-A3FEC50CD8B2"), ProgIdAttribute("CodeLibSQLVS.Connect")> _
Public Class Connect : Implements Extensibility.IDTExtensibility2
    Implements IDTCommandTarget

    Const TOOLBAR_ID As String = "Standard"
    ''' <summary>
    ''' Used three ways: as the command's short name, as its button text and as the button Tag that
    ''' OnConnection searches for.
    ''' </summary>
    Const BUTTON_CAPTION As String = "CodeLibSQLVS"
    Const BUTTON_DESCRIPTION As String = "Executes the command for Code Library"


    Public Sub OnConnection(ByVal application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection

        'DON'T override this subroutine unless required.

        'Fill globals with variables passed by the Addin Wizard.
        gVariables.applicationObject = CType(application, EnvDTE._DTE)
        gVariables.addInInstance = CType(addInInst, AddIn)

        Select Case connectMode
            ' Only these two modes add the toolbar button; in any other mode the globals are
            ' filled but no command or button is added.
            Case Extensibility.ext_ConnectMode.ext_cm_Startup, Extensibility.ext_ConnectMode.ext_cm_AfterStartup
                'Create a toolbar button if necessary and set it up to execute this
                'add-in after it's clicked.
                Dim commandObj As Commands
                Dim cmdBars As _CommandBars
                ' An empty array (upper bound -1) passed as the context list of AddNamedCommand.
                Dim args(-1) As Object

                commandObj = gVariables.applicationObject.Commands()
                cmdBars = gVariables.applicationObject.CommandBars()

                Try
                    ' Get the toolbar
                    Dim toolBar As CommandBar
                    ' Item throws if there is no toolbar with this name; the Catch below then ends
                    ' the setup with no button.
                    toolBar = cmdBars.Item(TOOLBAR_ID)
                    Dim button As CommandBarButton
                    ' Taken before anything is added, so the new control is placed after the
                    ' existing controls, at the end of the toolbar.
                    Dim btnIndex As Integer = toolBar.Controls.Count

                    'add the button to the toolbar if necessary:
                    button = CType(toolBar.FindControl(, , BUTTON_CAPTION), CommandBarButton)
                    If button Is Nothing Then
                        ' The environment forms the full name as ProgId plus "." plus this name.
                        ' True asks for an Office-style button and 0 is its picture index. The
                        ' status flags make the command supported and enabled from the start.
                        Dim addedCommand As EnvDTE.Command = commandObj.AddNamedCommand(gVariables.addInInstance, BUTTON_CAPTION, BUTTON_CAPTION, BUTTON_DESCRIPTION, True, 0, args, vsCommandStatus.vsCommandStatusSupported Or vsCommandStatus.vsCommandStatusEnabled)

                        Dim alphaBmp As Bitmap
                        Dim grf As Graphics
                        ' The icon is built on a 16 x 16 canvas filled with the system control
                        ' colour, so any part the resource image leaves uncovered blends with the
                        ' toolbar.
                        alphaBmp = New Bitmap(16, 16)
                        grf = FromImage(alphaBmp)
                        grf.Clear(System.Drawing.SystemColors.Control)
                        ' This Bitmap constructor loads an embedded resource whose name is
                        ' prefixed with the namespace of the given type.
                        Using res As New System.Drawing.Bitmap(Me.GetType(), "CodeLibSQL.bmp")
                            grf.DrawImage(res, 0, 0)
                        End Using
                        grf.Dispose()

                        button = CType(addedCommand.AddControl(toolBar, btnIndex), CommandBarButton)
                        button.Style = MsoButtonStyle.msoButtonIcon

                        ' Converts the managed bitmap to the COM picture type that the Office
                        ' button accepts. The bitmap must still be alive here, so it is disposed
                        ' only after this line.
                        button.Picture = ImageConverter.GetIPictureDispFromPicture(alphaBmp)

                        button.Tag = BUTTON_CAPTION

                        alphaBmp.Dispose()
                    End If
                Catch ex As Exception

                End Try
        End Select

    End Sub

    Public Sub OnDisconnection(ByVal disconnectMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection

        'DON'T override this subroutine unless required.
        Select Case disconnectMode
            ' The command and the hosted control are torn down only when the host closes or the
            ' user unloads the add-in.
            Case Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Extensibility.ext_DisconnectMode.ext_dm_UserClosed
                'close ALL the windows:
                If Not gVariables.ViewerWindow Is Nothing Then
                    gVariables.ViewerWindow.Close(vsSaveChanges.vsSaveChangesYes)
                End If
                If Not gVariables.SearchWindow Is Nothing Then
                    gVariables.SearchWindow.Close(vsSaveChanges.vsSaveChangesYes)
                End If
                If Not gVariables.ContentsWindow Is Nothing Then
                    gVariables.ContentsWindow.Close(vsSaveChanges.vsSaveChangesYes)
                End If
                Try
                    ' This control must be removed (removes on the commandbar also)
                    Dim cb As Command = gVariables.applicationObject.Commands.Item("CodeLibSQLVS.Connect.CodeLibSQLVS", 1)
                    If Not (cb Is Nothing) Then
                        Try
                            cb.Delete()
                        Catch ex As Exception

                        End Try
                        cb = Nothing
                    End If

                    If Not (gVariables._CodeLibSQLVS Is Nothing) Then
                        Try
                            ' Disposed before the reference is dropped, so the hosted control
                            ' releases its resources while the add-in is unloading.
                            gVariables._CodeLibSQLVS.Dispose()
                        Catch ex As Exception

                        End Try
                        gVariables._CodeLibSQLVS = Nothing

                    End If
                Catch ex As Exception

                Finally
                    ' Runs whether or not the deletions succeeded, so the released COM and control
                    ' objects can be reclaimed.
                    GC.Collect()


                End Try

        End Select

        ' These references are cleared for every disconnect mode, so the next Exec builds the
        ' contents window again.
        gVariables.ViewerWindow = Nothing
        gVariables.SearchWindow = Nothing
        gVariables.ContentsWindow = Nothing
    End Sub

    Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate

    End Sub

    Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown
        'test for if the viewer window is open. If open then close it also
        If Not (gVariables.ViewerWindow Is Nothing) Then
            ' At host shutdown this runs before OnDisconnection. Setting the references to Nothing
            ' below makes the checks in OnDisconnection skip the windows that are already closed.
            gVariables.ViewerWindow.Close(vsSaveChanges.vsSaveChangesYes)
        End If
        If Not (gVariables.SearchWindow Is Nothing) Then
            gVariables.SearchWindow.Close(vsSaveChanges.vsSaveChangesYes)
        End If
        If Not (gVariables.ContentsWindow Is Nothing) Then
            gVariables.ContentsWindow.Close(vsSaveChanges.vsSaveChangesYes)
        End If

        gVariables.ViewerWindow = Nothing
        gVariables.SearchWindow = Nothing
        gVariables.ContentsWindow = Nothing
    End Sub

    Public Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete

    End Sub


    Public Sub Exec(ByVal commandName As String, ByVal executeOption As EnvDTE.vsCommandExecOption, ByRef varIn As Object, ByRef varOut As Object, ByRef handled As Boolean) Implements EnvDTE.IDTCommandTarget.Exec
        ' Stays False unless the command is ours and the window ends up shown.
        handled = False
        ' Other execute options, such as prompting or showing help, are ignored.
        If (executeOption = vsCommandExecOption.vsCommandExecOptionDoDefault) Then
            Select Case commandName
                Case "CodeLibSQLVS.Connect.CodeLibSQLVS"
                    Const HOST_ID As String = "VSUserControlHost.VSUserControlHostCtl"
                    ' A ContentsWindow of Nothing means no window exists yet; otherwise the window
                    ' is only made visible again.
                    If gVariables.ContentsWindow Is Nothing Then
                        Dim objCtl As Object = Nothing
                        Dim hostCtl As VSUserControlHostLib.IVSUserControlHostCtl

                        Dim alreadyTried As Boolean = False

                        ' The loop repeats only after a first NotImplementedException; success
                        ' leaves it through Exit While and any other exception leaves the Sub.
                        While True
                            Try
                                Try
                                    gVariables.ContentsWindow = _
                                                gVariables.applicationObject.Windows.CreateToolWindow( _
                                                gVariables.addInInstance, HOST_ID, gVariables.ContentsCaption, _
                                                "{57A93D3E-E9D3-4f42-92D1-66EAFB522D5C}", objCtl)
                                Catch ex As Exception
                                    'the host control may not be registered yet: register it and try again
                                    Dim regProcess As New System.Diagnostics.Process
                                    regProcess.StartInfo.FileName = "regsvr32"
                                    ' Runs regsvr32 silently on the host DLL in the same folder as
                                    ' this assembly. The path is quoted so that folders with
                                    ' spaces work.
                                    regProcess.StartInfo.Arguments = "/s """ & IO.Path.Combine(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location), "VSUserControlHost.dll") & """"
                                    regProcess.StartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Hidden
                                    regProcess.Start()
                                    ' Waits for the registration to finish before the second
                                    ' CreateToolWindow call. If that call fails too, its exception
                                    ' goes to the outer handlers.
                                    regProcess.WaitForExit()
                                    regProcess.Dispose()
                                    gVariables.ContentsWindow = _
                                                gVariables.applicationObject.Windows.CreateToolWindow( _
                                                gVariables.addInInstance, HOST_ID, gVariables.ContentsCaption, _
                                                "{57A93D3E-E9D3-4f42-92D1-66EAFB522D5C}", objCtl)
                                End Try

                                gVariables.ContentsWindow.Visible = True
                                hostCtl = CType(objCtl, VSUserControlHostLib.IVSUserControlHostCtl)
                                ' The host control loads the type CodeLibSQLVS.CodeLibSQLVS from
                                ' this assembly's file and returns the new instance, which
                                ' replaces the host object in objCtl.
                                objCtl = hostCtl.HostUserControl(System.Reflection.Assembly.GetExecutingAssembly.Location, "CodeLibSQLVS.CodeLibSQLVS")


                                gVariables._CodeLibSQLVS = CType(objCtl, CodeLibSQLVS)
                                gVariables.ContentsWindow.Visible = True
                                ' Called only after the control is stored in gVariables and its
                                ' window is visible.
                                gVariables._CodeLibSQLVS.OnLoad()
                                Exit While
                            Catch e As System.NotImplementedException
                                ' On the first NotImplementedException alreadyTried becomes True
                                ' and the loop tries again. On the second one the message is shown
                                ' and the Sub returns with handled False.
                                If alreadyTried Then
                                    MessageBox.Show(e.ToString)
                                    handled = False
                                    Exit Sub
                                Else
                                    alreadyTried = True
                                End If
                            Catch e As Exception
                                MessageBox.Show(e.ToString)
                                ' The half-made window is closed and forgotten, so the next Exec
                                ' builds it again.
                                If Not gVariables.ContentsWindow Is Nothing Then gVariables.ContentsWindow.Close(vsSaveChanges.vsSaveChangesNo)
                                gVariables.ContentsWindow = Nothing
                                handled = False
                                Exit Sub
                            End Try
                        End While
                    Else
                        gVariables.ContentsWindow.Visible = True
                    End If

                    ' Reached only after a successful creation or when an existing window was
                    ' shown again.
                    handled = True
                Case Else
            End Select
        End If

    End Sub

    Public Sub QueryStatus(ByVal commandName As String, ByVal neededText As EnvDTE.vsCommandStatusTextWanted, ByRef status As EnvDTE.vsCommandStatus, ByRef commandText As Object) Implements EnvDTE.IDTCommandTarget.QueryStatus
        ' Status is set only when no text is requested; for other requests status and commandText
        ' are left as they came in.
        Select Case neededText
            Case vsCommandStatusTextWanted.vsCommandStatusTextWantedNone
                If commandName = "CodeLibSQLVS.Connect.CodeLibSQLVS" Then
                    status = vsCommandStatus.vsCommandStatusEnabled
                End If
                ' This applies to every command name. Other commands keep their incoming status
                ' with Supported added, while ours becomes Enabled plus Supported.
                status = status Or vsCommandStatus.vsCommandStatusSupported
        End Select
    End Sub

    Public Shared Sub dock2IDE(ByVal win As Window, ByVal app As EnvDTE._DTE)
        Dim lw As LinkedWindows
        Dim mainW As Window


        mainW = app.MainWindow
        lw = mainW.LinkedWindows()
        If Not lw Is Nothing Then
            ' Auto-hidden windows are left out of the main window's linked group; other windows
            ' are added to it and so dock into the main frame.
            If Not win.AutoHides Then
                lw.Add(win)
            End If
        End If
    End Sub
End Class

''' <summary>
''' Inherits AxHost only to reach its protected shared picture conversions and expose them as public
''' shared functions.
''' </summary>
Public Class ImageConverter
    Inherits AxHost

    Friend Sub New()
        ' AxHost requires a class ID string in its constructor. The constructor is Friend, so code
        ' outside this assembly uses only the shared functions.
        MyBase.New("63109182-966B-4e3c-A8B2-8BC4A88D221C")
    End Sub

    Public Shared Function GetIPictureDispFromPicture( _
            ByVal image As Drawing.Image) As stdole.IPictureDisp
        ' The cast to stdole.IPictureDisp is what the CommandBarButton.Picture property takes.
        Return CType(AxHost.GetIPictureDispFromPicture(image), stdole.IPictureDisp)
    End Function

    Public Shared Function GetPictureFromIPicture( _
            ByVal picture As stdole.IPictureDisp) As Drawing.Image
        Return AxHost.GetPictureFromIPicture(picture)
    End Function

End Class
