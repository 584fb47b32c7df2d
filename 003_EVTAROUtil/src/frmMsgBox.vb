''' <summary>
''' Hộp thông báo của chương trình: hiện Message với các nút theo StyleMessage (giá trị MsgBoxStyle);
''' DefaultCommand là thứ tự (từ 0) của nút mặc định; ResultMessage là MsgBoxResult của nút được bấm.
''' </summary>
Public Class frmMsgBox
    Public Message As String = ""
    Public StyleMessage As Long = MsgBoxStyle.OkOnly
    Public DefaultCommand As Long = 0
    Public ResultMessage As Long = MsgBoxResult.Cancel

    Private Sub frmMsgBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim arrKetQua() As MsgBoxResult
        Select Case StyleMessage And 7
            Case MsgBoxStyle.OkCancel
                arrKetQua = {MsgBoxResult.Ok, MsgBoxResult.Cancel}
            Case MsgBoxStyle.AbortRetryIgnore
                arrKetQua = {MsgBoxResult.Abort, MsgBoxResult.Retry, MsgBoxResult.Ignore}
            Case MsgBoxStyle.YesNoCancel
                arrKetQua = {MsgBoxResult.Yes, MsgBoxResult.No, MsgBoxResult.Cancel}
            Case MsgBoxStyle.YesNo
                arrKetQua = {MsgBoxResult.Yes, MsgBoxResult.No}
            Case MsgBoxStyle.RetryCancel
                arrKetQua = {MsgBoxResult.Retry, MsgBoxResult.Cancel}
            Case Else
                arrKetQua = {MsgBoxResult.Ok}
        End Select
        Dim arrNut() As Button = {cmd1, cmd2, cmd3}
        For i As Integer = 0 To arrNut.Length - 1
            arrNut(i).Visible = i < arrKetQua.Length
            If arrNut(i).Visible Then
                arrNut(i).Tag = arrKetQua(i)
                arrNut(i).Text = TenNut(arrKetQua(i))
            End If
        Next
        If DefaultCommand >= 0 And DefaultCommand < arrKetQua.Length Then
            Me.AcceptButton = arrNut(DefaultCommand)
            Me.ActiveControl = arrNut(DefaultCommand)
        End If
        lblMessage.Text = Message
    End Sub

    Private Function TenNut(ByVal kq As MsgBoxResult) As String
        Select Case kq
            Case MsgBoxResult.Cancel : Return "&Hủy bỏ"
            Case MsgBoxResult.Abort : Return "&Dừng"
            Case MsgBoxResult.Retry : Return "&Thử lại"
            Case MsgBoxResult.Ignore : Return "&Bỏ qua"
            Case MsgBoxResult.Yes : Return "&Có"
            Case MsgBoxResult.No : Return "&Không"
            Case Else : Return "&Đồng ý"
        End Select
    End Function

    Private Sub cmd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd1.Click, cmd2.Click, cmd3.Click
        ResultMessage = CType(sender, Button).Tag
        Me.Close()
    End Sub
End Class
