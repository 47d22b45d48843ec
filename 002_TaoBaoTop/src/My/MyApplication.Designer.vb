Option Strict On
Option Explicit On


Namespace My
    
    Partial Friend Class MyApplication
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New()
        End Sub
    End Class
End Namespace
