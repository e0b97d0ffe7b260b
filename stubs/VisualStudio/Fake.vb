' Stand-in for the COM objects Visual Studio hands an add-in (DTE, commands, command bars,
' windows, documents): a DispatchProxy that implements the real interface and passes each
' call, by member name, to one handler per object kind.
Imports System.Reflection

Public Class Fake
    Inherits DispatchProxy

    ''' <summary>The host-side thing this object stands for (a window, a toolbar button, ...).</summary>
    Friend Target As Object
    Friend Handler As Func(Of Object, String, Object(), Object)

    Protected Overrides Function Invoke(ByVal method As MethodInfo, ByVal args As Object()) As Object
        Return Handler(Target, method.Name, args)
    End Function

    Friend Shared Function Make(Of T)(ByVal target As Object, ByVal handler As Func(Of Object, String, Object(), Object)) As T
        Dim proxy As T = DispatchProxy.Create(Of T, Fake)()
        Dim f As Fake = CType(CObj(proxy), Fake)
        f.Target = target
        f.Handler = handler
        Return proxy
    End Function

    ''' <summary>The answer for every member the add-in does not call.</summary>
    Friend Shared Function Missing(ByVal member As String) As Object
        Throw New NotImplementedException(member)
    End Function
End Class
