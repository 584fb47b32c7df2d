Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports System.Xml
Imports Microsoft.Win32

''' <summary>
''' Settings, connection objects and helpers that every part of clsMyApp inherits.
''' </summary>
Public Class clsMyApp_Parent

#Region "Cấu hình"
    ' Thư mục chương trình; các form cập nhật tự tạo clsMyApp nên mặc định là thư mục chạy.
    Public AppStartupPath As String = Application.StartupPath
    Public Const CONFIG_FILE As String = "EUCSConfig.xml"
    ' Các nút do CreateEUCSConfig tạo ra (XPath phân biệt hoa thường).
    Public Const CONFIG_NODE_Haiquan As String = "Root/HaiQuan/"
    Public Const CONFIG_NODE_Login As String = "Root/Login/"
    Public Const CONFIG_NODE_UserInfo As String = "Root/UserInfo/"
    Public Const CONFIG_NODE_Key As String = "Root/Key/"
    Public Const CONFIG_NODE_DialUp As String = "Root/DialUp/"
    Public Const CONFIG_NODE_ECUSVAR As String = "Root/ECUSVAR/"
    Public Const CONFIG_NODE_VNACCS As String = "Root/VNACCS/"
    Public Const CONFIG_NODE_BPXL As String = "Root/BPXL/"
    Public Const Reg_Key_LocalMachine As RegistryHive = RegistryHive.LocalMachine
    Public Const Reg_Key_UserInfo As String = "UserInfo"
    Public Const Reg_Key_ECUSVAR As String = "ECUSVAR"
    Public Const Reg_Key_Login As String = "Login"
    Public Const Key_MaHoa As String = "EVTARO.Util"
    Public Const MsgDateFormat As String = "yyyy-MM-dd"
    ''' <summary>
    ''' glbTemplateXML_Path is built from Application.StartupPath, not from AppStartupPath, so
    ''' changing AppStartupPath leaves it on the startup folder. isValide_an loads
    ''' "EDI_&lt;code&gt;.xml" from this folder.
    ''' </summary>
    Public glbTemplateXML_Path As String = Application.StartupPath & "\TemplateXML"
    Public lastUpdate As String = ""
    ' CreateGroupDefault tìm lại nhóm vừa tạo theo đúng các tên này.
    Public glbTenNhomQuanTri As String = "Nhóm người quản trị"
    Public glbTenNhomSuDung As String = "Nhóm người sử dụng"
    Public glbTenNhomChiXem As String = "Nhóm người chỉ xem"
#End Region

#Region "Giá trị đọc từ tệp cấu hình"
    ''' <summary>
    ''' These String fields start as Nothing until they are assigned. VB's = treats Nothing as "",
    ''' so a test such as Key_MaDN = "" is True before loading.
    ''' </summary>
    Public Key_MaHQ, Key_TenHQ, Key_MaHQCurr, Key_TenHQCurr, Key_CUCHQ As String
    Public Key_MaDN, Key_TenDN, Key_DiaChiDNGC, Key_DTFAXDNGC As String
    Public Key_MADNCurr, Key_TenDNCurr, Key_DiaChiDNGCCurr, Key_DTFAXDNGCCurr As String
    Public Key_MaDN_TRINH_KY, Key_TenDN_TRINH_KY As String
    Public Key_EMail, Key_DT_NLH, Key_NguoiLH, Key_LaDaiLy As String
    Public Key_MA_BPXL_IDA, Key_TEN_BPXL_IDA, Key_MA_BPXL_EDA, Key_TEN_BPXL_EDA As String
    Public glbVanUser, glbUser, ProductKey As String
    Public glbDatabaseName, glbDatabaseServer, glbDatabaseUser, glbDatabasePassword As String
    Public glbDatabaseNameK3, glbDatabaseServerK3, glbDatabaseUserK3, glbDatabasePasswordK3 As String
    Public glbIPServer, glbIPServer_Webservice As String
    Public gsIsProxy, gsProxyAdd, gsProxyPort, gsProxyUser, gsProxyPassWord, gsIsProxyDefault, gsIsProxyDomain As String
    Public gsIsProxy_VNACCS, gsProxyAdd_VNACCS, gsProxyPort_VNACCS, gsProxyUser_VNACCS, gsProxyPassWord_VNACCS As String
    Public gsIsProxyDefault_VNACCS, gsIsProxyDomain_VNACCS As String
    Public glbTuDongLayIP, glbTuDongLayIP_VNACCS, glbShowHuongDanToolTip As String
    Public glbKey_INSTALL_DLL, glbKey_INSTALL_DLL_Update As String
    Public glbIsSignDigital, glbSign_Client, glbSign_Server, glbIsSignDigital_PH, glbIsTRINH_KY As String
    Public User_Code__5, ID_Number__3, Password__8, Terminal_ID__6, Terminal_access_key__16, VNACCS_SERVER_URL As String
    Public Test_User_Code__5, Test_ID_Number__3, Test_Password__8, Test_Terminal_ID__6, Test_Terminal_access_key__16 As String
    Public glbIsTaiKhoanTest_VNACCS, isGiaLap_VNACCS, glbIsSignDigital_VNACCS, glbPLUONG As String
    Public glbLAM_TRON_LUONG, glbLAM_TRON_DGIAKB, glbLAM_TRON_TRIGIA_KB, glbLAM_TRON_DGIA_TT, glbLAM_TRON_TRIGIA_TT As Integer
    Public glbLAM_TRON_DINHMUC, glbLAM_TRON_TL_HH, glbLAM_TRON_PHANBOPHI, glbLAM_TRON_KHAC, glbLamTron As Integer
    Public glbCHU_HOA, glbType_SEND, isShowHSList As String
    Public glbSend_TypeData As Integer
    Public glbVanUser_TRINH_KY, glbVanPassword_TRINH_KY As String
    Public glbIsFontUnicode_FormTitle, glbIsFontUnicodeTCVN3_FormTitle As Boolean
    Public glbIsFontUnicode_ToolTip, glbIsFontUnicodeTCVN3_ToolTip As Boolean
    ' Thông số kho
    Public Kho_glbFiscalFromDate, Kho_glbFiscalToDate, Kho_glbFiscalYear As String
    Public Kho_glbAuto_GhiSo, Kho_glbAutoCreateSoChiTiet, Kho_glbWarning_TonKho, Kho_glbUse_QuanLyKho As Integer
    Public Kho_glbUse_SoChiTiet, Kho_glbTinhTriGiaRaDonGia, Kho_glbAuto_TyGia, Kho_glbNhieuNT, Kho_glbNhapDonGiaXuat As Integer
#End Region

#Region "Kết nối CSDL (do chương trình gọi thư viện truyền vào)"
    Public glbConn As DbConnection
    Public glbCommand As DbCommand
    Public glbDataAdapter As DbDataAdapter
    Public glbBuilder As DbCommandBuilder
    Public glbConnK3 As DbConnection
    Public glbCommandK3 As DbCommand
    Public glbDataAdapterK3 As DbDataAdapter
    Public glbConnGSSI As SqlConnection
    Public glbIsConnnected As Boolean
    ''' <summary>
    ''' checkRunAccess returns this flag and shows a "full version required" message when it is
    ''' True.
    ''' </summary>
    Public isAccess As Boolean
    Public strSQL As String

    ''' <summary>
    ''' Fills a new DataSet through the shared glbCommand and glbDataAdapter, which must already
    ''' exist and belong to the same provider as glbConn. Each call overwrites glbCommand's text and
    ''' connection and the adapter's SelectCommand.
    ''' </summary>
    Public Function SQLOpenDataSet(ByVal SQLString As String, ByVal tableName As String) As DataSet
        Dim dsSet As New DataSet
        Try
            glbCommand.CommandText = SQLString
            glbCommand.Connection = glbConn
            glbDataAdapter.SelectCommand = glbCommand
            glbDataAdapter.Fill(dsSet, tableName)
            Return dsSet
        Catch ex As Exception
            ' Logging and the error dialog are wrapped so that a failure inside them still ends in
            ' Return Nothing instead of escaping to the caller.
            Try
                ' ghi log
                ErrorLog.WriteToErrorLog(SQLString, "SQL", "Loi SQL")
                ErrHandle(ex, "SQLOpenDataSet", "")
            Catch ex2 As Exception
            End Try
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Tables(0) is the first result set; a batch that returns several sets yields extra tables
    ''' that are ignored here.
    ''' </summary>
    Public Function SQLOpenDataTable(ByVal SQLString As String, ByVal tableName As String) As DataTable
        Dim dsSet As DataSet = SQLOpenDataSet(SQLString, tableName)
        If dsSet Is Nothing Then Return Nothing
        Return dsSet.Tables(0)
    End Function

    ''' <summary>
    ''' The first row, or Nothing when there is none or the query fails.
    ''' </summary>
    Public Function SQLOpenDataRow(ByVal SQLString As String, ByVal tableName As String) As DataRow
        Dim dt As DataTable = SQLOpenDataTable(SQLString, tableName)
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return Nothing
        Return dt.Rows(0)
    End Function

    ''' <summary>
    ''' Failures are logged and shown but not reported back, so the caller cannot tell whether the
    ''' statement ran.
    ''' </summary>
    Public Sub SQLExecuteSQL(ByVal SQLString As String)
        Try
            glbCommand.CommandText = SQLString
            glbCommand.Connection = glbConn
            glbCommand.ExecuteNonQuery()
        Catch ex As Exception
            Try
                ErrorLog.WriteToErrorLog(SQLString, "SQL", "Loi SQL")
                ErrHandle(ex, "SQLExecuteSQL", "")
            Catch ex2 As Exception
            End Try
        End Try
    End Sub

    Public Function SQLExecuteScalar(ByVal SQLString As String) As Object
        Try
            glbCommand.CommandText = SQLString
            glbCommand.Connection = glbConn
            ' ExecuteScalar gives Nothing when the query returns no rows and DBNull when the first
            ' cell is null, so Nothing here may mean either no rows or a failure.
            Return glbCommand.ExecuteScalar()
        Catch ex As Exception
            Try
                ErrorLog.WriteToErrorLog(SQLString, "SQL", "Loi SQL")
                ErrHandle(ex, "SQLExecuteScalar", "")
            Catch ex2 As Exception
            End Try
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs the statement inside tran; the affected row count, or -1 when it fails.
    ''' </summary>
    Public Function SQLExecuteSQLNonQuery(ByVal SQLString As String, ByVal tran As DbTransaction) As Long
        Try
            ' A fresh command from glbConn is used instead of glbCommand, so this leaves the
            ' shared command's text untouched; tran must have been begun on glbConn.
            Dim cmd As DbCommand = glbConn.CreateCommand
            cmd.CommandText = SQLString
            cmd.Transaction = tran
            ' For statements other than INSERT, UPDATE and DELETE, ExecuteNonQuery itself returns
            ' -1, the same value this method returns on failure.
            Return cmd.ExecuteNonQuery()
        Catch ex As Exception
            Try
                ErrorLog.WriteToErrorLog(SQLString, "SQL", "Loi SQL")
                ErrHandle(ex, "SQLExecuteSQLNonQuery", "")
            Catch ex2 As Exception
            End Try
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Saves the changes of dsData's table through glbBuilder. Every caller passes False for both
    ''' flags, and nothing here depends on them.
    ''' </summary>
    Public Function SQLUpdateDataset(ByVal SQLString As String, ByVal strTableName As String, ByVal dsData As DataSet, ByVal blnFlag1 As Boolean, ByVal blnFlag2 As Boolean) As Boolean
        Try
            glbCommand.CommandText = SQLString
            glbCommand.Connection = glbConn
            ' The command builder derives the INSERT, UPDATE and DELETE commands from this SELECT.
            ' It must read the same table as dsData's rows and include its key columns, or update
            ' and delete commands cannot be generated.
            glbDataAdapter.SelectCommand = glbCommand
            glbBuilder.DataAdapter = glbDataAdapter
            ' RefreshSchema drops commands built for an earlier SELECT; without it, a previous
            ' call's table commands could be reused for this one.
            glbBuilder.RefreshSchema()
            ' Update sends each Added, Modified and Deleted row and, on success, marks the rows
            ' unchanged. A second call with the same DataSet then writes nothing.
            glbDataAdapter.Update(dsData, strTableName)
            Return True
        Catch ex As Exception
            Try
                ErrorLog.WriteToErrorLog(SQLString, "SQL", "Loi SQL")
                ErrHandle(ex, "SQLUpdateDataset", "Table name: " & strTableName)
            Catch ex2 As Exception
            End Try
            Return False
        End Try
    End Function
#End Region

    Public Function getContentFileXML(ByVal strPath As String) As XmlDocument
        Dim doc As New XmlDocument
        ' There is no Try here, so a missing file or malformed XML throws to the caller, as in
        ' isValide_an, where its own Catch reports it.
        doc.Load(strPath)
        Return doc
    End Function

    Public Sub ErrHandle(ByVal ex As Exception, ByVal title As String, ByVal strMessage As String)
        Dim f As New frmErrHandle
        f.msgError = strMessage
        f.ex = ex
        If title <> "" Then f.Text = title
        ' The cast requires Me to be a clsMyApp; on a plain clsMyApp_Parent instance it throws
        ' InvalidCastException before the dialog opens. ShowDialog blocks until the user closes
        ' the form.
        DirectCast(Me, clsMyApp).SetTitleFont(f)
        f.ShowDialog()
    End Sub

#Region "Font tiếng Việt"
    ' Bảng TCVN3 (ABC): ký tự thứ i của TCVN3_CHARS là mã TCVN3 (mỗi byte viết thành một ký tự) của
    ' ký tự thứ i trong UNICODE_CHARS. TCVN3 chỉ có chữ hoa cho Ă Â Ê Ô Ơ Ư Đ; chữ hoa có dấu dùng mã
    ' của chữ thường tương ứng.
    Private Const UNICODE_CHARS As String = "ĂÂÊÔƠƯĐăâêôơưđàảãáạằẳẵắặầẩẫấậèẻẽéẹềểễếệìỉĩíịòỏõóọồổỗốộờởỡớợùủũúụừửữứựỳỷỹýỵ"
    ''' <summary>
    ''' Both strings must keep equal length and the same order, because each conversion maps a
    ''' character by its position; inserting one character shifts every later mapping.
    ''' </summary>
    Private Const TCVN3_CHARS As String = "¡¢£¤¥¦§¨©ª«¬­®µ¶·¸¹»¼½¾ÆÇÈÉÊËÌÎÏÐÑÒÓÔÕÖ×ØÜÝÞßáâãäåæçèéêëìíîïñòóôõö÷øùúûüýþ"

    Public Function FontUnicode2TCVN(ByVal strText As String) As String
        Dim sb As New StringBuilder
        For Each c As Char In strText
            Dim idx As Integer = UNICODE_CHARS.IndexOf(c)
            ' The fallback lowercases the character and searches only from index 14, past the
            ' seven uppercase and seven lowercase base letters, so it looks only in the lowercase
            ' accented part. Example: "Ấ" is not in the table, becomes "ấ", and takes that entry's
            ' TCVN3 code. A character found by neither search, such as "A", is copied unchanged.
            If idx < 0 Then idx = UNICODE_CHARS.IndexOf(Char.ToLower(c), 14)
            sb.Append(If(idx < 0, c, TCVN3_CHARS(idx)))
        Next
        Return sb.ToString
    End Function

    Public Function FontTCVN2Unicode(ByVal strText As String) As String
        Dim sb As New StringBuilder
        For Each c As Char In strText
            ' The table holds only lowercase accented forms, so the reverse lookup gives
            ' lowercase: "Ấ" converted to TCVN3 and back returns "ấ". The seven uppercase base
            ' letters, such as "Ă", come back unchanged.
            Dim idx As Integer = TCVN3_CHARS.IndexOf(c)
            sb.Append(If(idx < 0, c, UNICODE_CHARS(idx)))
        Next
        Return sb.ToString
    End Function

    Public Function FontUnicode2Unsigned(ByVal strText As String) As String
        Dim sb As New StringBuilder
        ' FormD splits each accented letter into its base letter plus combining marks. Dropping
        ' the NonSpacingMark characters leaves the base letters, so "Việt" becomes "Viet".
        For Each c As Char In strText.Normalize(NormalizationForm.FormD)
            If CharUnicodeInfo.GetUnicodeCategory(c) <> UnicodeCategory.NonSpacingMark Then sb.Append(c)
        Next
        ' đ and Đ have no decomposition, so they survive the mark removal and are replaced here;
        ' FormC then recomposes any remaining sequences. Example: "Đà" becomes "Da".
        Return sb.ToString.Replace("đ", "d").Replace("Đ", "D").Normalize(NormalizationForm.FormC)
    End Function
#End Region

End Class
