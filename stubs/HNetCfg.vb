' Stand-in for the Windows firewall's COM classes "HNetCfg.FwMgr" and
' "HNetCfg.FwAuthorizedApplication", which are not on these machines. Only the members that
' MainForm.WriteRuleFirewall uses; Add reports the application on standard output and keeps it.
Imports System.Runtime.InteropServices

Namespace HNetCfg

<ProgId("HNetCfg.FwMgr")>
Public Class FwMgr
    Public ReadOnly Property LocalPolicy As New FwPolicy
End Class

Public Class FwPolicy
    Public ReadOnly Property CurrentProfile As New FwProfile
End Class

Public Class FwProfile
    Public ReadOnly Property AuthorizedApplications As New FwAuthorizedApplications
End Class

Public Class FwAuthorizedApplications
    Inherits List(Of FwAuthorizedApplication)

    Public Shadows Sub Add(application As FwAuthorizedApplication)
        Console.WriteLine("AuthorizedApplication " & application.Name & " " & application.ProcessImageFileName)
        MyBase.Add(application)
    End Sub
End Class

<ProgId("HNetCfg.FwAuthorizedApplication")>
Public Class FwAuthorizedApplication
    Public Property ProcessImageFileName As String
    Public Property Name As String
    Public Property Scope As Integer
    Public Property IpVersion As Integer
    Public Property Enabled As Boolean
End Class

End Namespace
