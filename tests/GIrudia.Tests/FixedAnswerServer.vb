Imports System.Net

''' <summary>
''' A local HTTP server on a free port that answers every request with the same content, for the
''' answers the local map services don't give; GetCapabilities requests get Capabilities when given.
''' </summary>
Public Class FixedAnswerServer
    Implements IDisposable

    Private ReadOnly Listener As New HttpListener
    Public ReadOnly Url As String

    Public Sub New(ContentType As String, Body As String, Optional Capabilities As String = Nothing)
        ' Binding a TcpListener to port 0 lets the OS choose a free port. Its number becomes the
        ' URL, and the probe is stopped so HttpListener can take the port.
        Dim Probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        Probe.Start()
        Url = "http://127.0.0.1:" & CType(Probe.LocalEndpoint, IPEndPoint).Port & "/"
        Probe.Stop()
        Listener.Prefixes.Add(Url)
        Listener.Start()
        ' A background thread, so a server that is never disposed does not keep the test process
        ' alive.
        Dim Serving As New Threading.Thread(Sub()
                                                 Try
                                                     Do
                                                         Dim Context = Listener.GetContext()
                                                         ' Only when Capabilities was given does a query
                                                         ' containing "getcapabilities", in any case, get it.
                                                         ' Every other request gets Body.
                                                         Dim Asked = Capabilities IsNot Nothing AndAlso Context.Request.Url.Query.ToLower.Contains("getcapabilities")
                                                         Dim Bytes = Text.Encoding.UTF8.GetBytes(If(Asked, Capabilities, Body))
                                                         Context.Response.ContentType = If(Asked, "text/xml", ContentType)
                                                         Context.Response.OutputStream.Write(Bytes, 0, Bytes.Length)
                                                         Context.Response.Close()
                                                     Loop
                                                 Catch ex As Exception
                                                     ' The listener was closed.
                                                 End Try
                                             End Sub) With {.IsBackground = True}
        Serving.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closing the listener makes the waiting GetContext throw, which ends the serving loop.
        Listener.Close()
    End Sub
End Class
