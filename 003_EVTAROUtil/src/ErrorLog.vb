Imports System.IO

''' <summary>
''' Nhật ký lỗi: mỗi lần ghi thêm một mục vào ErrorLog.txt trong thư mục chương trình.
''' </summary>
Public Class ErrorLog
    Public Shared Sub WriteToErrorLog(ByVal msg As String, ByVal stkTrace As String, ByVal title As String)
        File.AppendAllText(Path.Combine(Application.StartupPath, "ErrorLog.txt"),
                           "[" & Now.ToString("dd/MM/yyyy HH:mm:ss") & "] " & title & vbCrLf & msg & vbCrLf & stkTrace & vbCrLf)
    End Sub
End Class
