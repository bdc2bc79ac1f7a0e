' Stand-in for the product's web control-center service: its web server. Debian's xsp4 (4.2)
' cannot start under Debian's Mono 6.8, whose Mono.Security lacks the Protocol.Tls types that
' xsp4.exe loads, so this hosts the site (this folder) in ASP.NET itself and serves it through an
' HttpListener on 127.0.0.1; Host/Program.vb starts it.
Imports System.IO
Imports System.Net
Imports System.Web
Imports System.Web.Hosting

Namespace WebControlCenterStandIn

    ''' <summary>Lives in the site's ASP.NET domain and hands each request to the ASP.NET runtime.</summary>
    Public Class Host
        Inherits MarshalByRefObject

        Public Sub Run(ByVal port As Integer)
            Dim listener As New HttpListener
            listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
            listener.Start()
            Console.WriteLine("Listening on http://127.0.0.1:" & port & "/")
            Do
                HttpRuntime.ProcessRequest(New Request(listener.GetContext()))
            Loop
        End Sub

        Public Overrides Function InitializeLifetimeService() As Object
            Return Nothing
        End Function
    End Class

    ''' <summary>One HttpListener request as ASP.NET sees it.</summary>
    Friend Class Request
        Inherits SimpleWorkerRequest

        Private ReadOnly ctx As HttpListenerContext
        Private ReadOnly body() As Byte

        Public Sub New(ByVal ctx As HttpListenerContext)
            MyBase.New(ctx.Request.Url.AbsolutePath.TrimStart("/"c), ctx.Request.Url.Query.TrimStart("?"c), TextWriter.Null)
            Me.ctx = ctx
            Using ms As New MemoryStream
                ctx.Request.InputStream.CopyTo(ms)
                body = ms.ToArray
            End Using
        End Sub

        Public Overrides Function GetHttpVerbName() As String
            Return ctx.Request.HttpMethod
        End Function

        Public Overrides Function GetRawUrl() As String
            Return ctx.Request.RawUrl
        End Function

        Public Overrides Function GetRemoteAddress() As String
            Return ctx.Request.RemoteEndPoint.Address.ToString
        End Function

        Public Overrides Function GetLocalPort() As Integer
            Return ctx.Request.LocalEndPoint.Port
        End Function

        Public Overrides Function GetKnownRequestHeader(ByVal index As Integer) As String
            Return ctx.Request.Headers(GetKnownRequestHeaderName(index))
        End Function

        Public Overrides Function GetUnknownRequestHeader(ByVal name As String) As String
            Return ctx.Request.Headers(name)
        End Function

        Public Overrides Function GetUnknownRequestHeaders() As String()()
            Dim ret As New List(Of String())
            For Each name As String In ctx.Request.Headers.AllKeys
                If GetKnownRequestHeaderIndex(name) < 0 Then ret.Add(New String() {name, ctx.Request.Headers(name)})
            Next
            Return ret.ToArray
        End Function

        Public Overrides Function GetPreloadedEntityBody() As Byte()
            Return body
        End Function

        Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
            Return True
        End Function

        Public Overrides Sub SendStatus(ByVal statusCode As Integer, ByVal statusDescription As String)
            ctx.Response.StatusCode = statusCode
            ctx.Response.StatusDescription = statusDescription
        End Sub

        Public Overrides Sub SendKnownResponseHeader(ByVal index As Integer, ByVal value As String)
            Select Case index
                Case HeaderContentLength, HeaderTransferEncoding, HeaderConnection, HeaderKeepAlive, HeaderDate, HeaderServer
                Case HeaderContentType
                    ctx.Response.ContentType = value
                Case Else
                    ctx.Response.AddHeader(GetKnownResponseHeaderName(index), value)
            End Select
        End Sub

        Public Overrides Sub SendUnknownResponseHeader(ByVal name As String, ByVal value As String)
            ctx.Response.AddHeader(name, value)
        End Sub

        Public Overrides Sub SendResponseFromMemory(ByVal data() As Byte, ByVal length As Integer)
            ctx.Response.OutputStream.Write(data, 0, length)
        End Sub

        ''' <summary>
        ''' Here the length argument is not used: everything from offset to the end of the file is
        ''' copied to the response. ASP.NET's HttpWorkerRequest.SendResponseFromFile instead sends
        ''' only length bytes starting at offset.
        ''' </summary>
        Public Overrides Sub SendResponseFromFile(ByVal filename As String, ByVal offset As Long, ByVal length As Long)
            Using fs As New FileStream(filename, FileMode.Open, FileAccess.Read)
                fs.Seek(offset, SeekOrigin.Begin)
                fs.CopyTo(ctx.Response.OutputStream)
            End Using
        End Sub

        Public Overrides Sub EndOfRequest()
            ctx.Response.Close()
        End Sub
    End Class
End Namespace
