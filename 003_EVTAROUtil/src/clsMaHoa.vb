Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Mã hóa / giải mã hai chiều theo khóa (TripleDES, khóa lấy từ MD5 của FStr, kết quả Base64).
''' Chuỗi rỗng giữ nguyên là chuỗi rỗng.
''' </summary>
Public Class clsMaHoa
    Public Shared Function MaHoa(ByVal src As String, ByVal FStr As String) As String
        If src = "" Then Return ""
        Dim data() As Byte = Encoding.UTF8.GetBytes(src)
        Return Convert.ToBase64String(TaoMay(FStr).CreateEncryptor().TransformFinalBlock(data, 0, data.Length))
    End Function

    Public Shared Function GiaiMa(ByVal src As String, ByVal FStr As String) As String
        If src = "" Then Return ""
        Dim data() As Byte = Convert.FromBase64String(src)
        Return Encoding.UTF8.GetString(TaoMay(FStr).CreateDecryptor().TransformFinalBlock(data, 0, data.Length))
    End Function

    Private Shared Function TaoMay(ByVal FStr As String) As TripleDES
        Dim des As TripleDES = TripleDES.Create()
        des.Key = MD5.Create().ComputeHash(Encoding.UTF8.GetBytes(FStr))
        des.Mode = CipherMode.ECB
        Return des
    End Function
End Class
