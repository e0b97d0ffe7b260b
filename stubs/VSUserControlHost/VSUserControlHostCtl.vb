' Stand-in for VSUserControlHost, the COM control through which a Visual Studio tool window
' hosts a .NET UserControl: it loads an assembly, creates a control from it and shows it.
Imports System
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Namespace VSUserControlHostLib

    Public Interface IVSUserControlHostCtl
        Function HostUserControl(ByVal Assembly As String, ByVal [Class] As String) As Object
    End Interface

    <ProgId("VSUserControlHost.VSUserControlHostCtl")>
    Public Class VSUserControlHostCtl
        Inherits UserControl
        Implements IVSUserControlHostCtl

        ' Loads the assembly at the given path (an already loaded one with that location or
        ' full name is reused, so its types stay the same types), creates the named class and
        ' docks it to fill this control.
        Public Function HostUserControl(ByVal Assembly As String, ByVal [Class] As String) As Object Implements IVSUserControlHostCtl.HostUserControl
            Dim path As String = IO.Path.GetFullPath(Assembly)
            Dim name As String = AssemblyName.GetAssemblyName(path).FullName
            Dim asm As Reflection.Assembly = Nothing
            For Each a As Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies()
                If Not a.IsDynamic AndAlso (String.Equals(a.Location, path, StringComparison.OrdinalIgnoreCase) OrElse a.FullName = name) Then
                    asm = a
                    Exit For
                End If
            Next
            If asm Is Nothing Then asm = Reflection.Assembly.LoadFrom(path)
            Dim ctl As Control = CType(Activator.CreateInstance(asm.GetType([Class], True)), Control)
            ctl.Dock = DockStyle.Fill
            Controls.Add(ctl)
            Return ctl
        End Function

    End Class

End Namespace
