Imports System.Security.Cryptography
Imports System.Text

Module ModuleMain
    '已登录用户的淘宝用户ID和昵称
    Public user_user_id As String
    Public user_nick As String

    'UName 字段加密用的密钥和向量 (AES-128)
    Private Const AesKey As String = "Tb8nV3fN4dG7zU4i"
    Private Const AesIV As String = "c8Nf3Hs6Vy0Jd5Ua"

    'AES 加密 (CBC, PKCS7)，结果为 Base64
    Public Function VBAes_i(ByVal s As String) As String
        Using myAes As Aes = Aes.Create()
            myAes.Mode = CipherMode.CBC
            myAes.Padding = PaddingMode.PKCS7
            Dim bytes() As Byte = Encoding.UTF8.GetBytes(s)
            Using encryptor As ICryptoTransform = myAes.CreateEncryptor(Encoding.UTF8.GetBytes(AesKey), Encoding.UTF8.GetBytes(AesIV))
                Return Convert.ToBase64String(encryptor.TransformFinalBlock(bytes, 0, bytes.Length))
            End Using
        End Using
    End Function

    'MD5 的小写十六进制：n 为 32 时取全部 32 位，为 16 时取中间 16 位
    Public Function GetMd5Hash(ByVal s As String, ByVal n As Integer) As String
        Dim sb As New StringBuilder()
        For Each b As Byte In MD5.Create().ComputeHash(Encoding.UTF8.GetBytes(s))
            sb.Append(b.ToString("x2"))
        Next
        ' Any n other than 16 returns all 32 hex characters; 16 keeps characters 8 to 23, the hex
        ' of digest bytes 4 to 11.
        If n = 16 Then Return sb.ToString().Substring(8, 16)
        Return sb.ToString()
    End Function

End Module
