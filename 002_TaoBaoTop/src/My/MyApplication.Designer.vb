Option Strict On
Option Explicit On


Namespace My
    
    Partial Friend Class MyApplication
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New()
        End Sub

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()>  _
        Protected Overrides Sub OnCreateMainForm()
            '登录是无法取得的服务；作为它的替身，已登录的用户取自命令行：TaoBaoTop.exe <user_id> <nick>
            If Me.CommandLineArgs.Count >= 2 Then
                user_user_id = Me.CommandLineArgs(0)
                user_nick = Me.CommandLineArgs(1)
            End If
            Me.MainForm = Global.TaoBaoTop.FormRecommend
        End Sub
    End Class
End Namespace
