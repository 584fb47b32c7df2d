''' <summary>
''' Hộp báo lỗi: hiện msgError và nội dung của ex.
''' </summary>
Public Class frmErrHandle
    Public msgError As String = ""
    Public ex As Exception

    Private Sub frmErrHandle_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblMsg.Text = msgError
        txtChiTiet.Text = ex.ToString
    End Sub
End Class
