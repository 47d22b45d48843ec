'替身服务器：代替无法取得的更新服务器 (http://updates.example:8000)。
'程序经 http_proxy=http://127.0.0.1:8000 把请求发到这里，请求行里是原来的完整地址。
'用法：mono TopServer.exe <网站目录> [端口，默认 8000]
'GET 返回网站目录下同一路径的文件，例如 /TopUpdate/Update.txt 及其列出的文件。
Imports System.IO
Imports System.Net

Module TopServer

    Sub Main(ByVal args() As String)
        Dim root As String = Path.GetFullPath(args(0))
        Dim port As String = If(args.Length > 1, args(1), "8000")
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://*:" & port & "/")
        listener.Start()
        Console.WriteLine("TopServer: " & root & " 端口 " & port)
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Dim urlPath As String = Uri.UnescapeDataString(context.Request.Url.AbsolutePath)
            Dim body() As Byte = New Byte() {}
            Try
                Dim fileName As String = Path.Combine(root, urlPath.TrimStart("/"c))
                If File.Exists(fileName) Then
                    body = File.ReadAllBytes(fileName)
                Else
                    context.Response.StatusCode = 404
                End If
            Catch ex As Exception
                context.Response.StatusCode = 500
                Console.WriteLine(ex.ToString)
            End Try
            Console.WriteLine(context.Request.HttpMethod & " " & urlPath & " " & context.Response.StatusCode)
            context.Response.OutputStream.Write(body, 0, body.Length)
            context.Response.Close()
        Loop
    End Sub

End Module
