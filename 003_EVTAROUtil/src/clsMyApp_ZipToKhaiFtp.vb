' Helpers on the shared application object unpack a password-protected zip into a folder, delete a
' declaration record and its dependent rows in one transaction, and store warehouse settings under
' keys suffixed with the current company code. Other helpers upload files over FTP, check a
' table's first row against the column lengths SQL Server reports, and run queries on a second
' connection. State is shared through globals: glbConn with glbCommand, glbDataAdapter and
' glbBuilder for the main database, glbConnGSSI for the second one, and the Kho_glb fields that
' the settings load and save routines fill and read.
Imports System.IO
Imports System.Data.Common
Imports System.Data.SqlClient
Imports EVTARO.BusinessLogicLayer
Imports ICSharpCode.SharpZipLib.Zip

Partial Public Class clsMyApp
    Inherits clsMyApp_Parent

    ''' <summary>
    ''' Values start at 1, so a zero-initialized variable of this type holds no named member.
    ''' </summary>
    Enum TypeExecuteSQL
        ExecuteScalar = 1
        ExecuteNonQuery = 2
        ExecuteReturnDataset = 3
        ExecuteReturnDatatable = 4
    End Enum
    ''' <summary>
    ''' Values start at 1 here as well, so zero is not a valid member.
    ''' </summary>
    Enum MyDataType
        StringType = 1
        NumericType = 2
        DateType = 3
        NumericType0 = 4
    End Enum

#Region "Giai nen folder chưa mã hóa "


    Public Sub GiaiNenThuMuc(ByVal sFile As String, ByVal newFolder As String)
        Dim content As ZipEntry
        ' Two readers are opened on the same archive: ZipFile enumerates entries for their names,
        ' sizes and folder flags, while ZipInputStream supplies the decrypted bytes in archive
        ' order.
        Using decompressFS As New ZipInputStream(File.OpenRead(sFile))
            ' The stream reader must carry the archive's password, because it is the one that
            ' reads the encrypted entry data.
            decompressFS.Password = "ZIP_PASSWORD_PLACEHOLDER"
            Using s As New ICSharpCode.SharpZipLib.Zip.ZipFile(File.OpenRead(sFile))
                Dim i As Integer = 0
                For Each content In s
                    If Not content Is Nothing Then
                        ' The stream advances once for every enumerated entry, before any skip, so
                        ' the two readers stay on the same entry; moving this below a Continue For
                        ' would make later entries get another entry's bytes.
                        decompressFS.GetNextEntry()
                        Dim targetPath As String = GetEntryPathInFolder(newFolder, content.Name)
                        If targetPath Is Nothing Then
                            i = i + 1
                            Continue For
                        End If
                        ' An entry's folders are created first; a folder entry needs nothing more.
                        Directory.CreateDirectory(Path.GetDirectoryName(targetPath))
                        If content.IsDirectory Then
                            i = i + 1
                            Continue For
                        End If
                        Using decompressedFile As FileStream = File.Create(targetPath)
                            Dim size As Long = content.Size
                            Dim data As Byte()
                            ' The buffer is sized to the entry's uncompressed size, and the loop
                            ' below writes whatever each Read returns until it returns 0 at the
                            ' end of the entry.
                            ReDim data(size - 1)
                            While (True)
                                size = decompressFS.Read(data, 0, data.Length)
                                If size > 0 Then
                                    decompressedFile.Write(data, 0, size)
                                Else
                                    Exit While
                                End If
                            End While
                        End Using
                    End If
                    i = i + 1
                Next
            End Using
        End Using
    End Sub

    Private Function GetEntryPathInFolder(ByVal newFolder As String, ByVal entryName As String) As String
        ' The trailing underscore makes GetDirectoryName return newFolder itself when it ends with
        ' a separator. For example, "C:\Out\" becomes "C:\Out\_" and yields "C:\Out", while
        ' "C:\Out" yields "C:\".
        Dim baseDir As String = Path.GetDirectoryName(Path.GetFullPath(newFolder & "_"))
        If Not baseDir.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            baseDir = baseDir & Path.DirectorySeparatorChar
        End If
        ' The entry name is appended directly, so newFolder is expected to end with a separator.
        ' Entry "a/b.txt" under "C:\Out\" resolves to "C:\Out\a\b.txt" and passes, while
        ' "../x.txt" resolves to "C:\x.txt" and gets Nothing, so the caller skips it.
        Dim targetPath As String = Path.GetFullPath(newFolder & entryName)
        If targetPath.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase) Then
            Return targetPath
        End If
        Return Nothing
    End Function
#End Region


#Region "Delete to khai"

    'Xóa tờ khai
    Public Function DeleteToKhai(ByVal DtokhaiMDID As String, Optional ByVal IsGiaCong As Boolean = False) As Boolean
        Dim mret As Boolean = False
        Dim l_Err As Long
        Dim l_strTemp As String
        Dim l_ID As Long
        ' The ID is concatenated into the SQL below, so anything that is not a whole number
        ' returns False before a transaction starts.
        If Not Long.TryParse(DtokhaiMDID, l_ID) Then Return False
        l_strTemp = String.Empty
        Dim tran As DbTransaction
        Try
            tran = glbConn.BeginTransaction

            ' Child rows are removed before their parents. Detail tables are cleared through
            ' subqueries on their parent tables while those parent rows still exist.
            l_strTemp = l_strTemp & "DELETE DHANGMDDK WHERE [_DTOKHAIMDID] = " & DtokhaiMDID & vbCrLf
            l_strTemp = l_strTemp & "DELETE DTOKHAIMD_VNACCS WHERE [_DTOKHAIMDID] = " & DtokhaiMDID & vbCrLf
            l_strTemp = l_strTemp & "DELETE DTOKHAIMD_VNACCS2 WHERE [_DTOKHAIMDID] = " & DtokhaiMDID & vbCrLf
            l_strTemp = l_strTemp & "DELETE DChungTuBS_AMA_ChiTiet WHERE DCHUNGTUBS_AMAID IN (SELECT DCHUNGTUBS_AMAID FROM DCHUNGTUBS_AMA WHERE [_DTOKHAIMDID] = " & DtokhaiMDID & ")" & vbCrLf
            l_strTemp = l_strTemp & "DELETE DCHUNGTUBS_AMA WHERE [_DTOKHAIMDID] = " & DtokhaiMDID & vbCrLf
            l_strTemp = l_strTemp & "DELETE DChungTuKem_CHI_TIET WHERE DChungTuKemID IN (SELECT DChungTuKemID FROM DChungTuKem WHERE [_DTOKHAIMDID] = " & DtokhaiMDID & ")" & vbCrLf
            l_strTemp = l_strTemp & "DELETE DChungTuKem WHERE [_DTOKHAIMDID] = " & DtokhaiMDID & vbCrLf
            l_strTemp = l_strTemp & "DELETE DHoaDonTM_CHI_TIET WHERE DHoaDonTMID IN (SELECT DHoaDonTMID FROM DToKhaiMD_HoaDonTM WHERE [_DTOKHAIMDID] = " & DtokhaiMDID & ")" & vbCrLf
            l_strTemp = l_strTemp & "DELETE DHoaDonTM WHERE DHoaDonTMID IN (SELECT DHoaDonTMID FROM DToKhaiMD_HoaDonTM WHERE [_DTOKHAIMDID] = " & DtokhaiMDID & ")" & vbCrLf
            l_strTemp = l_strTemp & "DELETE DMsg_Out_REP WHERE ChungTuID = " & DtokhaiMDID & vbCrLf
            If IsGiaCong = True Then
                l_strTemp = l_strTemp & "DELETE CHUNG_TU_CU WHERE DNPLCU_TKID IN (SELECT DNPLCU_TKID FROM DNPLCU_TK WHERE [_DTOKHAIMDID] = " & DtokhaiMDID & ")"
                l_strTemp = l_strTemp & "DELETE DNPLCU_TK WHERE [_DTOKHAIMDID] = " & DtokhaiMDID & vbCrLf
            End If
            l_strTemp = l_strTemp & "DELETE DTOKHAIMD WHERE [_DTOKHAIMDID] = " & DtokhaiMDID & vbCrLf
            ' The audit row goes into the same batch, so it commits or rolls back together with
            ' the deletions; single quotes in glbUser are doubled for the literal.
            l_strTemp = l_strTemp & String.Format("INSERT INTO SYSUSERLOG(UserName, ThaoTac, MucViec, ChungTu, ThoiGian, GhiChu, PCName) VALUES ('{0}',N'{1}',N'{2}','{3}','{4}','','{5}')", _
                             Replace(glbUser, "'", "''"), "Xóa thông tin tờ khai", "Import dữ liệu tờ khai", _
                             DtokhaiMDID, Now, "")

            ' The whole batch runs as one command inside the transaction; a negative result from
            ' the helper rolls everything back and the function returns False.
            l_Err = SQLExecuteSQLNonQuery(l_strTemp, tran)
            If l_Err >= 0 Then
                mret = True
                tran.Commit()
            Else
                tran.Rollback()
            End If

        Catch ex As Exception
            If tran IsNot Nothing Then tran.Rollback()
            ErrHandle(ex, "DeleteToKhai", "")
        End Try

        Return mret

    End Function

#End Region

    Public Function checkDecimalNumber() As Boolean
        Try
            ' Reads the current user's decimal separator from the regional settings. True only
            ' when it is exactly "."; a different value or any read error gives False.
            Dim KH As String = RegReadRegistryK3(Microsoft.Win32.RegistryHive.CurrentUser, "Control Panel\International", "sDecimal")
            If KH <> "." Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Function SQLUpdateDatasetGetID(ByVal strSQL As String, _
                                          ByVal strTableName As String, _
                                          ByVal dsData As DataSet) As Integer
        Dim lngRows As Integer = -1
        Try
            ' The handler is attached only for the duration of this update, so that inserted rows
            ' get their new identity written back.
            AddHandler CType(glbDataAdapter, SqlDataAdapter).RowUpdated, New SqlRowUpdatedEventHandler(AddressOf SQLAdapterRowUpdatedGetID)

            'Build Insert command
            glbBuilder.Dispose()
            ' The command builder derives the insert, update and delete commands from this SELECT,
            ' so strSQL must select from strTableName and include its key.
            glbCommand.CommandText = strSQL
            glbCommand.Connection = glbConn
            glbDataAdapter.SelectCommand = glbCommand
            'Add builder to adapter and do the insert
            glbBuilder.DataAdapter = glbDataAdapter
            glbBuilder.ConflictOption = ConflictOption.OverwriteChanges
            glbBuilder.QuotePrefix = "["
            glbBuilder.QuoteSuffix = "]"
            ' Asking for the insert command makes the builder generate its commands before Update
            ' runs; the text stored in strSQL is not used afterwards.
            strSQL = glbBuilder.GetInsertCommand().CommandText
            ' Returns the number of rows the adapter saved, or -1 if an exception was reported.
            lngRows = glbDataAdapter.Update(dsData, strTableName)
        Catch ex As Exception
            ErrHandle(ex, "SQLUpdateDatasetGetID", "Table name: " & strTableName)
        Finally
            ' Removed in Finally so that later Update calls on the shared adapter do not write
            ' identities into their rows.
            RemoveHandler CType(glbDataAdapter, SqlDataAdapter).RowUpdated, New SqlRowUpdatedEventHandler(AddressOf SQLAdapterRowUpdatedGetID)
        End Try
        Return lngRows
    End Function


    ''' <summary>
    ''' Runs after each row the adapter sends. For an inserted row it writes the identity that this
    ''' connection's insert produced (@@IDENTITY) into column 0, so the first column must be the
    ''' identity. Updated and deleted rows keep their keys.
    ''' </summary>
    Private Sub SQLAdapterRowUpdatedGetID(ByVal sender As Object, ByVal e As System.Data.SqlClient.SqlRowUpdatedEventArgs)
        If e.StatementType <> StatementType.Insert Then Return
        ' The query runs on the adapter's own connection and transaction, so @@IDENTITY reflects
        ' the insert just sent for this row.
        Dim commIDENT_CURRENT As New SqlCommand("SELECT @@IDENTITY", e.Command.Connection)
        commIDENT_CURRENT.Transaction = e.Command.Transaction

        e.Row(0) = commIDENT_CURRENT.ExecuteScalar()
        ' Marks the row unchanged with the new ID as its original value, so the written key is not
        ' left pending as a change.
        e.Row.AcceptChanges()

        commIDENT_CURRENT.Dispose()

    End Sub

#Region "Thông số kho"
    Public Sub loadThongSoKho()
        Try
            ' Each setting is looked up first under its name plus the company code, for example
            ' "FiscalYear_" & "0101" gives "FiscalYear_0101". For the three fiscal values only, an
            ' empty result falls back to the per-company lookup of the plain name.
            Kho_glbFiscalFromDate = GetSYSPARA_String("FiscalFromDate_" & Key_MADNCurr)
            If Kho_glbFiscalFromDate = "" Then
                Kho_glbFiscalFromDate = GetSYSPARA_String_ByDN("FiscalFromDate", Key_MADNCurr)
            End If
            Kho_glbFiscalToDate = GetSYSPARA_String("FiscalToDate_" & Key_MADNCurr)
            If Kho_glbFiscalToDate = "" Then
                Kho_glbFiscalToDate = GetSYSPARA_String_ByDN("FiscalToDate", Key_MADNCurr)
            End If
            Kho_glbFiscalYear = GetSYSPARA_String("FiscalYear_" & Key_MADNCurr)
            If Kho_glbFiscalYear = "" Then
                Kho_glbFiscalYear = GetSYSPARA_String_ByDN("FiscalYear", Key_MADNCurr)
            End If
            ' Numeric flags are read only from the suffixed key and converted with CInt.
            Kho_glbAuto_GhiSo = CInt(GetSYSPARA_Number("Auto_GhiSo_" & Key_MADNCurr))
            Kho_glbAutoCreateSoChiTiet = CInt(GetSYSPARA_Number("AutoCreateSoChiTiet_" & Key_MADNCurr))
            Kho_glbWarning_TonKho = CInt(GetSYSPARA_Number("Warning_TonKho_" & Key_MADNCurr))
            Kho_glbUse_QuanLyKho = CInt(GetSYSPARA_Number("Use_QuanLyKho_" & Key_MADNCurr))
            Kho_glbUse_SoChiTiet = CInt(GetSYSPARA_Number("Use_SoChiTiet_" & Key_MADNCurr))
            Kho_glbTinhTriGiaRaDonGia = CInt(GetSYSPARA_Number("Use_TinhTuTriGia_" & Key_MADNCurr))
            Kho_glbAuto_TyGia = CInt(GetSYSPARA_Number("Auto_TyGia_" & Key_MADNCurr))
            Kho_glbNhieuNT = CInt(GetSYSPARA_Number("Nhieu_NgTe_" & Key_MADNCurr))
            Kho_glbNhapDonGiaXuat = CInt(GetSYSPARA_Number("Kho_NhapDonGiaXuat_" & Key_MADNCurr))
        Catch ex As Exception

        End Try
    End Sub

    Public Function saveThongSoKho() As Boolean
        Try
            ' Stays False unless all twelve writes finish without an exception.
            saveThongSoKho = False

            ' The same suffixed keys that loadThongSoKho reads are written here, so after a save
            ' its fallback lookups no longer apply to these values.
            SetSYSPARA_String("FiscalFromDate_" & Key_MADNCurr, Kho_glbFiscalFromDate)
            SetSYSPARA_String("FiscalToDate_" & Key_MADNCurr, Kho_glbFiscalToDate)
            SetSYSPARA_String("FiscalYear_" & Key_MADNCurr, Kho_glbFiscalYear)
            SetSYSPARA_Number("Auto_GhiSo_" & Key_MADNCurr, CStr(Kho_glbAuto_GhiSo))
            SetSYSPARA_Number("AutoCreateSoChiTiet_" & Key_MADNCurr, CStr(Kho_glbAutoCreateSoChiTiet))
            SetSYSPARA_Number("Warning_TonKho_" & Key_MADNCurr, CStr(Kho_glbWarning_TonKho))
            SetSYSPARA_Number("Use_QuanLyKho_" & Key_MADNCurr, CStr(Kho_glbUse_QuanLyKho))
            SetSYSPARA_Number("Use_SoChiTiet_" & Key_MADNCurr, CStr(Kho_glbUse_SoChiTiet))
            SetSYSPARA_Number("Use_TinhTuTriGia_" & Key_MADNCurr, CStr(Kho_glbTinhTriGiaRaDonGia))
            SetSYSPARA_Number("Auto_TyGia_" & Key_MADNCurr, CStr(Kho_glbAuto_TyGia))
            SetSYSPARA_Number("Nhieu_NgTe_" & Key_MADNCurr, CStr(Kho_glbNhieuNT))
            SetSYSPARA_Number("Kho_NhapDonGiaXuat_" & Key_MADNCurr, CStr(Kho_glbNhapDonGiaXuat))
            saveThongSoKho = True
        Catch ex As Exception
        End Try
    End Function
#End Region

#Region "upload to FTP"
    Public Sub UploadFile(ByVal _FileName As String, _
                  ByVal _UploadPath As String, _
                  ByVal _FTPUser As String, _
                  ByVal _FTPPass As String)

        Dim _FileInfo As New System.IO.FileInfo(_FileName)

        Dim _FtpWebRequest As System.Net.FtpWebRequest = _
        CType(System.Net.FtpWebRequest.Create(New System.Uri(_UploadPath)), System.Net.FtpWebRequest)

        _FtpWebRequest.Credentials = New System.Net.NetworkCredential(_FTPUser, _FTPPass)
        _FtpWebRequest.KeepAlive = False
        ' The timeout is 20 seconds. KeepAlive False closes the FTP control connection once the
        ' request finishes.
        _FtpWebRequest.Timeout = 20000
        _FtpWebRequest.Method = System.Net.WebRequestMethods.Ftp.UploadFile
        _FtpWebRequest.UseBinary = True
        ' The announced length is the file's size on disk; the loop below sends the file in
        ' 2048-byte chunks. A 5000-byte file goes as 2048, 2048 and 904 bytes.
        _FtpWebRequest.ContentLength = _FileInfo.Length

        Dim buffLength As Integer = 2048
        Dim buff(buffLength - 1) As Byte
        Dim contentLen As Integer

        Dim _FileStream As System.IO.FileStream = _FileInfo.OpenRead()
        Try
            Dim _Stream As System.IO.Stream = _FtpWebRequest.GetRequestStream()
            contentLen = _FileStream.Read(buff, 0, buffLength)

            Do While (contentLen <> 0)
                _Stream.Write(buff, 0, contentLen)
                contentLen = _FileStream.Read(buff, 0, buffLength)
            Loop
            _Stream.Close()
            _Stream.Dispose()
            _FileStream.Close()
            _FileStream.Dispose()
        Catch ex As Exception
            ' On failure the local file is closed and the error is passed to ErrHandle; an
            ' exception thrown by ErrHandle itself is swallowed.
            _FileStream.Close()
            Try
                ErrHandle(ex, "UploadFile", "")
            Catch ex1 As Exception
            End Try
        End Try

    End Sub
    ''' <summary>
    ''' The text of _FileName is not treated as a path; its characters become the content of the
    ''' remote file at _UploadPath.
    ''' </summary>
    Public Sub CreateFile(ByVal _FileName As String, _
                  ByVal _UploadPath As String, _
                  ByVal _FTPUser As String, _
                  ByVal _FTPPass As String)
        Dim _FtpWebRequest As System.Net.FtpWebRequest = _
        CType(System.Net.FtpWebRequest.Create(New System.Uri(_UploadPath)), System.Net.FtpWebRequest)

        _FtpWebRequest.Credentials = New System.Net.NetworkCredential(_FTPUser, _FTPPass)
        _FtpWebRequest.KeepAlive = False
        _FtpWebRequest.Timeout = 20000
        _FtpWebRequest.Method = System.Net.WebRequestMethods.Ftp.UploadFile
        _FtpWebRequest.UseBinary = True
        _FtpWebRequest.ContentLength = System.Text.Encoding.ASCII.GetByteCount(_FileName)

        Dim buffLength As Integer = 2048
        Dim buff(buffLength - 1) As Byte

        Try
            Dim _Stream As System.IO.Stream = _FtpWebRequest.GetRequestStream()
            ' The string is encoded as UTF-8 and written in one call.
            buff = System.Text.Encoding.UTF8.GetBytes(_FileName)
            Dim size As Integer = System.Text.Encoding.UTF8.GetByteCount(_FileName)
            _Stream.Write(buff, 0, (size))
            _Stream.Close()
            _Stream.Dispose()
        Catch ex As Exception
            Try
                ErrHandle(ex, "CreateFile", "")
            Catch ex1 As Exception
            End Try
        End Try

    End Sub
#End Region

#Region "truncate table"
    Public Function Check_Truncate_Data(ByVal dtTruncate As DataTable, ByVal sTableName As String) As String
        Dim kq As String
        Try
            Dim sColName As String
            ' DO_DAI holds a column's character maximum length, or its numeric precision when it
            ' has none. Single quotes in the table name are doubled.
            strSQL = "SELECT column_name,data_type,isnull(CHARACTER_MAXIMUM_LENGTH,NUMERIC_PRECISION) as DO_DAI,* FROM information_schema.columns WHERE table_name = '" & Replace(sTableName, "'", "''") & "'"
            Dim myView As DataTable = SQLOpenDataTable(strSQL, "TABLE")
            If dtTruncate.Rows.Count > 0 Then
                For Each col As DataColumn In dtTruncate.Columns
                    sColName = col.ColumnName
                    ' Only the first row is checked. A value whose text is longer than the
                    ' column's character length, or its numeric precision, counts as too long;
                    ' a max-length column (length -1) never does.
                    Dim KQ1() As DataRow = myView.Select("column_name= '" & sColName & "' AND DO_DAI >= 0 AND DO_DAI < " & Len(dtTruncate.Rows(0)(sColName) & ""))
                    If KQ1.Length > 0 Then
                        ' The result is the column name followed by the value's length. A column
                        ' TEN holding 120 characters against DO_DAI 100 returns "TEN120". The
                        ' function returns Nothing when no column is too long, when the table is
                        ' empty or when an error occurs.
                        kq = sColName & Len(dtTruncate.Rows(0)(sColName))
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
        Return kq
    End Function
#End Region
#Region "Program Connect: GSSI"

    Public Function SQLOpenDataTableGSSI(ByVal strSQL) As DataTable
        Try
            ' CommandTimeout 0 lets the query run without a time limit. Fill opens and closes
            ' glbConnGSSI itself if it is closed.
            Dim m_Da As New SqlDataAdapter(CStr(strSQL), glbConnGSSI)
            m_Da.SelectCommand.CommandTimeout = 0
            Dim m_Dt As New DataTable
            m_Da.Fill(m_Dt)

            SQLOpenDataTableGSSI = m_Dt

        Catch ex As Exception
            ErrHandle(ex, "SQLOpenDataTableGSSI", "")
            ' Callers must check for Nothing, which marks a reported failure.
            SQLOpenDataTableGSSI = Nothing
        End Try
    End Function
#End Region
    Public Function SQLExecuteGSSI(ByVal strSQL As String) As Integer
        Try
            ' ExecuteNonQuery needs glbConnGSSI to be open already, unlike the Fill call above.
            Dim m_comm As New SqlCommand(strSQL, glbConnGSSI)
            m_comm.CommandTimeout = 0
            SQLExecuteGSSI = m_comm.ExecuteNonQuery

        Catch ex As Exception
            ErrHandle(ex, "SQLExecuteGSSI", "")
            ' Failure returns -2, which cannot be confused with the -1 that ExecuteNonQuery
            ' returns for statements without a row count.
            SQLExecuteGSSI = -2
        End Try
    End Function
    Public Function SQLUpdateTableGSSI(ByVal strSQL As String, ByVal dtDL As DataTable) As Boolean
        Try
            Dim sqlBld As New SqlCommandBuilder
            Dim sqlDtA As New SqlDataAdapter(strSQL, glbConnGSSI)
            sqlDtA.SelectCommand.CommandTimeout = 0
            ' Commands are generated from strSQL's SELECT. OverwriteChanges makes updates and
            ' deletes match on the key only, so the last write wins.
            sqlBld.DataAdapter = sqlDtA
            sqlBld.ConflictOption = ConflictOption.OverwriteChanges
            sqlBld.QuotePrefix = "["
            sqlBld.QuoteSuffix = "]"
            ' Sends every added, modified and deleted row of dtDL; True means the update finished
            ' without an exception.
            sqlDtA.Update(dtDL)
            Return True

        Catch ex As Exception
            ErrHandle(ex, "SQLUpdateTable", "")
            Return False
        End Try
    End Function
End Class
