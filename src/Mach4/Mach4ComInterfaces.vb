' Declares two COM interfaces bound through IDispatch, so each call is dispatched by its DispId
' number rather than by method name. Changing a DispId changes which server member runs.
Imports System.Runtime.InteropServices

Namespace Mach4
<ComImport()>
<Guid("D5DC1674-0CB6-47D4-BD22-E6D60631C86D")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface IMach4

    <DispId(3)>
    Function GetScriptDispatch() As <MarshalAs(UnmanagedType.IDispatch)> Object

End Interface

<ComImport()>
<Guid("F1D3EE6C-AB32-4996-B270-F415613F5BA3")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface IMyScriptObject

    <DispId(40)>
    Sub DoOEMButton(ByVal Button As Int16)

    <DispId(136)>
    Sub LoadFile(<MarshalAs(UnmanagedType.BStr)> ByVal FileName As String)

End Interface

End Namespace
