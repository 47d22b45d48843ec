Imports System.IO
Imports System.Net
Imports System.Threading
''' <summary>
''' Updater window: on load it reads the server manifest and compares versions. The download then
''' runs on a worker thread, which reports progress into TextBox1 through Invoke.
''' </summary>
Public Class Form1


    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Control.CheckForIllegalCrossThreadCalls = False

        ' The manifest must be fetched first, because GetConnIp fills TempVER and the other Temp
        ' fields that the rest of this method and DownFile read.
        If GetConnIp("0") = False Then
            MsgBox("网络忙，请稍后再试！", MsgBoxStyle.Information, Me.Text)
            Environment.Exit(0)
        End If
        Dim lVer As Object = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\TaoBaoTop", "VER", "")
        Dim strVer As String = CStr(lVer)
        ' A missing registry value counts as version 1.00. For example, a manifest version of 1.10
        ' then triggers an upgrade, while 1.00 exits as already current.
        If strVer = "" Then strVer = "1.00"
        If CDbl(strVer) < CDbl(TempVER) Then


        Else
            MsgBox("您的版本已经是最新的了,不用升级！", MsgBoxStyle.Information, Me.Text)
            Environment.Exit(0)
            Exit Sub
        End If
        If MsgBox("确定将关闭现在的程序，并开始升级哦？", MsgBoxStyle.OkCancel, Me.Text) = MsgBoxResult.Cancel Then
            Environment.Exit(0)
        Else
            ' Downloading runs off the UI thread, and DownFile ends the matching running processes
            ' before replacing their files.
            CurThreadStart = New ThreadStart(AddressOf DownFile)
            CurThread = New Thread(CurThreadStart)
            CurThread.Start()
        End If
    End Sub

    Private Sub myWebclient_DownloadFileCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs) Handles myWebclient.DownloadFileCompleted

    End Sub

    Private Sub myWebclient_DownloadProgressChanged(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs) Handles myWebclient.DownloadProgressChanged
        ' Sizes are shown in whole kilobytes by integer division, so 5000 bytes shows as 4K.
        Me.Text = CStr(e.UserState) & "正在下载" & CStr(e.BytesReceived \ 1024) & "/" & CStr(e.TotalBytesToReceive \ 1024) & "K/" & CStr(e.ProgressPercentage) + "%"

    End Sub

    Private WithEvents myWebclient As WebClient
    Dim CurThreadStart As ThreadStart
    Dim CurThread As Thread
    ''' <summary>
    ''' Filled by GetConnIp from the manifest's fields in order: version, server base URL, file
    ''' count, backslash-separated file names, and a fifth flag.
    ''' </summary>
    Dim TempVER As String
    Dim TempServerUrl As String
    Dim TempDownCount As String
    Dim TempDownName As String
    Dim TempAutoUpdate As String

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            ' The worker is aborted and joined before the web client is cancelled, and any
            ' exception during shutdown is swallowed.
            If CurThread IsNot Nothing Then
                CurThread.Abort()
                CurThread.Join()
                CurThread = Nothing
            End If
            Me.myWebclient.CancelAsync()
        Catch ex As Exception

        End Try
    End Sub
    Sub DownFile()
        Try
            For Each ts As Process In Process.GetProcesses
                If UCase(ts.ProcessName) = "店铺哇旺旺" Or UCase(ts.ProcessName) = "TAOBAOTOP" Then
                    ts.Kill()
                End If
            Next
            ' A second identical pass runs over a freshly taken process list.
            For Each ts As Process In Process.GetProcesses
                If UCase(ts.ProcessName) = "店铺哇旺旺" Or UCase(ts.ProcessName) = "TAOBAOTOP" Then
                    ts.Kill()
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Exclamation)
            Exit Sub
        End Try
        Dim FilesSplit() As String
        Try
            FilesSplit = TempDownName.Split("\")
            Dim i As Integer = 1
            Me.Invoke(New MethodInvoker(Sub() Me.TextBox1.AppendText("正在升级程序，这个过程可能需要几分钟，请耐心等待……" + vbCrLf)))
            ' The loop tests its condition at the end, so the first name is downloaded even when
            ' the count is 0. A count larger than the number of names raises an index error,
            ' caught below, which stops before the version is written.
            Do
                Dim TempLinUrl As String
                Dim strFilePath As String
                ' Each file is fetched from the base URL plus "/" plus its name and saved under
                ' the startup folder; base "srv" and name "a.exe" give "srv/a.exe".
                TempLinUrl = TempServerUrl + "/" + FilesSplit(i - 1)
                strFilePath = GetPathInStartup(FilesSplit(i - 1))
                myWebclient = New WebClient
                myWebclient.DownloadFile(TempLinUrl, strFilePath)
                Me.Invoke(New MethodInvoker(Sub() Me.TextBox1.AppendText("下载成功第" & i & "个文件：" & FilesSplit(i - 1) & "/共" & TempDownCount & "个文件" + vbCrLf)))
                i = i + 1
            Loop Until i > CInt(TempDownCount)
        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Exclamation)
            Exit Sub
        End Try
        Try
            ' The new version is recorded only after every file has downloaded, so a failed update
            ' is offered again on the next run.
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\TaoBaoTop", "VER", TempVER, Microsoft.Win32.RegistryValueKind.String)
            Try
                ' A failure to launch the batch file is ignored, and success is still reported.
                Shell(Application.StartupPath + "\Update.bat", AppWinStyle.MinimizedFocus, False, -1)
            Catch ex As Exception

            End Try
            MsgBox("更新程序成功了！", MsgBoxStyle.Information)
            Environment.Exit(0)

        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Exclamation)
        End Try
    End Sub
    ''' <summary>
    ''' Resolves a manifest file name against the startup folder and rejects any name that lands
    ''' outside it. This covers names such as "..\x.exe", and rooted paths, which Path.Combine
    ''' returns unchanged.
    ''' </summary>
    Private Shared Function GetPathInStartup(ByVal name As String) As String
        Dim basePath As String = Path.GetFullPath(Application.StartupPath)
        ' The trailing separator keeps a sibling folder such as "App2" from passing the prefix
        ' test for base "App".
        If Not basePath.EndsWith(Path.DirectorySeparatorChar.ToString()) Then basePath &= Path.DirectorySeparatorChar
        Dim fullPath As String = Path.GetFullPath(Path.Combine(basePath, name))
        If Not fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase) Then
            Throw New IOException("文件名无效：" & name)
        End If
        Return fullPath
    End Function
    ''' <summary>
    ''' Reads the manifest from the fixed address assigned below, ignoring the argument. It shows a
    ''' message and returns False on any network or parse failure.
    ''' </summary>
    Public Function GetConnIp(ByVal myUrl As String) As Boolean
        myUrl = "http://updates.example:8000/TopUpdate/Update.txt"
        Dim Value As String
        Try
            'windows系统自带类 System.Net 

            Dim ReqResp As WebRequest
            Dim HtmlRe As HttpWebRequest
            Dim ResHtml As HttpWebResponse
            Dim MyStream As Stream
            Dim MyStreamReader As StreamReader
            Dim Html As String
            ReqResp = System.Net.WebRequest.Create(myUrl)
            HtmlRe = CType(ReqResp, HttpWebRequest)
            ResHtml = CType(HtmlRe.GetResponse, HttpWebResponse)
            MyStream = ResHtml.GetResponseStream
            MyStreamReader = New StreamReader(MyStream, System.Text.Encoding.Default)
            Html = MyStreamReader.ReadToEnd() ''读返回值  
            MyStreamReader.Close()
            Value = Html
        Catch wex As WebException
            MessageBox.Show(wex.Message.ToString)
            Return False
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
            Return False
        End Try
      
        Try
            Dim R1 As String
            If InStr(Value, "/*") > 0 Then
                R1 = Mid(Value, 1, InStr(Value, "/*") - 1)
            Else
                R1 = Value
            End If
            Dim tempArray() As String : tempArray = R1.Split("|")

            ' Fewer than five fields raises an index error, which is caught below, so the method
            ' returns False.
            TempVER = tempArray(0)
            TempServerUrl = tempArray(1)
            TempDownCount = tempArray(2)
            TempDownName = tempArray(3)
            TempAutoUpdate = tempArray(4)
        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Exclamation, Me.Text)
            Return False
        End Try
        Return True

    End Function

End Class
