' Stand-in for the list servers (maps.example, files.example) and the tool site (toolsite.example),
' which can't be reached here. It answers the proxy-style requests that WebClient sends when
' http_proxy points at it, with the file FOLDER/<host>/<path> byte for byte, or 404 where there is none.
' Usage: mono StubServer.exe FOLDER PORT
Imports System.IO
Imports System.Net
Imports System.Threading

Public Module StubServer

    Sub Main(ByVal args() As String)
        Start(args(0), CInt(args(1)))
        Thread.Sleep(Timeout.Infinite)
    End Sub

    ''' <summary>Serves FOLDER on PORT from a background thread until the listener is stopped.</summary>
    Public Function Start(ByVal folder As String, ByVal port As Integer) As HttpListener
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://*:" & port & "/")
        listener.Start()
        Dim worker As New Thread(Sub() Serve(listener, folder))
        worker.IsBackground = True
        worker.Start()
        Return listener
    End Function

    Private Sub Serve(ByVal listener As HttpListener, ByVal folder As String)
        While listener.IsListening
            Dim context As HttpListenerContext
            Try
                context = listener.GetContext()
            Catch ex As Exception
                Exit While
            End Try
            Dim filePath As String = Path.Combine(folder, context.Request.Url.Host,
                                                  Uri.UnescapeDataString(context.Request.Url.AbsolutePath).TrimStart("/"c))
            If File.Exists(filePath) Then
                Dim body() As Byte = File.ReadAllBytes(filePath)
                context.Response.ContentLength64 = body.Length
                context.Response.OutputStream.Write(body, 0, body.Length)
            Else
                context.Response.StatusCode = 404
            End If
            context.Response.Close()
        End While
    End Sub

End Module
