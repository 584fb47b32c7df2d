Imports System.Net.Sockets

''' <summary>
''' The update check, the update and the TeamViewer download through the dialogs, against the
''' update server stand-in (stubs/update-server) reached through the proxy setting, as the program
''' reaches it.
''' </summary>
Public Class UpdateOnlineTests
    Implements IDisposable

    ''' <summary>
    ''' The path climbs five folders from the test assembly's folder, so it depends on how deep the
    ''' build output sits.
    ''' </summary>
    Private ReadOnly ServerDir As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(UpdateOnlineTests).Assembly.Location), "../../../../../stubs/update-server"))
    ' The dialogs download into Update\ beside the running program (here the test runner).
    Private ReadOnly UpdateDir As String = Path.Combine(Application.StartupPath, "Update")
    ''' <summary>
    ''' This stays Nothing in tests that never call StartServer, so Dispose kills only a server that
    ''' was started.
    ''' </summary>
    Private server As Process

    Public Sub New()
        ' Each test starts with an empty Update folder, so the File.Exists and ran.log checks see
        ' only this test's files.
        Directory.CreateDirectory(UpdateDir)
        For Each f In Directory.GetFiles(UpdateDir)
            File.Delete(f)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' WaitForExit lets the server process end before the folder is deleted and the next test
        ' starts.
        If server IsNot Nothing Then server.Kill() : server.WaitForExit()
        Directory.Delete(UpdateDir, True)
    End Sub

    Private Shared Function FreePort() As Integer
        ' Port 0 lets the OS pick a free port. The listener stops at once, so nothing listens
        ' there, and a proxy set to a new FreePort() makes every request fail to connect.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        FreePort = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    Private Sub StartServer()
        Dim port = FreePort()
        ' The port is passed as an argument, and the working directory is ServerDir so that
        ' server.py finds its own files there.
        server = Process.Start(New ProcessStartInfo("python3", "server.py " & port) With {.WorkingDirectory = ServerDir, .UseShellExecute = False})
        ' The loop tries a TCP connect up to 100 times, 100 ms apart (about 10 s). If the server
        ' never answers, the loop ends quietly and the test fails later on its assertions.
        For i = 1 To 100
            Try
                Using c As New TcpClient("127.0.0.1", port)
                End Using
                Exit For
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        ' Web requests that use the default proxy now go to the local server.
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & port)
    End Sub

    Private Function ServerDate() As String
        ' The dialog text is compared with this trimmed date, so it must match what the server
        ' reports.
        Return File.ReadAllText(Path.Combine(ServerDir, "data", "lastupdate.txt")).Trim()
    End Function

    ' Calls answer on the UI thread every 100 ms until it returns True; after 30 s the open forms close.
    Private Shared Sub OnTimer(answer As Func(Of Boolean))
        Dim deadline = Date.Now.AddSeconds(30)
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               ' The timer stops before answer runs, so a tick cannot re-enter
                               ' while a click inside answer shows a dialog with its own message
                               ' loop.
                               t.Stop()
                               If answer() Then Return
                               If Date.Now < deadline Then
                                   t.Start()
                               Else
                                   ' ToList takes a copy because closing forms changes OpenForms
                                   ' during the loop. Closing every form ends each ShowDialog, so
                                   ' a stuck test fails instead of hanging.
                                   For Each f In Application.OpenForms.Cast(Of Form).ToList()
                                       f.Close()
                                   Next
                               End If
                           End Sub
        t.Start()
    End Sub

    ' Closes the first error dialog that opens; the array's one item holds it then.
    Private Shared Function DongHopLoi() As EVTARO.Util.frmErrHandle()
        ' A one-item array lets the lambda store the form for the caller to read after ShowDialog.
        ' The item stays Nothing if no error dialog ever opened.
        Dim hopLoi(0) As EVTARO.Util.frmErrHandle
        OnTimer(Function()
                    hopLoi(0) = Application.OpenForms.OfType(Of EVTARO.Util.frmErrHandle)().FirstOrDefault()
                    If hopLoi(0) Is Nothing Then Return False
                    hopLoi(0).Close()
                    Return True
                End Function)
        Return hopLoi
    End Function

    ' Opens the check dialog and closes it once its Timer (2 s) has asked the server.
    Private Function KiemTra(lastUpdate As String) As frmSYS_UpdateOnline
        Dim f As New frmSYS_UpdateOnline With {.lastUpdate = lastUpdate}
        OnTimer(Function()
                    ' Closing while Timer1 is still enabled would read txtMsg before the check has
                    ' written it.
                    If f.Timer1.Enabled Then Return False
                    f.Close()
                    Return True
                End Function)
        ' ShowDialog blocks until the tick closes the form. The closed form is returned so its
        ' controls can still be read.
        f.ShowDialog()
        Return f
    End Function

    ' The line that the stand-in program writes into ran.log beside itself once it ran.
    Private Function DaChay() As String
        Dim log = Path.Combine(UpdateDir, "ran.log")
        For i = 1 To 100
            ' A final LF marks a finished write, so a half-written file is not read. Nothing after
            ' about 10 s means the program never ran.
            If File.Exists(log) AndAlso File.ReadAllText(log).EndsWith(vbLf) Then Return File.ReadAllText(log).Trim()
            Threading.Thread.Sleep(100)
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub KiemTraPhienBan_NgayMoiHon_NgayBangNhau()
        StartServer()
        ' A date older than the server's enables cmdCapNhat. Passing the server's own date
        ' disables it.
        Dim f = KiemTra("01/03/2017")
        Assert.Contains("Phiên bản ECUSTOOL đang dùng cập nhật ngày 01/03/2017", f.txtMsg.Text)
        Assert.Contains("Phiên bản ECUSTOOL mới nhất cập nhật ngày " & ServerDate(), f.txtMsg.Text)
        Assert.Contains("Đóng hết các chức năng đang mở", f.txtMsg.Text)
        Assert.True(f.cmdCapNhat.Enabled)

        f = KiemTra(ServerDate())
        Assert.Contains("Phiên bản bạn đang dùng là phiên bản mới nhất.", f.txtMsg.Text)
        Assert.False(f.cmdCapNhat.Enabled)
    End Sub

    <Fact>
    Public Sub ThucHien_TaiChayBanCapNhatVaThoat()
        StartServer()
        Dim f As New frmSYS_UpdateOnline With {.lastUpdate = "01/03/2017"}
        OnTimer(Function()
                    ' The click waits until the check enables the button. The test ends only when
                    ' the form is disposed.
                    If f.cmdCapNhat.Enabled Then f.cmdCapNhat.PerformClick()
                    Return f.IsDisposed
                End Function)
        f.ShowDialog()
        Assert.True(File.Exists(Path.Combine(UpdateDir, "ECUSTOOLUpdate.exe")))
        Assert.Equal("ECUSTOOLUpdate.exe 1", DaChay())
        Assert.True(f.IsDisposed) ' Application.Exit closed the open forms
    End Sub

    <Fact>
    Public Sub ThucHien_TaiLoi_KhongChayBanCapNhatCu()
        ' An older ECUSTOOLUpdate.exe is already in Update, so the test shows that a failed
        ' download does not run the file that was there.
        File.Copy(Path.Combine(ServerDir, "data", "ECUSTOOLUpdate.exe"), Path.Combine(UpdateDir, "ECUSTOOLUpdate.exe"))
        StartServer()
        Dim f As New frmSYS_UpdateOnline With {.lastUpdate = "01/03/2017"}
        Dim hopLoi = DongHopLoi()
        OnTimer(Function()
                    If Not f.cmdCapNhat.Enabled Then Return False
                    ' The check has already succeeded, so switching the proxy to a port with no
                    ' listener makes only the download fail.
                    WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & FreePort())
                    f.cmdCapNhat.PerformClick()
                    f.Close()
                    Return True
                End Function)
        f.ShowDialog()
        ' The error dialog is titled "CopyURLFile", no ran.log appears, and the form is not
        ' disposed, so the program did not exit.
        Assert.Equal("CopyURLFile", hopLoi(0).Text)
        Assert.Null(DaChay())
        Assert.False(f.IsDisposed)
    End Sub

    <Fact>
    Public Sub TeamViewer_TaiVaChay()
        StartServer()
        Dim f As New frmUpdateTeamview
        OnTimer(Function()
                    If f.cmdCapNhat.Enabled Then f.cmdCapNhat.PerformClick()
                    Return Not f.Visible
                End Function)
        f.ShowDialog()
        Assert.True(File.Exists(Path.Combine(UpdateDir, "TeamViewerQS.exe")))
        Assert.Equal("TeamViewerQS.exe", DaChay())
    End Sub

    <Fact>
    Public Sub MayChuKhongChay_HopLoiTaiVe_ThongBaoInternet_RefreshHoiLai()
        ' No server is started, so every request through this proxy fails.
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & FreePort())
        Dim tv As New frmUpdateTeamview
        Dim hopLoi = DongHopLoi()
        OnTimer(Function()
                    ' The click happens on the first tick, without waiting for cmdCapNhat to be
                    ' enabled.
                    tv.cmdCapNhat.PerformClick()
                    tv.Close()
                    Return True
                End Function)
        tv.ShowDialog()
        Assert.Equal("CopyURLFile", hopLoi(0).Text)
        ' The detail box begins with the exception's type name.
        Assert.StartsWith("System.Net.WebException", hopLoi(0).Controls.Find("txtChiTiet", True)(0).Text)
        Assert.False(File.Exists(Path.Combine(UpdateDir, "TeamViewerQS.exe")))

        Dim f As New frmSYS_UpdateOnline With {.lastUpdate = "01/03/2017"}
        Dim khongKetNoi As String = Nothing
        OnTimer(Function()
                    If f.Timer1.Enabled Then Return False
                    ' The message is kept only if the failed check left cmdCapNhat disabled. The
                    ' server starts just before Refresh, so the later assertions show that Refresh
                    ' asked the server again.
                    If Not f.cmdCapNhat.Enabled Then khongKetNoi = f.txtMsg.Text
                    StartServer()
                    f.cmdRefresh.PerformClick()
                    f.Close()
                    Return True
                End Function)
        f.ShowDialog()
        Assert.Contains("Không lấy được thông tin về phiên bản mới, hãy đảm bảo bạn đang kết nối INTERNET", khongKetNoi)
        Assert.Contains("Phiên bản ECUSTOOL mới nhất cập nhật ngày " & ServerDate(), f.txtMsg.Text)
        Assert.True(f.cmdCapNhat.Enabled)
    End Sub
End Class
