Imports EVTARO.Util

Public Class frmUpdateTeamview
#Region "--Declare Variable"
    Dim CurrentDateUpdate As DateTime
    Dim NewDateUpdate As DateTime
    ''' <summary>
    ''' This is a form-level instance, separate from the module-level myApp in mdGlobal. Inside this
    ''' class every myApp reference goes to this one, while ErrorLog reports through the module one.
    ''' </summary>
    Dim myApp As New EVTARO.Util.clsMyApp
    Dim strMsg As String
    Const TEAMVIEW_UPDATE_DOWNLOAD_FILE_SIZE As Long = 3500
    Const TEAMVIEW_URL_DOWNLOAD = "http://www.softvendor.example/TeamViewerQS.exe"
    Public Const TEAMVIEW_UPDATE_DOWNLOAD_FILE_COMPLETE = "TeamViewerQS.exe"
    Const TEAMVIEW_UPDATE_DOWNLOAD_FILE_TEMP = "TeamViewerQSTempt.exe"
#End Region
#Region "--Event"
    Private Sub btnDong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDong.Click
        Me.Close()

    End Sub
    Private Sub btnCapNhat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCapNhat.Click
        Try
            Dim myFile As New Microsoft.VisualBasic.FileIO.FileSystem

            ' The buttons stay disabled while the download runs, so it cannot be started twice or
            ' the form closed mid-call. Both the normal path and the catch re-enable them.
            cmdRefresh.Enabled = False
            cmdCapNhat.Enabled = False
            cmdDong.Enabled = False

            myMouseBusy(Me)
            txtMsg.Text = txtMsg.Text + vbCrLf & "Thực hiện download... "
            strMsg = txtMsg.Text
            lblTotalByte.Visible = True
            Dim daTai As Boolean = CopyURLToFile(TEAMVIEW_URL_DOWNLOAD)
            ' The bar jumps straight to full whether or not anything was downloaded, because no
            ' incremental progress is reported.
            ProgressBar1.Value = ProgressBar1.Maximum
            ' The updater is launched only when CopyURLToFile reported a newer version and the
            ' file exists. The form is closed first, and then the downloaded program is started
            ' with normal focus.
            If daTai AndAlso myFile.FileExists(myApp.AppStartupPath & "\Update\" & TEAMVIEW_UPDATE_DOWNLOAD_FILE_COMPLETE) Then
                '//Thực hiện chương trình update
                Me.Close()
                Shell(myApp.AppStartupPath & "\Update\" & TEAMVIEW_UPDATE_DOWNLOAD_FILE_COMPLETE, vbNormalFocus)
            End If
            cmdDong.Enabled = True
            cmdRefresh.Enabled = True
            cmdCapNhat.Enabled = True
            myMouseFree(Me)
        Catch ex As Exception
            cmdDong.Enabled = True
            cmdRefresh.Enabled = True
            cmdCapNhat.Enabled = True
            myMouseFree(Me)
            ' Errors raised while reporting an error are swallowed, so this handler never
            ' propagates an exception to the event caller.
            Try
                Call ErrorLog.ErrHandle(ex, "Save")
            Catch ex1 As Exception

            End Try

        End Try
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefresh.Click
        ThongBaoPhienBanMoi()
    End Sub
    Private Sub frmSYS_UpdateOnline_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            myApp.checkFont()
            myApp.SetTitleFont(Me, False)

        Catch ex As Exception
            Try
                Call ErrorLog.ErrHandle(ex, "BindingData")
            Catch ex1 As Exception

            End Try
        End Try
    End Sub
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' The timer is switched off before the check, so each enable of Timer1 produces exactly
        ' one call.
        Timer1.Enabled = False
        ThongBaoPhienBanMoi()
    End Sub
    Private Sub frmSYS_UpdateOnline_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown

    End Sub
#End Region
#Region "--FC"
    ''' <summary>
    ''' Thong Bao Cho Cap Nhat Khi May Tinh khong Ket Noi Voi Internet
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ThongBaoPhienBanMoi()
        Dim LastUpdate As DateTime = New DateTime()
        Dim LastUpdate2 As DateTime = New DateTime()

        Try

            ' The body only sets the wait cursor and restores it at once. The catch also
            ' re-enables cmdRefresh.
            myMouseBusy(Me)

            myMouseFree(Me)


        Catch ex As Exception
            myMouseFree(Me)
            cmdRefresh.Enabled = True
        End Try
    End Sub
    ''' <summary>
    ''' Download ve may tinh cua ban file cap nhat.
    ''' </summary>
    ''' <param name="RemoteUri">Duong dan cap nhat</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function CopyURLToFile(ByVal RemoteUri As String) As Boolean
        Dim strDocumentElement As String
        Dim valReturn As Boolean
        Dim MyReader As IO.StreamReader
        Dim wc As System.Net.WebClient
        Dim SplitArray() As String
        Dim Dim_AppName As String = Reflection.Assembly.GetEntryAssembly().GetName().Name
        valReturn = False
        Try
            wc = New System.Net.WebClient()
            Using wc
                ' The same URI is fetched twice: first read as text to check the version, then
                ' downloaded again as the file itself.
                MyReader = New IO.StreamReader(wc.OpenRead(RemoteUri))
                Using MyReader
                    strDocumentElement = MyReader.ReadToEnd()
                End Using

                ' An empty reply skips the version check, and the function returns False.
                If strDocumentElement <> "" Then
                    SplitArray = Split(strDocumentElement, "|")

                    If SplitArray(0) > Application.ProductVersion Then
                        ' The file is saved into the Update folder under Application.StartupPath,
                        ' using the same file name that btnCapNhat_Click checks for and launches.
                        wc.DownloadFile(RemoteUri, Application.StartupPath & "\Update\" & TEAMVIEW_UPDATE_DOWNLOAD_FILE_COMPLETE)
                        valReturn = True
                    End If
                End If
            End Using

        Catch ex As Exception
            ' Any failure while reading, splitting or downloading is reported and makes the result
            ' False.
            valReturn = False
            Try
                Call ErrorLog.ErrHandle(ex, "CopyURLFile")
            Catch ex1 As Exception

            End Try

        End Try
        Return valReturn
    End Function
    Private Sub myMouseFree(ByVal f As Form)
        f.Cursor = Cursors.Default
    End Sub
    Private Sub myMouseBusy(ByVal f As Form)
        f.Cursor = Cursors.WaitCursor
    End Sub
#End Region


End Class
