' Stand-in for the product's web control-center service: starts its web server (Host.vb in the
' service's assembly) for the site folder above bin/. Usage: WebControlCenterHost.exe PORT [SITE_FOLDER]
Imports System.IO
Imports System.Web.Hosting

Public Module Program
    Public Sub Main(ByVal args() As String)
        Dim site As String = If(args.Length > 1, args(1), Path.GetDirectoryName(Path.GetDirectoryName(GetType(Program).Assembly.Location)))
        Dim host As WebControlCenterStandIn.Host = CType(ApplicationHost.CreateApplicationHost(GetType(WebControlCenterStandIn.Host), "/", Path.GetFullPath(site)), WebControlCenterStandIn.Host)
        host.Run(CInt(args(0)))
    End Sub
End Module
