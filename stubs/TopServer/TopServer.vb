'替身服务器：代替无法取得的更新服务器 (http://updates.example:8000) 和 GetMoni.aspx 的服务器 (http://203.0.113.10:8000)。
'程序经 http_proxy=http://127.0.0.1:8000 把请求发到这里，请求行里是原来的完整地址。
'用法：mono TopServer.exe <网站目录> [端口，默认 8000]
'GET 返回网站目录下同一路径的文件，例如 /TopUpdate/Update.txt 及其列出的文件、/Xml/Moni<UID>Recommend.xml。
'POST /GetMoni.aspx 从数据文件 Recommend.xml 查询推荐的用户，结果写到网站目录的 Xml 文件夹。
Imports System.Collections.Specialized
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Web

''' <summary>
''' Serves one request at a time in a single loop: each request's unescaped path selects either the
''' GetMoni handler or a file under the site root, and any exception turns the reply into status 500
''' with an empty body. GetMoni replies with "1" or "0", while its actual output is the XML file it
''' writes.
''' </summary>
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
                If urlPath = "/GetMoni.aspx" Then
                    body = Encoding.UTF8.GetBytes(GetMoni(root, context.Request))
                ElseIf File.Exists(fileName) Then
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

    '与 TaoBaoTop 加密 UName 时相同的 AES-128 密钥和向量 (CBC, PKCS7)
    Private Const AesKey As String = "Tb8nV3fN4dG7zU4i"
    Private Const AesIV As String = "c8Nf3Hs6Vy0Jd5Ua"

    'Action=Recommend：UID 推荐的、时间在 StaTime 到 EndTime 之间的用户，从新到旧，跳过 PageNum 行取 20 行，
    '写成 Xml/Moni<UID>Recommend.xml。RecordKey 不是 UID & 昵称的 MD5 时拒绝，什么也不写。
    Private Function GetMoni(ByVal root As String, ByVal request As HttpListenerRequest) As String
        Dim form As NameValueCollection
        Using reader As New StreamReader(request.InputStream, Encoding.UTF8)
            form = HttpUtility.ParseQueryString(reader.ReadToEnd())
        End Using
        Dim uid As String = form("UID")
        Dim nick As String
        Using myAes As Aes = Aes.Create()
            Dim cipher() As Byte = Convert.FromBase64String(form("UName"))
            Dim decryptor As ICryptoTransform = myAes.CreateDecryptor(Encoding.UTF8.GetBytes(AesKey), Encoding.UTF8.GetBytes(AesIV))
            nick = Encoding.UTF8.GetString(decryptor.TransformFinalBlock(cipher, 0, cipher.Length))
        End Using
        Dim hash() As Byte = MD5.Create().ComputeHash(Encoding.UTF8.GetBytes(uid & nick))
        If form("Action") <> "Recommend" OrElse form("RecordKey") <> BitConverter.ToString(hash).Replace("-", "").ToLower() Then Return "0"

        Dim data As New DataSet()
        data.ReadXml(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Recommend.xml"))
        Dim rows = From r In data.Tables(0).Rows.Cast(Of DataRow)()
                   Where r("推荐人ID") = uid AndAlso CDate(r("时间")) >= CDate(form("StaTime")) AndAlso CDate(r("时间")) <= CDate(form("EndTime"))
                   Order By CDate(r("时间")) Descending
        Dim page As DataTable = data.Tables(0).Clone()
        For Each r In rows.Skip(CInt(form("PageNum"))).Take(20)
            page.ImportRow(r)
        Next
        page.Columns.Remove("推荐人ID")
        Dim result As New DataSet(data.DataSetName)
        result.Tables.Add(page)
        result.WriteXml(Path.Combine(Directory.CreateDirectory(Path.Combine(root, "Xml")).FullName, "Moni" & uid & "Recommend.xml"))
        Return "1"
    End Function

End Module
