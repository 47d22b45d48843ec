'所有测试共用一个替身服务器 (stubs/TopServer)，在端口 8001 上提供一个临时网站目录；
'测试进程和它启动的程序都经 http_proxy 连到它。
<CollectionDefinition("Server")>
Public Class ServerCollection
    Implements ICollectionFixture(Of TestServer)
End Class

Public Class TestServer
    Implements IDisposable

    Public Const Proxy As String = "http://127.0.0.1:8001"
    Public Shared ReadOnly Bin As String = AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>
    ''' Field initializers run before the constructor body, so Site already names a fresh temp
    ''' folder when New starts the server with it.
    ''' </summary>
    Public ReadOnly Site As String = NewFolder()
    Private ReadOnly server As Process

    Public Sub New()
        Dim info As New ProcessStartInfo("mono", "TopServer.exe """ & Site & """ 8001") With {.WorkingDirectory = Bin, .UseShellExecute = False}
        server = Process.Start(info)
        ' Processes started after this inherit the variable, so their HTTP goes through the
        ' server.
        Environment.SetEnvironmentVariable("http_proxy", Proxy)
        Threading.Thread.Sleep(1500)
    End Sub

    Public Shared Function NewFolder() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "TopTest", Guid.NewGuid.ToString("N"))).FullName
    End Function

    '等名为 button 的按钮（如消息框的 OK）出现后点击它；找不到时 30 秒后以非 0 结束。
    '要提前结束它，给 timeout 发 kill：timeout 会结束它启动的整组进程。
    Public Shared Function PressWhenShown(ByVal button As String) As Process
        ' $0 is the button name passed after the script and is matched as the whole window name;
        ' --sync waits until such a window is visible, and the click lands at 5,5 inside it.
        Dim script As String = "id=$(xdotool search --sync --onlyvisible --name ""^$0$"" | head -1) && xdotool mousemove --window $id 5 5 click 1 && sleep 1"
        Return Process.Start(New ProcessStartInfo("timeout", "30 sh -c '" & script & "' " & button) With {.UseShellExecute = False})
    End Function

    Public Shared Function Pressed(ByVal press As Process) As Boolean
        press.WaitForExit()
        ' timeout exits non-zero when its 30 seconds run out, so False means no such window was
        ' clicked.
        Return press.ExitCode = 0
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        server.Kill()
    End Sub
End Class
