Imports EVTARO.Util
Imports System.Net
Imports System.Net.Sockets

''' <summary>Processes and FTP (a local pyftpdlib server stands in for the FTP server).</summary>
Public Class TienTrinhTests
    Private ReadOnly app As New clsMyApp
    Private ReadOnly dir As String = ThuMucTam()

    ''' <summary>
    ''' Polls up to 100 times at 100 ms, about 10 seconds, because the started process runs
    ''' alongside the test.
    ''' </summary>
    Private Function ChoTep(ByVal tep As String) As Boolean
        For i As Integer = 1 To 100
            If File.Exists(tep) Then Return True
            Threading.Thread.Sleep(100)
        Next
        Return False
    End Function

    Private Shared Function CongTrong() As Integer
        ' Port 0 lets the system pick a free port, which is read and then handed to the FTP
        ' server.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        CongTrong = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    <Fact>
    Public Sub GoiKiemTraVaDungTienTrinh()
        Dim kichBan As String = Path.Combine(dir, "chay.sh")
        ' The script creates a marker file, so the test can see that CallProcess really started
        ' it.
        File.WriteAllText(kichBan, "#!/bin/sh" & vbLf & "touch """ & dir & "/da_chay""" & vbLf)
        Process.Start("chmod", "+x " & kichBan).WaitForExit()
        app.CallProcess(kichBan)
        Assert.True(ChoTep(Path.Combine(dir, "da_chay")))
        ' A missing executable is reported on frmErrHandle with the caption CallProcess, and
        ' nothing is thrown.
        Dim thay = TraLoi(Sub() app.CallProcess(Path.Combine(dir, "khongco.exe")))
        Assert.StartsWith("frmErrHandle|CallProcess|", thay.Single())

        Dim ten As String = "ecus" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' A copy of /bin/sleep under a random name starting "ecus" gives a process name that only
        ' this test uses.
        File.Copy("/bin/sleep", Path.Combine(dir, ten))
        Process.Start("chmod", "+x " & Path.Combine(dir, ten)).WaitForExit()
        Dim p As Process = Process.Start(Path.Combine(dir, ten), "30")
        Assert.True(app.IsCheckProcess(ten))
        ' KillProcess ends the process by name. WaitForExit(5000) confirms it exited within five
        ' seconds, and IsCheckProcess then gives False.
        app.KillProcess(ten)
        Assert.True(p.WaitForExit(5000))
        Assert.False(app.IsCheckProcess(ten))

        Dim dongHo As Stopwatch = Stopwatch.StartNew()
        app.WaitSeconds(2)
        ' Two ticks of the seconds field: at least one whole second.
        Assert.True(dongHo.Elapsed.TotalSeconds >= 1, dongHo.Elapsed.ToString())
    End Sub

    <Fact>
    Public Sub UploadFile_CreateFile_LenMayChuFTP()
        Dim goc As String = Path.Combine(dir, "ftp")
        Directory.CreateDirectory(goc)
        Dim cong As Integer = CongTrong()
        ' pyftpdlib serves goc with write permission for user nsd and password mk. Its log output
        ' goes to the redirected standard error stream.
        Dim ftp As Process = Process.Start(New ProcessStartInfo("/usr/bin/python3",
            String.Format("-m pyftpdlib -i 127.0.0.1 -p {0} -w -d {1} -u nsd -P mk", cong, goc)) With {.UseShellExecute = False, .RedirectStandardError = True})
        Try
            ' Tries to connect up to 100 times, 100 ms apart, until the server is listening.
            For i As Integer = 1 To 100
                Try
                    Using c As New TcpClient("127.0.0.1", cong)
                    End Using
                    Exit For
                Catch ex As SocketException
                    Threading.Thread.Sleep(100)
                End Try
            Next
            Dim tep As String = Path.Combine(dir, "tokhai.xml")
            File.WriteAllText(tep, String.Concat(Enumerable.Repeat("<ToKhai>Hải quan</ToKhai>", 300)))
            app.UploadFile(tep, "ftp://127.0.0.1:" & cong & "/tokhai.xml", "nsd", "mk")
            ' The uploaded file, which holds non-ASCII text, must match the source byte for byte.
            Assert.Equal(File.ReadAllBytes(tep), File.ReadAllBytes(Path.Combine(goc, "tokhai.xml")))
            ' CreateFile writes the given string as the content of a new remote file.
            app.CreateFile("OK 20/05/2024", "ftp://127.0.0.1:" & cong & "/trangthai.txt", "nsd", "mk")
            Assert.Equal("OK 20/05/2024", File.ReadAllText(Path.Combine(goc, "trangthai.txt")))
            ' A wrong password uploads nothing; the error is shown, and nothing is thrown.
            Dim thay = TraLoi(Sub()
                                  app.UploadFile(tep, "ftp://127.0.0.1:" & cong & "/sai.xml", "nsd", "sai")
                                  app.CreateFile("OK", "ftp://127.0.0.1:" & cong & "/sai.txt", "nsd", "sai")
                              End Sub)
            ' "frmErrHandle|" is 13 characters, so IndexOf("|", 13) finds the pipe after the
            ' caption. Each record is cut down to "frmErrHandle|" plus the caption, in call order.
            Assert.Equal({"frmErrHandle|UploadFile|", "frmErrHandle|CreateFile|"}, thay.Select(Function(s) s.Substring(0, s.IndexOf("|", 13) + 1)))
            Assert.False(File.Exists(Path.Combine(goc, "sai.xml")))
        Finally
            ' The server is killed even when an assertion fails, so no process is left running.
            ftp.Kill()
        End Try
    End Sub
End Class
