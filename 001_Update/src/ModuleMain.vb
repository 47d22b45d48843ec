''' <summary>
''' Wraps the ANSI kernel32 INI-file calls. GetINI hands the API a 256-character buffer of spaces,
''' which the API fills with the key's value or the default, and keeps only the text before the
''' first null character. WriteINI passes its arguments straight through, with lpDefault as the
''' value to write, and returns the API's result, where zero means failure.
''' </summary>
Module ModuleMain
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

    '读取配置文件
    Public Function GetINI(ByVal Section As String, ByVal AppName As String, ByVal lpDefault As String, ByVal FileName As String) As String
        Dim DefaultSize As String
        DefaultSize = LSet(DefaultSize, 256)
        GetPrivateProfileString(Section, AppName, lpDefault, DefaultSize, Len(DefaultSize), FileName)
        GetINI = Left(DefaultSize, InStr(DefaultSize, vbNullChar) - 1)
    End Function
    '写入配置文件
    Public Function WriteINI(ByVal Section As String, ByVal AppName As String, ByVal lpDefault As String, ByVal FileName As String) As Long
        WriteINI = WritePrivateProfileString(Section, AppName, lpDefault, FileName)
    End Function

End Module
