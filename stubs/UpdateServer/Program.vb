' Stand-in for the update server that UCTOFTP2 downloads from: it serves the files under a folder over HTTP.
' Start: mono UpdateServer.exe <folder> <port>; UCTOFTP2 reaches it through http_proxy=http://127.0.0.1:<port>.
Imports System.IO
Imports System.Net

Module Program
    Sub Main(args As String())
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://*:" & args(1) & "/")
        listener.Start()
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Dim served As String = Path.Combine(args(0), Uri.UnescapeDataString(context.Request.Url.AbsolutePath).TrimStart("/"c))
            If File.Exists(served) Then
                Dim bytes As Byte() = File.ReadAllBytes(served)
                context.Response.ContentLength64 = bytes.Length
                context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            Else
                context.Response.StatusCode = 404
            End If
            context.Response.Close()
        Loop
    End Sub
End Module
