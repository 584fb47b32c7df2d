Imports System.IO.IsolatedStorage
Imports System.Reflection
Imports System.Security.Permissions
Imports System.Net


''' <summary>
''' Cap nhat phien ban moi cua ECUSTOOL tu trang web
''' </summary>
''' <remarks></remarks>
Public Class frmSYS_UpdateOnline
    ''' <summary>
    ''' Helper object whose lastUpdate is filled from the public lastUpdate field on Load and later
    ''' parsed as a day/month/year date when the versions are compared.
    ''' </summary>
    Dim myApp As New EVTARO.Util.clsMyApp
    Dim CurrentDateUpdate As Date
    Dim NewDateUpdate As Date
    Private strMsg As String
    
    ''' <summary>
    ''' Must be set by the caller before the form loads, because the Load handler copies it into
    ''' myApp.lastUpdate.
    ''' </summary>
    Public lastUpdate As String


    Private Sub btnDong_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDong.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Disables both buttons while the download runs. Only when CopyURLToFile returns True and the
    ''' downloaded file exists does it hand over to the updater and exit; otherwise it just restores
    ''' the controls.
    ''' </summary>
    Private Sub btnCapNhat_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCapNhat.Click
        Try
            Dim objFso As New Microsoft.VisualBasic.FileIO.FileSystem
            cmdRefresh.Enabled = False
            cmdCapNhat.Enabled = False
            Me.Cursor = Cursors.WaitCursor
            txtMsg.Text &= vbCrLf & "Downloading ECUSTOOLUpdate ..."
            strMsg = txtMsg.Text
            lblTotalByte.Visible = True
            Dim daTai As Boolean = CopyURLToFile("http://www.updates.example/ecus/ECUSTOOLUpdate.EXE")
            ' Fills the progress bar after the download call returns, whether or not anything was
            ' downloaded.
            ProgressBar1.Value = ProgressBar1.Maximum
            txtMsg.Text &= vbCrLf & "Thực hiện update ECUSTOOLUpdate ..."
            If daTai AndAlso Microsoft.VisualBasic.FileIO.FileSystem.FileExists(Application.StartupPath & "\Update\ECUSTOOLUpdate.exe") Then
                ' Ends a running updater instance first, so the fresh copy can be started and the
                ' file is not in use.
                Dim activeProcess As Process = GetaProcess("ECUSTOOLUpdater")
                If Not activeProcess Is Nothing Then
                    activeProcess.Kill()
                End If


                ' The integer 1 is passed as the argument string "1". The updater is launched
                ' before the main program is killed, so it is already running when ECUSTOOL goes
                ' away.
                Process.Start(Application.StartupPath & "\Update\ECUSTOOLUpdate.exe", 1)


                ' GetaProcess returns only the first process with this name, so at most one
                ' ECUSTOOL instance is killed here.
                activeProcess = GetaProcess("ECUSTOOL")
                If Not activeProcess Is Nothing Then
                    activeProcess.Kill()
                End If

                Application.Exit()
            End If
            cmdRefresh.Enabled = True
            cmdCapNhat.Enabled = True
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            cmdRefresh.Enabled = True
            cmdCapNhat.Enabled = True
            Me.Cursor = Cursors.Default

            Try
                ErrorLog.ErrHandle(ex, "Save", Nothing, "")
            Catch ex1 As Exception
                'Sai o thu tuc dang nhap se loi
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Reads the whole remote resource as text and takes the field before the first "|" as the
    ''' remote version. It downloads the same address into Update\ECUSTOOLUpdate.exe only when that
    ''' field is greater than Application.ProductVersion. Returns True only after that download
    ''' finishes; an empty reply, a version that is not greater, or any exception gives False.
    ''' </summary>
    Public Function CopyURLToFile(ByVal RemoteUri As String) As Boolean
        Dim strVersion As String
        Dim curDir As String = System.Reflection.Assembly.GetEntryAssembly().GetName().Name
        CopyURLToFile = False
        Try
            Using request As System.Net.WebClient = New WebClient()
                Dim response As System.IO.StreamReader
                response = New System.IO.StreamReader(request.OpenRead(RemoteUri))
                Using response
                    strVersion = response.ReadToEnd
                End Using
                If strVersion <> "" Then
                    Dim mang() As String
                    mang = Split(strVersion, "|")
                    ' Both sides are strings, so this is a text comparison, not a numeric one. If
                    ' the reply has no "|", mang(0) is the whole reply.
                    If mang(0) > Application.ProductVersion Then
                        request.DownloadFile(RemoteUri, Application.StartupPath & "\Update\ECUSTOOLUpdate.exe")
                        CopyURLToFile = True
                    End If
                End If
            End Using

        Catch ex As Exception
            CopyURLToFile = False
            Try
                ErrorLog.ErrHandle(ex, "CopyURLFile", Nothing, "")
            Catch ex1 As Exception
                'Sai o thu tuc dang nhap se loi
            End Try
        End Try
    End Function
    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefresh.Click
        ThongBaoPhienBanMoi()
    End Sub

    ''' <summary>
    ''' Shows the local and remote update dates and enables cmdCapNhat only when the remote date is
    ''' strictly later. Both dates are parsed day first. Equal dates count as already current.
    ''' </summary>
    Public Sub ThongBaoPhienBanMoi()
        Dim dCapNhat_Old As New Date
        Dim dCap_Nhat As New Date
        Dim dcnMoi As String

        Try
            Me.Cursor = Cursors.WaitCursor
            cmdRefresh.Enabled = False
            txtMsg.Text = "Phiên bản ECUSTOOL đang dùng cập nhật ngày " & myApp.lastUpdate
            dcnMoi = mdUpdateOnline.GetLastUpdate
            txtMsg.Text &= vbCrLf & "Phiên bản ECUSTOOL mới nhất cập nhật ngày " & dcnMoi
            ' An empty string from GetLastUpdate is treated as "no connection", and updating is
            ' blocked.
            If dcnMoi <> "" Then
                dCap_Nhat = myApp.StringToDate(dcnMoi, "dd/MM/yyyy")
                dCapNhat_Old = myApp.StringToDate(myApp.lastUpdate, "dd/MM/yyyy")
                If dCapNhat_Old < dCap_Nhat Then
                    cmdCapNhat.Enabled = True
                    txtMsg.Text &= vbCrLf & vbCrLf & "Lưu ý: Đóng hết các chức năng đang mở trước khi cập nhật chương trình mới"
                Else
                    txtMsg.Text &= vbCrLf & "Phiên bản bạn đang dùng là phiên bản mới nhất."
                    cmdCapNhat.Enabled = False

                End If
            Else
                txtMsg.Text &= vbCrLf & vbCrLf & "Không lấy được thông tin về phiên bản mới, hãy đảm bảo bạn đang kết nối INTERNET để thực hiện chức năng này(Kiểm tra lại máy tính của bạn có cài tường lửa(Firewall) hoặc proxy)"
                cmdCapNhat.Enabled = False
            End If
            cmdRefresh.Enabled = True
            myMouseFree()
        Catch ex As Exception
            myMouseFree()
            cmdRefresh.Enabled = True
            ' After any failure, updating stays disabled, so the user must run the check again.
            cmdCapNhat.Enabled = False
            Try
                ErrorLog.ErrHandle(ex, "ThongBaoPhienBanMoi", Me, "")
            Catch ex1 As Exception
            End Try
        End Try
    End Sub

    Private Sub frmSYS_UpdateOnline_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        myApp.checkFont()
        myApp.SetTitleFont(Me, False)
        myApp.lastUpdate = lastUpdate
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' The timer is switched off before the check runs, so each time it is enabled the
        ' automatic check happens only once.
        Timer1.Enabled = False
        ThongBaoPhienBanMoi()
    End Sub

    Private Sub frmSYS_UpdateOnline_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
    End Sub

    ''' <summary>
    ''' Returns the first process matching the name (without .exe), or Nothing when none is running;
    ''' callers test for Nothing before calling Kill.
    ''' </summary>
    Private Function GetaProcess(ByVal processname As String) As Process
        Dim theProcesses() As Process

        theProcesses = Process.GetProcessesByName(processname)
        If theProcesses.Length > 0 Then
            Return theProcesses(0)
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Restores the normal cursor after the WaitCursor set at the start of the version check.
    ''' </summary>
    Public Sub myMouseFree()
        Me.Cursor = Cursors.Default
    End Sub
End Class
