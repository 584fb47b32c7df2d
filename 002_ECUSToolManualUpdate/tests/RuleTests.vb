''' <summary>
''' The rules that the update dialogs rest on: KQPro, CatChuoiZero, ErrorLog.ErrHandle.
''' </summary>
Public Class RuleTests
    <Fact>
    Public Sub KQPro_ChiOkYesTraNoiDung()
        ' KQPro returns the element's text only when the Ok attribute is "yes"; an Ok of "no" and
        ' a reply that is not XML both give "".
        Assert.Equal("20/05/2024", mdUpdateOnline.KQPro("<Root Ok=""yes"">20/05/2024</Root>"))
        Assert.Equal("", mdUpdateOnline.KQPro("<Root Ok=""no"">20/05/2024</Root>"))
        Assert.Equal("", mdUpdateOnline.KQPro("Not Found"))
    End Sub

    <Fact>
    Public Sub CatChuoiZero_BoSoKhongCuoiPhanLe()
        ' CatChuoiZero drops trailing zeros after the point, and the point itself when nothing is
        ' left ("12.000" gives "12"). Zeros in the whole part ("1200") and inner zeros ("10.05")
        ' stay.
        Assert.Equal("12.5", mdUpdateOnline.CatChuoiZero("12.500"))
        Assert.Equal("12", mdUpdateOnline.CatChuoiZero("12.000"))
        Assert.Equal("1200", mdUpdateOnline.CatChuoiZero("1200"))
        Assert.Equal("10.05", mdUpdateOnline.CatChuoiZero("10.05"))
    End Sub

    ' Shows ErrorLog.ErrHandle's dialog, answers it and returns the message it showed.
    Private Shared Function HopLoi(ex As Exception, msgError As String) As String
        Dim thongBao As String = Nothing
        ' The Tick handler must run while ErrHandle's dialog is open, so the timer starts before
        ' the call. The handler does nothing until that form exists, then stops the timer so that
        ' no later tick touches another dialog.
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               Dim f = Application.OpenForms.OfType(Of EVTARO.Util.frmErrHandle)().FirstOrDefault()
                               If f Is Nothing Then Return
                               t.Stop()
                               thongBao = f.Controls.Find("lblMsg", True)(0).Text
                               f.Close()
                           End Sub
        t.Start()
        ErrorLog.ErrHandle(ex, "Save", Nothing, msgError)
        Return thongBao
    End Function

    <Fact>
    Public Sub ErrHandle_LoiKetNoiMayChu_ThongBaoKetNoi()
        ' A remote-server connection failure inside a WebException gives the connection message
        ' even though msgError is empty. Any other WebException message shows msgError as given.
        Dim ketNoi = HopLoi(New Exception("Lỗi gọi dịch vụ", New WebException("Unable to connect to the remote server")), "")
        Assert.StartsWith("Không thể kết nối tới Hải quan với địa chỉ [", ketNoi)
        Assert.Contains("tường lửa[Fire wall] hoặc thiết lập proxy", ketNoi)
        Assert.Equal("Thông báo riêng", HopLoi(New Exception("Lỗi khác", New WebException("Error: ConnectFailure")), "Thông báo riêng"))
    End Sub
End Class
