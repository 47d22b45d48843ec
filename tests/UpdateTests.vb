'Update.exe 作为进程运行：自己的文件夹、自己的注册表 (MONO_REGISTRY_PATH)，经 http_proxy 连到测试的替身服务器。
<Collection("Server")>
Public Class UpdateTests
    ''' <summary>
    ''' Pipe-separated fields as these tests use them: version 1.05, base URL of the downloads, file
    ''' count 2, and names separated by a backslash. Through the proxy, the URL maps to the
    ''' TopUpdate folder of the test site.
    ''' </summary>
    Private Const Newer As String = "1.05|http://updates.example:8000/TopUpdate|2|Update.bat\a.txt|1/*测试*/"
    Private ReadOnly server As TestServer
    ''' <summary>
    ''' xUnit builds a new instance per test, so each test starts with an empty app folder and
    ''' registry, with no downloaded files and no recorded version.
    ''' </summary>
    Private ReadOnly app As String = TestServer.NewFolder()
    Private ReadOnly registry As String = TestServer.NewFolder()
    ''' <summary>
    ''' The file in which Mono's registry, rooted at MONO_REGISTRY_PATH, keeps the LocalMachine
    ''' software\taobaotop values, including VER.
    ''' </summary>
    Private ReadOnly verFile As String = Path.Combine(registry, "LocalMachine", "software", "taobaotop", "values.xml")

    Public Sub New(ByVal server As TestServer)
        Me.server = server
        For Each name In Directory.GetFiles(TestServer.Bin, "*.*")
            If Path.GetFileName(name).StartsWith("Update.exe") OrElse Path.GetFileName(name).StartsWith("System.") Then
                File.Copy(name, Path.Combine(app, Path.GetFileName(name)))
            End If
        Next
    End Sub

    '网站上放 Update.txt 和 files（相对网站目录的路径），每个文件的内容各不相同。
    Private Sub Publish(ByVal updateTxt As String, ParamArray files() As String)
        File.WriteAllText(Path.Combine(Directory.CreateDirectory(Path.Combine(server.Site, "TopUpdate")).FullName, "Update.txt"), updateTxt)
        For Each name In files
            ' Name plus a new GUID makes every file's content unique to this run, so an equal
            ' download proves it came from that exact path.
            File.WriteAllText(Path.Combine(server.Site, name), name & " " & Guid.NewGuid.ToString)
        Next
    End Sub

    '运行 Update.exe，依次点击 buttons；返回它的 trace（消息框和文本框的文字），以及它是否自己结束了。
    Private Function RunUpdate(ByVal ver As String, ByVal proxy As String, ParamArray buttons() As String) As (Output As String, Exited As Boolean)
        ' Nothing leaves the registry empty, so Update.exe sees no recorded version.
        If ver IsNot Nothing Then
            Directory.CreateDirectory(Path.GetDirectoryName(verFile))
            File.WriteAllText(verFile, "<values><value name=""VER"" type=""string"">" & ver & "</value></values>")
        End If
        ' --trace writes each call to MessageBox.Show and TextBoxBase.AppendText to stdout, which
        ' is where the tests look for the texts shown.
        Dim info As New ProcessStartInfo("mono", "--trace=M:System.Windows.Forms.MessageBox:Show,M:System.Windows.Forms.TextBoxBase:AppendText Update.exe") With {
            .WorkingDirectory = app, .UseShellExecute = False, .RedirectStandardOutput = True}
        info.EnvironmentVariables("MONO_REGISTRY_PATH") = registry
        info.EnvironmentVariables("http_proxy") = proxy
        info.EnvironmentVariables("LANG") = "zh_CN.UTF-8"
        Dim update = Process.Start(info)
        ' Stdout is read asynchronously before any click, so a full pipe cannot stall Update.exe
        ' while its boxes wait for presses.
        Dim output = update.StandardOutput.ReadToEndAsync()
        For Each button In buttons
            ' Buttons are pressed strictly in order; each one waits up to 30 seconds for its
            ' window, and its name becomes the failure message.
            Assert.True(TestServer.Pressed(TestServer.PressWhenShown(button)), button)
        Next
        ' Gives Update.exe 5 seconds to end on its own after the last press; otherwise it is
        ' killed and Exited is False.
        Dim exited = update.WaitForExit(5000)
        If Not exited Then update.Kill()
        Return (output.Result, exited)
    End Function

    <Fact>
    Public Sub NewerVersion_EndsShopProgram_DownloadsEachFile_RecordsVersion()
        Publish(Newer, "TopUpdate/Update.bat", "TopUpdate/a.txt")
        Dim shops As New List(Of Process)
        For Each name In {"店铺哇旺旺", "TaoBaoTop"}
            ' Copies of /bin/sleep carrying these names, each run for 60 seconds, let the test see
            ' whether Update.exe ends processes with those names.
            File.Copy("/bin/sleep", Path.Combine(app, name))
            shops.Add(Process.Start(New ProcessStartInfo(Path.Combine(app, name), "60") With {.UseShellExecute = False}))
        Next

        ' With no VER recorded, the published 1.05 counts as newer; two OK presses are expected
        ' before the run ends.
        Dim run = RunUpdate(Nothing, TestServer.Proxy, "OK", "OK")

        Assert.Contains("确定将关闭现在的程序，并开始升级哦？", run.Output)
        Assert.All(shops, Sub(shop) Assert.True(shop.HasExited))
        For Each name In {"Update.bat", "a.txt"}
            Assert.Equal(File.ReadAllText(Path.Combine(server.Site, "TopUpdate", name)), File.ReadAllText(Path.Combine(app, name)))
            Assert.Contains("：" & name & "/共2个文件", run.Output)
        Next
        Assert.Contains(">1.05<", File.ReadAllText(verFile))
        Assert.Contains("更新程序成功了！", run.Output)
        Assert.True(run.Exited)
    End Sub

    <Fact>
    Public Sub VersionNotBelowServer_SaysLatest_DownloadsNothing()
        ' The recorded 2.00 is above the published 1.50, so a single OK is expected, and a.txt
        ' must not be fetched.
        Publish("1.50|http://updates.example:8000/TopUpdate|1|a.txt|1", "TopUpdate/a.txt")
        Dim run = RunUpdate("2.00", TestServer.Proxy, "OK")
        Assert.Contains("您的版本已经是最新的了,不用升级！", run.Output)
        Assert.True(run.Exited)
        Assert.False(File.Exists(Path.Combine(app, "a.txt")))
    End Sub

    <Fact>
    Public Sub Cancel_EndsWithoutDownloading()
        Publish(Newer, "TopUpdate/Update.bat", "TopUpdate/a.txt")
        ' Cancel on the first box must end the program with no file downloaded and no VER written.
        Dim run = RunUpdate(Nothing, TestServer.Proxy, "Cancel")
        Assert.True(run.Exited)
        Assert.False(File.Exists(Path.Combine(app, "a.txt")))
        Assert.False(File.Exists(verFile))
    End Sub

    <Fact>
    Public Sub ServerUnreachable_SaysNetworkBusy_Ends()
        ' Nothing listens on port 1, so the proxy connection fails; that is expected to produce
        ' the network-busy text.
        Dim run = RunUpdate(Nothing, "http://127.0.0.1:1", "OK", "OK")
        Assert.Contains("网络忙，请稍后再试！", run.Output)
        Assert.True(run.Exited)
    End Sub

    <Fact>
    Public Sub NameLeadingOutOfFolder_IsRefused()
        ' The name ../evil.txt would resolve to the site root and to the parent of the app folder;
        ' evil.txt is published there, so the name being accepted would show as a downloaded file.
        Publish("1.05|http://updates.example:8000/TopUpdate|2|a.txt\../evil.txt|1", "TopUpdate/a.txt", "evil.txt")
        Dim run = RunUpdate(Nothing, TestServer.Proxy, "OK", "OK")
        Assert.Contains("文件名无效：../evil.txt", run.Output)
        Assert.False(File.Exists(Path.Combine(app, "..", "evil.txt")))
        ' No recorded version shows that the update did not finish after the refused name.
        Assert.False(File.Exists(verFile))
    End Sub
End Class
