''' <summary>
''' Reports an exception through the shared myApp handler, substituting a fixed connection-failure
''' message when the inner exception says the remote server could not be reached.
''' </summary>
Module ErrorLog
    ''' <summary>
    ''' Built once, when the module is first used, so it carries the glbIPServer value as it stood
    ''' at that moment.
    ''' </summary>
    Private msgErrorWebservice As String = "Không thể kết nối tới Hải quan với địa chỉ [" & myApp.glbIPServer & "] hãy kiểm tra lại" & vbCrLf & "Có thể máy tính của bạn có cài tường lửa[Fire wall] hoặc thiết lập proxy" & vbCrLf & "Hãy kiểm tra lại phần thiết lập thông số khai báo"
    Public Sub ErrHandle(ByVal ex As Exception, ByVal title As String, Optional ByVal frm As Form = Nothing, Optional ByVal MsgError As String = "")
        If Not frm Is Nothing Then
            frm.Cursor = Cursors.Default
        End If

        If Not ex.InnerException Is Nothing Then
            ' The match is on the exact inner message text, so a reworded or localized message
            ' falls through to the caller's MsgError.
            If ex.InnerException.Message = "Unable to connect to the remote server" Then
                myApp.ErrHandle(ex, title, msgErrorWebservice)
                Exit Sub
            End If
        End If

        myApp.ErrHandle(ex, title, MsgError)
    End Sub
End Module
