' Stand-in for Mach3's COM document "Mach4.Document", which lives in Mach3.exe, a host program that
' is not on these machines. Its buttons and file loads are only reported on standard output.
' GetObject stands in for the run-time's GetObject(, class), which has no running-object table here.
Imports System.Runtime.InteropServices

Namespace Mach4

<ProgId("Mach4.Document")>
Public Class Document
    Implements IMach4

    Private ReadOnly scriptObject As New ScriptObject

    Public Function GetScriptDispatch() As Object Implements IMach4.GetScriptDispatch
        Return scriptObject
    End Function
End Class

Public Class ScriptObject
    Implements IMyScriptObject

    Public Sub DoOEMButton(Button As Short) Implements IMyScriptObject.DoOEMButton
        Console.WriteLine("DoOEMButton " & Button)
    End Sub

    Public Sub LoadFile(FileName As String) Implements IMyScriptObject.LoadFile
        Console.WriteLine("LoadFile " & FileName)
    End Sub
End Class

Public Module RunningObjects
    Private ReadOnly running As New Dictionary(Of String, Object)

    ''' <summary>Returns the running instance of the class, creating it on the first call.</summary>
    Public Function GetObject(Optional PathName As String = Nothing, Optional [Class] As String = Nothing) As Object
        SyncLock running
            If Not running.ContainsKey([Class]) Then running([Class]) = CreateObject([Class])
            Return running([Class])
        End SyncLock
    End Function
End Module

End Namespace
