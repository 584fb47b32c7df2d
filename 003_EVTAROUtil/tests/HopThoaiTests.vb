Imports EVTARO.Util

''' <summary>Dialogs and errors.</summary>
Public Class HopThoaiTests
    Private ReadOnly app As New clsMyApp

    <Fact>
    Public Sub MsgBox_TraVeNutDuocBam()
        Dim kq As Long
        ' TraLoi clicks the button with the caption "&Không". MsgBox returns the result as a Long,
        ' which maps to MsgBoxResult.No.
        Dim thay = TraLoi(Sub() kq = app.MsgBox("Bạn có muốn lưu?", MsgBoxStyle.YesNoCancel), "&Không")
        Assert.Equal(MsgBoxResult.No, CType(kq, MsgBoxResult))
        Assert.StartsWith("frmMsgBox|", thay.Single())
        ' The recorded control texts show the three YesNoCancel captions in that order, after the
        ' message.
        Assert.Contains("|Bạn có muốn lưu?|&Có|&Không|&Hủy bỏ|", thay.Single())

        ' MsgBox1 shows a separate form, frmMsgBox1, and answers in the same way.
        thay = TraLoi(Sub() kq = app.MsgBox1("Tiếp tục?", MsgBoxStyle.OkCancel), "&Đồng ý")
        Assert.Equal(MsgBoxResult.Ok, CType(kq, MsgBoxResult))
        Assert.StartsWith("frmMsgBox1|", thay.Single())
    End Sub

    <Fact>
    Public Sub MsgBox_KieuNutVaNutMacDinh()
        Dim kq As Long
        ' With the third argument 2, the Accept button is the Ignore caption, as the "[...]"
        ' suffix of the record shows.
        Dim thay = TraLoi(Sub() kq = app.MsgBox("Lỗi đọc tệp", MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Critical, 2), "&Thử lại")
        Assert.Equal(MsgBoxResult.Retry, CType(kq, MsgBoxResult))
        Assert.EndsWith("|[&Bỏ qua]", thay.Single())
        ' Closed without a button: Cancel.
        TraLoi(Sub() kq = app.MsgBox("Xong", MsgBoxStyle.OkOnly))
        ' Closing the dialog without a button gives Cancel, even for OkOnly.
        Assert.Equal(MsgBoxResult.Cancel, CType(kq, MsgBoxResult))
    End Sub

    <Fact>
    Public Sub ErrHandle_HienThongBaoVaNgoaiLe()
        ' ErrHandle shows frmErrHandle and does not rethrow. The message and the exception as
        ' "Type: message" both appear among the control texts.
        Dim thay = TraLoi(Sub() app.ErrHandle(New InvalidOperationException("hỏng rồi"), "Lưu", "Không lưu được"))
        Assert.StartsWith("frmErrHandle|", thay.Single())
        Assert.Contains("|Không lưu được|System.InvalidOperationException: hỏng rồi|", thay.Single())
    End Sub

    <Fact>
    Public Sub WriteToErrorLog_GhiThemVaoTep()
        ' WriteToErrorLog appends to ErrorLog.txt in the startup folder. Only the text added after
        ' the earlier length is checked, so an existing log does not matter.
        Dim tep As String = Path.Combine(Application.StartupPath, "ErrorLog.txt")
        Dim truoc As String = If(File.Exists(tep), File.ReadAllText(tep), "")
        ErrorLog.WriteToErrorLog("Select * From X", "SQL", "Loi SQL")
        ErrorLog.WriteToErrorLog("lần hai", "chi tiết", "Tiêu đề")
        Dim moi As String = File.ReadAllText(tep).Substring(truoc.Length)
        ' Each entry is a bracketed dd/MM/yyyy HH:mm:ss timestamp with the title, then the first
        ' argument, then the second, with every line ending in CRLF. The title is passed last but
        ' written first.
        Assert.Matches("^\[\d\d/\d\d/\d{4} \d\d:\d\d:\d\d\] Loi SQL\r\nSelect \* From X\r\nSQL\r\n\[.*\] Tiêu đề\r\nlần hai\r\nchi tiết\r\n$", moi)
    End Sub

    <Fact>
    Public Sub checkRunAccess_ChanKhiIsAccess()
        ' With isAccess False, checkRunAccess returns False and shows no dialog. Once it is True,
        ' the call warns and returns True.
        Assert.Empty(TraLoi(Sub() Assert.False(app.checkRunAccess())))
        app.isAccess = True
        Dim thay = TraLoi(Sub() Assert.True(app.checkRunAccess()))
        Assert.Contains("Bạn phải dùng phiên bản đầy đủ", thay.Single())
    End Sub
End Class
