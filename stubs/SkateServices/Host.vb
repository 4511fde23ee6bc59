' Stand-in for the IIS host of the SkateServices web service: a small console host that creates the
' ASP.NET runtime over the site folder (ApplicationHost) and hands each request HttpListener takes on
' 127.0.0.1 to HttpRuntime.ProcessRequest. Usage: SkateServicesStub.exe [port] [data folder]; without
' arguments both come from the settings (App.config).
Imports System.Configuration
Imports System.Net
Imports System.Threading
Imports System.Web
Imports System.Web.Hosting

Module basHost

    Sub Main(ByVal pArgs() As String)
        Dim lintPort As Integer = CInt(ConfigurationManager.AppSettings("Port"))
        Dim lstrData As String = ConfigurationManager.AppSettings("DataFolder")
        Dim lstrStubDir As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Path.Combine("..", "..")))

        If pArgs.Length > 0 Then lintPort = CInt(pArgs(0))
        If pArgs.Length > 1 Then lstrData = pArgs(1)
        lstrData = Path.GetFullPath(Path.Combine(lstrStubDir, lstrData))

        Dim lobjHost As AspNetHost = CType(ApplicationHost.CreateApplicationHost(GetType(AspNetHost), "/", Path.Combine(lstrStubDir, "site")), AspNetHost)
        lobjHost.Init(lstrData)

        Dim lobjListener As New HttpListener
        lobjListener.Prefixes.Add("http://127.0.0.1:" & lintPort & "/")
        lobjListener.Start()
        Console.WriteLine("SkateServices stand-in listening on http://127.0.0.1:" & lintPort & "/skateservices/skateservices.asmx, data in " & lstrData)

        Do
            Dim lobjContext As HttpListenerContext = lobjListener.GetContext()
            ThreadPool.QueueUserWorkItem(Sub() Serve(lobjHost, lobjContext))
        Loop
    End Sub

    Private Sub Serve(ByVal pHost As AspNetHost, ByVal pContext As HttpListenerContext)
        Try
            Dim lobjReq As HttpListenerRequest = pContext.Request
            Dim lobjBody As New MemoryStream
            lobjReq.InputStream.CopyTo(lobjBody)
            Dim lobjHeaders As New List(Of String)
            For Each lstrName As String In lobjReq.Headers.AllKeys
                lobjHeaders.Add(lstrName)
                lobjHeaders.Add(lobjReq.Headers(lstrName))
            Next
            Dim lobjResult As ResponseData = pHost.Process(lobjReq.HttpMethod, lobjReq.Url.AbsolutePath.TrimStart("/"c), lobjReq.Url.Query.TrimStart("?"c), lobjHeaders.ToArray(), lobjBody.ToArray(), lobjReq.Url.Port)

            pContext.Response.StatusCode = lobjResult.Status
            For i As Integer = 0 To lobjResult.Headers.Length - 2 Step 2
                Select Case lobjResult.Headers(i).ToLowerInvariant()
                    Case "content-length", "transfer-encoding", "connection", "keep-alive", "server", "date"
                    Case "content-type"
                        pContext.Response.ContentType = lobjResult.Headers(i + 1)
                    Case Else
                        pContext.Response.AddHeader(lobjResult.Headers(i), lobjResult.Headers(i + 1))
                End Select
            Next
            pContext.Response.ContentLength64 = lobjResult.Body.Length
            pContext.Response.OutputStream.Write(lobjResult.Body, 0, lobjResult.Body.Length)
        Catch ex As Exception
            Console.Error.WriteLine(ex.ToString())
            Try
                pContext.Response.StatusCode = 500
            Catch
            End Try
        Finally
            pContext.Response.Close()
        End Try
    End Sub

End Module

''' <summary>
''' What the ASP.NET side sends back for one request: status, header name/value pairs and body.
''' </summary>
<Serializable()> Public Class ResponseData
    Public Status As Integer = 200
    Public Headers() As String
    Public Body() As Byte
End Class

''' <summary>
''' Lives in the ASP.NET application domain and runs each request there.
''' </summary>
Public Class AspNetHost
    Inherits MarshalByRefObject

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

    Public Sub Init(ByVal pDataFolder As String)
        SkateStore.DataFolder = pDataFolder
        SkateStore.Log = New SkateLib.Logger(pDataFolder, 1024, "skateservices.log")
    End Sub

    Public Function Process(ByVal pVerb As String, ByVal pPage As String, ByVal pQuery As String, ByVal pHeaders() As String, ByVal pBody() As Byte, ByVal pPort As Integer) As ResponseData
        Dim lobjWR As New ListenerWorkerRequest(pVerb, pPage, pQuery, pHeaders, pBody, pPort)
        HttpRuntime.ProcessRequest(lobjWR)
        lobjWR.Done.WaitOne()
        Return lobjWR.Result
    End Function

End Class

''' <summary>
''' A SimpleWorkerRequest that also passes the verb, headers and POST body in, and collects status,
''' headers and body bytes out.
''' </summary>
Public Class ListenerWorkerRequest
    Inherits SimpleWorkerRequest

    Private mstrVerb As String
    Private mstrPage As String
    Private mobjHeaders As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private mbytBody() As Byte
    Private mintPort As Integer
    Private mobjOut As New MemoryStream
    Private mobjOutHeaders As New List(Of String)
    Public Result As New ResponseData
    Public Done As New ManualResetEvent(False)

    Public Sub New(ByVal pVerb As String, ByVal pPage As String, ByVal pQuery As String, ByVal pHeaders() As String, ByVal pBody() As Byte, ByVal pPort As Integer)
        MyBase.New(pPage, pQuery, TextWriter.Null)
        mstrVerb = pVerb
        mstrPage = pPage
        mbytBody = pBody
        mintPort = pPort
        For i As Integer = 0 To pHeaders.Length - 2 Step 2
            mobjHeaders(pHeaders(i)) = pHeaders(i + 1)
        Next
    End Sub

    Public Overrides Function GetHttpVerbName() As String
        Return mstrVerb
    End Function
    Public Overrides Function GetUriPath() As String
        Return "/" & mstrPage
    End Function
    Public Overrides Function GetFilePath() As String
        Return "/" & mstrPage
    End Function
    Public Overrides Function GetPathInfo() As String
        Return ""
    End Function
    Public Overrides Function GetFilePathTranslated() As String
        Return Path.Combine(HttpRuntime.AppDomainAppPath, mstrPage)
    End Function
    Public Overrides Function GetLocalPort() As Integer
        Return mintPort
    End Function
    Public Overrides Function GetLocalAddress() As String
        Return "127.0.0.1"
    End Function
    Public Overrides Function GetServerName() As String
        Return "127.0.0.1"
    End Function
    Public Overrides Function GetKnownRequestHeader(ByVal index As Integer) As String
        Dim lstrValue As String = Nothing
        mobjHeaders.TryGetValue(GetKnownRequestHeaderName(index), lstrValue)
        Return lstrValue
    End Function
    Public Overrides Function GetUnknownRequestHeader(ByVal name As String) As String
        Dim lstrValue As String = Nothing
        mobjHeaders.TryGetValue(name, lstrValue)
        Return lstrValue
    End Function
    Public Overrides Function GetUnknownRequestHeaders() As String()()
        Dim lobjList As New List(Of String())
        For Each lobjPair As KeyValuePair(Of String, String) In mobjHeaders
            If GetKnownRequestHeaderIndex(lobjPair.Key) < 0 Then lobjList.Add(New String() {lobjPair.Key, lobjPair.Value})
        Next
        Return lobjList.ToArray()
    End Function
    Public Overrides Function GetPreloadedEntityBody() As Byte()
        Return mbytBody
    End Function
    Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
        Return True
    End Function
    Public Overrides Function GetTotalEntityBodyLength() As Integer
        Return mbytBody.Length
    End Function
    Public Overrides Function ReadEntityBody(ByVal buffer() As Byte, ByVal size As Integer) As Integer
        Return 0
    End Function

    Public Overrides Sub SendStatus(ByVal statusCode As Integer, ByVal statusDescription As String)
        Result.Status = statusCode
    End Sub
    Public Overrides Sub SendKnownResponseHeader(ByVal index As Integer, ByVal value As String)
        mobjOutHeaders.Add(GetKnownResponseHeaderName(index))
        mobjOutHeaders.Add(value)
    End Sub
    Public Overrides Sub SendUnknownResponseHeader(ByVal name As String, ByVal value As String)
        mobjOutHeaders.Add(name)
        mobjOutHeaders.Add(value)
    End Sub
    Public Overrides Sub SendResponseFromMemory(ByVal data() As Byte, ByVal length As Integer)
        mobjOut.Write(data, 0, length)
    End Sub
    Public Overrides Sub EndOfRequest()
        Result.Headers = mobjOutHeaders.ToArray()
        Result.Body = mobjOut.ToArray()
        Done.Set()
    End Sub

End Class
