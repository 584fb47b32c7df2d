' Provides data-access helpers and utilities for the application class. Queries run through shared
' command, adapter and connection sets: the G3 fields declared here, plus the plain and K3 sets
' used from elsewhere in the class. Results come back as DataSets or DataTables, and any error is
' logged and turned into Nothing. The file also cleans up text values, round-trips strings through
' gzip with a length prefix, seeds three default user groups with their menu rights, loads
' declaration rows by ID, and runs one statement on a connection the caller supplies. Each
' shared-set method overwrites that set's command text and the adapter's select command, so calls
' on one set must run one after another.
Option Strict Off
Option Explicit On

Imports System
Imports System.Windows.Forms
Imports ObveDex.Format
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Math
Imports System.Drawing
Imports System.Data.OleDb
Imports System.IO
Imports System.Text
Imports Microsoft.VisualBasic.ApplicationServices
Imports Compress.ICSharpCode.SharpZipLib.Zip
Imports System.Security.Cryptography



Partial Public Class clsMyApp
    Inherits clsMyApp_Parent

#Region "get Data and update"

    '--------------------------------------------------------------------------------
    ' Các lệnh liên quan đến MS-SQL
    Public glbConnG3 As DbConnection
    ''' <summary>
    ''' The G3 methods point this command at glbConnG3 and this adapter at the command on every
    ''' call; nothing in this file assigns these fields, so they must be created before the first G3
    ''' call.
    ''' </summary>
    Public glbDataAdapterG3 As DbDataAdapter
    Public glbCommandG3 As DbCommand

    ' Tương tự như SQLOpenDataSet nhưng thêm đối số tên bảng vào
    Function SQLOpenDataSetG3(ByVal SQLString As String, ByVal tableName As String) As DataSet
        ' A new DataSet is built on each call, and Fill names its table tableName, so callers can
        ' reach it through ds.Tables(tableName) or ds.Tables(0).
        Dim ds As New DataSet
        Try
            ' Connection and select command are wired before Fill, because the adapter runs
            ' whatever command it currently holds.
            glbCommandG3.CommandText = SQLString
            glbCommandG3.Connection = glbConnG3
            glbDataAdapterG3.SelectCommand = glbCommandG3
            glbDataAdapterG3.Fill(ds, tableName)
            Return ds
        Catch ex As Exception
            Try
                ' The SQL text is logged before the exception, and the inner Try swallows any
                ' failure in logging, so a failed query always ends as Nothing rather than an
                ' exception; callers must test for Nothing.
                ErrorLog.WriteToErrorLog(SQLString, "SQL", "Loi SQL")
                ErrHandle(ex, "SQLOpenDataSet", "")
            Catch exc As Exception
            End Try
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Unlike SQLOpenDataSetG3, this fills a standalone table, converts its text before attaching
    ''' it, and then appends it to the caller's dataset. If ds already holds a table with that name,
    ''' Tables.Add throws, the error is logged, and Nothing comes back with ds unchanged.
    ''' </summary>
    Function SQLAddDataTableToDSG3(ByRef ds As DataSet, ByVal SQLString As String, ByVal tableName As String) As DataTable

        Dim dt As New DataTable(tableName)
        Try
            glbCommandG3.CommandText = SQLString
            glbCommandG3.Connection = glbConnG3
            glbDataAdapterG3.SelectCommand = glbCommandG3
            glbDataAdapterG3.Fill(dt)
            ' Conversion runs before the table is added, so the dataset only ever holds converted
            ' values.
            ConvertDataRowTCVNToUni(dt)
            ds.Tables.Add(dt)
            Return dt
        Catch ex As Exception
            Try
                ErrorLog.WriteToErrorLog(SQLString, "SQL", "Loi SQL")
                ErrHandle(ex, "SQLAddDataTableToDSG3", "")
            Catch exc As Exception
            End Try
            Return Nothing
        End Try


    End Function

    ''' <summary>
    ''' For every row, each non-null string column is passed through FontTCVN2Unicode and written
    ''' back. Columns whose names do not start with MA_ are also stripped of line breaks,
    ''' non-breaking spaces and en dashes.
    ''' </summary>
    Public Sub ConvertDataRowTCVNToUni(ByVal tableDes As DataTable)
        For Each row As DataRow In tableDes.Rows
            For Each column As DataColumn In tableDes.Columns
                Dim objValue As Object = row(column.ColumnName)
                ' The type test matches System.String by name; DBNull cells are skipped, so nulls
                ' stay null.
                If Not objValue Is DBNull.Value AndAlso column.DataType.ToString.ToLower.Contains("string") Then
                    objValue = FontTCVN2Unicode(objValue)
                    ' The prefix test is case-insensitive through ToUpper, so both MA_HANG and
                    ' ma_hang keep their characters after font conversion.
                    If Not column.ColumnName.ToUpper().StartsWith("MA_") Then
                        objValue = objValue.ToString().Replace(Chr(10).ToString(), "")
                        objValue = objValue.ToString().Replace(Chr(13).ToString(), "")
                        ' Chr maps 160 through the system ANSI code page while ChrW uses the
                        ' Unicode code point, so both forms are removed.
                        objValue = objValue.ToString().Replace(Chr(160).ToString(), "")
                        objValue = objValue.ToString().Replace(ChrW(160).ToString(), "")
                        ' The en dash is deleted, not replaced, so "A–B" becomes "AB".
                        objValue = objValue.ToString().Replace("–", "")
                    End If

                    row(column.ColumnName) = objValue
                End If
            Next
        Next
    End Sub

    ' Tương tự như SQLOpenDataSet nhưng thêm đối số tên bảng vào
    Function SQLAddDataTableToDS(ByVal ds As DataSet, ByVal SQLString As String, ByVal tableName As String) As DataTable
        ' This is the same as SQLAddDataTableToDSG3 but on the glbConn set and with no text
        ' conversion. The Finally step disposes glbDataAdapter after every call, whether it
        ' succeeded or failed.
        Dim dt As New DataTable(tableName)
        Try
            glbCommand.CommandText = SQLString
            glbCommand.Connection = glbConn
            glbDataAdapter.SelectCommand = glbCommand
            glbDataAdapter.Fill(dt)
            ds.Tables.Add(dt)
            Return dt
        Catch ex As Exception
            Try
                ErrorLog.WriteToErrorLog(SQLString, "SQL", "Loi SQL")
                ErrHandle(ex, "SQLAddDataTableToDS", "")
            Catch exc As Exception
            End Try
            Return Nothing
        Finally
            glbDataAdapter.Dispose()
        End Try
    End Function
    Function SQLAddDataTableToDSK3(ByVal ds As DataSet, ByVal SQLString As String, ByVal tableName As String) As DataTable
        ' This mirrors SQLAddDataTableToDS on the K3 set, including disposing glbDataAdapterK3 in
        ' Finally. Errors are reported under the name SQLAddDataTableToDS.
        Dim dt As New DataTable(tableName)
        Try
            glbCommandK3.CommandText = SQLString
            glbCommandK3.Connection = glbConnK3
            glbDataAdapterK3.SelectCommand = glbCommandK3
            glbDataAdapterK3.Fill(dt)
            ds.Tables.Add(dt)
            Return dt
        Catch ex As Exception
            Try
                ErrorLog.WriteToErrorLog(SQLString, "SQL", "Loi SQL")
                ErrHandle(ex, "SQLAddDataTableToDS", "")
            Catch exc As Exception
            End Try
            Return Nothing
        Finally
            glbDataAdapterK3.Dispose()
        End Try
    End Function

    ' Nếu null thì trả về 0 để tính toán cho đúng, Nếu dang Ko phai So -> return 0
    Public Function checkNumber(ByVal pr As Object) As Double
        ' Returns 0 for DBNull or any value IsNumeric rejects, so "abc" gives 0 while "12.5" gives
        ' 12.5, letting sums over nullable columns proceed.
        Try
            If IsDBNull(pr) Then
                Return 0.0
            End If

            If Not IsNumeric(pr) Then
                Return 0.0
            End If
            Return CDbl(pr)
        Catch ex As Exception
            Try
                ErrHandle(ex, "checkNumber", "")
            Catch exc As Exception
            End Try
            Return CDbl("")
        End Try
    End Function

#End Region
#Region "Kiem tra chuong trinh chay hay chua"
    ''' <summary>
    ''' GetProcessesByName matches the process name without its .exe extension, and the result is
    ''' True when at least one such process is running. Errors are logged and give False.
    ''' </summary>
    Public Function IsCheckProcess(ByVal namePro As String) As Boolean
        Dim rtValue As Boolean = False
        Try
            Dim allProcess() As System.Diagnostics.Process
            allProcess = System.Diagnostics.Process.GetProcessesByName(namePro)
            If allProcess IsNot Nothing AndAlso allProcess.Length > 0 Then
                rtValue = True
                Return rtValue
            End If
        Catch ex As Exception
            Call ErrHandle(ex, "IsCheckProcess", "")
        End Try
        Return rtValue
    End Function
#End Region

    ''' <summary>
    ''' Encodes the text as UTF-8 and gzips it. The result is a 4-byte uncompressed length in
    ''' machine byte order, followed by the compressed bytes, all as Base64. For example, "abc"
    ''' gives a length prefix of 3. Only LHCDecompress reads this layout back.
    ''' </summary>
    Function LHCCompress(ByVal data As String) As String

        Dim buffer As Byte() = UTF8Encoding.UTF8.GetBytes(data)

        Dim ms As New MemoryStream()

        ' The True argument leaves ms open, so disposing the gzip stream at End Using flushes its
        ' trailer while ms stays readable.
        Using zip As New System.IO.Compression.GZipStream(ms, System.IO.Compression.CompressionMode.Compress, True)
            zip.Write(buffer, 0, buffer.Length)
        End Using

        ' The position is rewound to 0, because writing left it at the end and Read would
        ' otherwise return nothing.
        ms.Position = 0

        Dim outStream As New MemoryStream()

        Dim compressed As Byte() = New Byte(ms.Length - 1) {}
        ms.Read(compressed, 0, compressed.Length)

        ' New Byte(n + 3) allocates n + 4 bytes: four for the length prefix, then the compressed
        ' data copied in at offset 4.
        Dim gzBuffer As Byte() = New Byte(compressed.Length + 3) {}
        System.Buffer.BlockCopy(compressed, 0, gzBuffer, 4, compressed.Length)
        System.Buffer.BlockCopy(BitConverter.GetBytes(buffer.Length), 0, gzBuffer, 0, 4)

        Return Convert.ToBase64String(gzBuffer)

    End Function
    ''' <summary>
    ''' Reverses LHCCompress: it Base64-decodes, reads the 4-byte length, gunzips the remaining
    ''' bytes into a buffer of exactly that size, and decodes it as UTF-8.
    ''' </summary>
    Function LHCDecompress(ByVal cmpData As String) As String

        Dim gzBuffer As Byte() = Convert.FromBase64String(cmpData)

        Using ms As New MemoryStream()

            Dim msgLength As Integer = BitConverter.ToInt32(gzBuffer, 0)

            ms.Write(gzBuffer, 4, gzBuffer.Length - 4)

            ' A zero length gives an empty array, so the read loop exits at once and an empty
            ' string comes back.
            Dim buffer As Byte() = New Byte(msgLength - 1) {}

            ms.Position = 0

            Using zip As New System.IO.Compression.GZipStream(ms, System.IO.Compression.CompressionMode.Decompress)
                Dim offset As Integer = 0
                Dim bytesRead As Integer
                Do
                    ' Read may return fewer bytes than asked for, so the loop keeps reading until
                    ' the stream ends or the buffer is full. If the stream ends early, the
                    ' unfilled tail stays zero bytes.
                    bytesRead = zip.Read(buffer, offset, buffer.Length - offset)
                    offset += bytesRead
                Loop While bytesRead > 0 AndAlso offset < buffer.Length
            End Using

            Return UTF8Encoding.UTF8.GetString(buffer)

        End Using


    End Function

    ''' <summary>
    ''' Delegates to ObveDex.Compression. Any exception is logged and gives "", so an empty result
    ''' can mean either a failure or empty input.
    ''' </summary>
    Public Function Compress(ByVal msg As String) As String
        Dim strResult As String
        Try
            strResult = ObveDex.Compression.Compress(msg)
        Catch ex As Exception
            ErrHandle(ex, "Compress", "")
            strResult = ""
        End Try
        Return strResult
    End Function

    ''' <summary>
    ''' This is the counterpart of Compress, with the same rule that a failure gives "".
    ''' </summary>
    Public Function DeCompress(ByVal msg As String) As String
        Dim strResult As String
        Try
            strResult = ObveDex.Compression.DeCompress(msg)
        Catch ex As Exception
            ErrHandle(ex, "DeCompress", "")
            strResult = ""
        End Try
        Return strResult
    End Function

    ''' <summary>
    ''' Pings three fixed hosts and reports offline only when all three fail. Only an exception
    ''' counts as a failure; the Boolean that Ping returns is not examined.
    ''' </summary>
    Public Function IsNetConnectOnline() As Boolean
        Dim intFail As Integer
        Dim sites() As String = {"www.google.com", "www.microsoft.com", "www.dreamincode.net"}
        intFail = 0
        For Each site As String In sites
            Try
                My.Computer.Network.Ping(site)
            Catch ex As Exception
                intFail += 1
            End Try
        Next
        If intFail = sites.Length Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Uppercases a typed character only when the global flag glbCHU_HOA is "1"; otherwise the
    ''' character passes through unchanged.
    ''' </summary>
    Public Function chuyenCHU_HOA(ByVal KeyAscii As Char) As Char
        If glbCHU_HOA = "1" Then
            Return UCase(KeyAscii)
        Else
            Return KeyAscii
        End If
    End Function

    ''' <summary>
    ''' Each of the three blocks looks up a group by its literal name. If the group is absent, it
    ''' adds a row named from a global, saves it, and reads back its UserGroupID. An existing group
    ''' keeps ID 0, so later steps grant menu rights only to groups created in this call.
    ''' </summary>
    Public Sub CreateGroupDefault()
        Dim lngAdminGroupID, lngUserGroupID, lngViewGroupID As Long
        Dim ds As DataSet
        Dim row As DataRow
        Dim dtMenu As DataTable

        If Not isAccess Then
            ' On SQL Server the N prefix keeps the Vietnamese literal as Unicode; the Access
            ' branch runs the same query without it.
            strSQL = "Select * from SYSAPPUSERGROUP where UserGroupName=N'Nhóm người quản trị'"
        Else
            strSQL = "Select * from SYSAPPUSERGROUP where UserGroupName='Nhóm người quản trị'"
        End If
        ds = SQLOpenDataSet(strSQL, "SYSAPPMENU_GROUP")
        If ds.Tables(0).Rows.Count = 0 Then
            ds.Tables(0).Rows.Add()
            row = ds.Tables(0).Rows(ds.Tables(0).Rows.Count - 1)
            row("UserGroupName") = glbTenNhomQuanTri
            row("Description") = "Nhóm quản trị hệ thống"
            ' -1 is the integer form of VB True, used for the yes/no flag columns.
            row("IsActive") = -1
            SQLUpdateDataset(strSQL, "SYSAPPMENU_GROUP", ds, False, False)
            If Not isAccess Then
                lngAdminGroupID = CLng(SQLExecuteScalar("Select UserGroupID from SYSAPPUSERGROUP where UserGroupName = N'Nhóm người quản trị'"))
            Else
                lngAdminGroupID = CLng(SQLExecuteScalar("Select UserGroupID from SYSAPPUSERGROUP where UserGroupName = 'Nhóm người quản trị'"))
            End If
        Else
            lngAdminGroupID = 0
        End If

        If Not isAccess Then
            strSQL = "Select * from SYSAPPUSERGROUP where UserGroupName=N'Nhóm người sử dụng'"
        Else
            strSQL = "Select * from SYSAPPUSERGROUP where UserGroupName='Nhóm người sử dụng'"
        End If
        ds = SQLOpenDataSet(strSQL, "SYSAPPMENU_GROUP")
        If ds.Tables(0).Rows.Count = 0 Then
            ds.Tables(0).Rows.Add()
            row = ds.Tables(0).Rows(ds.Tables(0).Rows.Count - 1)
            row("UserGroupName") = glbTenNhomSuDung
            row("Description") = "Nhóm người sử dụng chương trình"
            row("IsActive") = -1
            SQLUpdateDataset(strSQL, "SYSAPPMENU_GROUP", ds, False, False)
            If Not isAccess Then
                lngUserGroupID = CLng(SQLExecuteScalar("Select UserGroupID from SYSAPPUSERGROUP where UserGroupName = N'Nhóm người sử dụng'"))
            Else
                lngUserGroupID = CLng(SQLExecuteScalar("Select UserGroupID from SYSAPPUSERGROUP where UserGroupName = 'Nhóm người sử dụng'"))
            End If
        Else
            lngUserGroupID = 0
        End If

        If Not isAccess Then
            strSQL = "Select * from SYSAPPUSERGROUP where UserGroupName= N'Nhóm người chỉ xem'"
        Else
            strSQL = "Select * from SYSAPPUSERGROUP where UserGroupName='Nhóm người chỉ xem'"
        End If
        ds = SQLOpenDataSet(strSQL, "SYSAPPMENU_GROUP")
        If ds.Tables(0).Rows.Count = 0 Then
            ds.Tables(0).Rows.Add()
            row = ds.Tables(0).Rows(ds.Tables(0).Rows.Count - 1)
            row("UserGroupName") = glbTenNhomChiXem
            row("Description") = "Nhóm người chỉ xem chương trình"
            row("IsActive") = -1
            SQLUpdateDataset(strSQL, "SYSAPPMENU_GROUP", ds, False, False)
            If Not isAccess Then
                lngViewGroupID = CLng(SQLExecuteScalar("Select UserGroupID from SYSAPPUSERGROUP where UserGroupName = N'Nhóm người chỉ xem'"))
            Else
                lngViewGroupID = CLng(SQLExecuteScalar("Select UserGroupID from SYSAPPUSERGROUP where UserGroupName = 'Nhóm người chỉ xem'"))
            End If
        Else
            lngViewGroupID = 0
        End If

        strSQL = "Select * from SYSAPPMENU"
        dtMenu = SQLOpenDataTable(strSQL, "SYSAPPMENU")
        ' The condition 0=1 returns no rows but loads the schema, giving an empty table to append
        ' permission rows to and insert later.
        strSQL = "Select * from SYSAPPMENU_GROUP where 0=1"
        ds = SQLOpenDataSet(strSQL, "SYSAPPMENU_GROUP")
        ' The administrator group gets one row for every menu, with Edited and IsView set to -1
        ' and Created and Deleted set to 0.
        If lngAdminGroupID > 0 Then
            For i As Integer = 0 To dtMenu.Rows.Count - 1
                ds.Tables(0).Rows.Add()
                row = ds.Tables(0).Rows(ds.Tables(0).Rows.Count - 1)
                row("UserGroupID") = lngAdminGroupID
                row("MenuID") = dtMenu.Rows(i)("MenuID")
                row("IsAccess") = -1
                row("Created") = 0
                row("Edited") = -1
                row("Deleted") = 0
                row("IsView") = -1
            Next
        End If

        ' User and view-only groups get every menu except the three excluded codes. The only
        ' difference between them is that Edited is -1 for users and 0 for view-only.
        strSQL = "Select * from SYSAPPMENU where MenuCode <> 'mnuHeThong_DanhsachKH_DL' And MenuCode <> 'mnuHeThong_QuanlyNSD' And MenuCode <> 'mnuHeThong_DoiMKketnoiHQ'"
        dtMenu = SQLOpenDataTable(strSQL, "SYSAPPMENU")
        For j As Integer = 0 To dtMenu.Rows.Count - 1
            If lngUserGroupID > 0 Then
                ds.Tables(0).Rows.Add()
                row = ds.Tables(0).Rows(ds.Tables(0).Rows.Count - 1)
                row("UserGroupID") = lngUserGroupID
                row("MenuID") = dtMenu.Rows(j)("MenuID")
                row("IsAccess") = -1
                row("Created") = 0
                row("Edited") = -1
                row("Deleted") = 0
                row("IsView") = -1
            End If
            If lngViewGroupID > 0 Then
                ds.Tables(0).Rows.Add()
                row = ds.Tables(0).Rows(ds.Tables(0).Rows.Count - 1)
                row("UserGroupID") = lngViewGroupID
                row("MenuID") = dtMenu.Rows(j)("MenuID")
                row("IsAccess") = -1
                row("Created") = 0
                row("Edited") = 0
                row("Deleted") = 0
                row("IsView") = -1
            End If
        Next
        ' All accumulated permission rows are saved in one call, reusing the empty-schema query.
        SQLUpdateDataset("Select * from SYSAPPMENU_GROUP where 0=1", "SYSAPPMENU_GROUP", ds, False, False)
    End Sub

    Public Function SQLOpenDataTable_DTOKHAIMD(ByVal Key_DtokhaiMDID As Long) As DataTable
        Dim ds As New DataSet
        Try
            ' The Long ID is appended as digits, so the filter is numeric. The Catch handles only
            ' exceptions raised while building or running the query.
            Dim strQuery As String = "Select * From DTOKHAIMD Where [_DTokhaiMDID]= " & CStr(Key_DtokhaiMDID)
            Return SQLOpenDataTable(strQuery, "DTOKHAIMD")
        Catch ex As Exception
            Try
                ErrHandle(ex, "SQLOpenDataTable", "")
            Catch exc As Exception
            End Try
            Return Nothing
        End Try
    End Function

    Public Function SQLOpenDataTable_DTOKHAIMD_VNACCS(ByVal Key_DtokhaiMDID As Long) As DataTable
        Dim ds As New DataSet
        Try
            ' This is the same lookup as SQLOpenDataTable_DTOKHAIMD, against DTOKHAIMD_VNACCS.
            Dim strQuery As String = "Select * From DTOKHAIMD_VNACCS Where [_DTokhaiMDID]= " & CStr(Key_DtokhaiMDID)
            Return SQLOpenDataTable(strQuery, "DTOKHAIMD_VNACCS")
        Catch ex As Exception
            Try
                ErrHandle(ex, "SQLOpenDataTable", "")
            Catch exc As Exception
            End Try
            Return Nothing
        End Try
    End Function

    Public Function SQLOpenDataTable_DTOKHAIMD_VNACCS2(ByVal Key_DtokhaiMDID As Long) As DataTable
        Dim ds As New DataSet
        Try
            ' This is the same lookup again, against DTOKHAIMD_VNACCS2.
            Dim strQuery As String = "Select * From DTOKHAIMD_VNACCS2 Where [_DTokhaiMDID]= " & CStr(Key_DtokhaiMDID)
            Return SQLOpenDataTable(strQuery, "DTOKHAIMD_VNACCS2")
        Catch ex As Exception
            Try
                ErrHandle(ex, "SQLOpenDataTable", "")
            Catch exc As Exception
            End Try
            Return Nothing
        End Try
    End Function

    Public Function SQLOpenDataTable_DHANGMDDK(ByVal Key_DtokhaiMDID As Long) As DataTable
        Dim ds As New DataSet
        Try
            ' Returns the goods lines for one declaration, sorted by STTHANG so their order is
            ' stable.
            Return SQLOpenDataTable("SELECT * FROM DHANGMDDK WHERE [_DtokhaiMDID]=" & CStr(Key_DtokhaiMDID) & " Order By STTHANG", "DHANGMDDK")
        Catch ex As Exception
            Try
                ErrHandle(ex, "SQLOpenDataTable", "")
            Catch exc As Exception
            End Try
            Return Nothing
        End Try
    End Function

    Public Function FormStyle_Size(ByVal FRM As Form) As Form
        Dim intScreenWidth As Integer = 0
        ' The form gets a fixed 950×600 size, is centred horizontally on its screen and sits 4
        ' pixels from the top. For example, a 1366-pixel-wide screen gives Left = (1366 − 950) / 2
        ' = 208.
        intScreenWidth = Screen.GetBounds(FRM).Width
        FRM.Width = 950
        FRM.Height = 600
        FRM.Left = CInt((intScreenWidth - 950) / 2)
        FRM.Top = 4
        ' Manual start position keeps Show from overriding the Left and Top set above. The same
        ' form is returned, so the call can be chained.
        FRM.StartPosition = FormStartPosition.Manual
        Return FRM
    End Function

    ''' <summary>
    ''' Maps an old code to a new one through a table whose old field holds a delimited list.
    ''' Wrapping both the list and the value in the delimiter forces a whole-item match. For
    ''' example, with ",", the list "A01,B02" and the value "B02", ",A01,B02," LIKE "%,B02,%"
    ''' matches, but "B0" would not.
    ''' </summary>
    Public Function GetNewCodeVNACCS5(ByVal objOldValue As Object, ByVal strTableName As String, ByVal strOldFieldName As String, ByVal strNewFieldName As String, Optional ByVal strSplit As String = ",") As Object
        Dim dt As DataTable
        Dim objResult As Object = Nothing
        Dim strQuery As String = String.Empty
        Try
            If objOldValue Is Nothing Then Return Nothing
            If isAccess Then
                ' Single quotes in the value are doubled for the literal, while the table and
                ' field names are inserted as given. On Access, a null new code yields 0 instead
                ' of an empty string.
                strQuery = String.Format("SELECT TOP 1 IIF({0} IS NULL,0,{0}) as MA FROM {1} WHERE '{2}' + {3} + '{2}' LIKE '%{2}{4}{2}%'", strNewFieldName, strTableName, strSplit, strOldFieldName, objOldValue.ToString().Trim().Replace("'", "''"))
            Else
                strQuery = String.Format("SELECT TOP 1 ISNULL({0},'') as MA FROM {1} WHERE '{2}' + {3} + '{2}' LIKE N'%{2}{4}{2}%'", strNewFieldName, strTableName, strSplit, strOldFieldName, objOldValue.ToString().Trim().Replace("'", "''"))
            End If
            If String.IsNullOrEmpty(strQuery) Then Return Nothing
            dt = SQLOpenDataTable(strQuery, "Table")
            If dt.Rows.Count > 0 Then
                ' Concatenating "" turns a DBNull MA into an empty string.
                objResult = dt.Rows(0)("MA") & ""
            Else
                objResult = ""
            End If
        Catch ex As Exception
            ErrHandle(ex, "GetNewCodeVNACCS5", "")
        End Try
        ' No match, an empty code or an error all leave objResult as Nothing or "", so the
        ' original value is returned unchanged.
        If objResult Is Nothing Then
            objResult = objOldValue
        ElseIf String.IsNullOrEmpty(CStr(objResult)) Then
            objResult = objOldValue
        End If
        Return objResult
    End Function

    Public Function ReplaceAddHocCharacter(ByVal objValue As Object) As Object
        ' Applies the same character stripping as ConvertDataRowTCVNToUni, but without font
        ' conversion, to a single value. Nothing and non-string values come back as they were.
        Dim objResult As Object = New Object()
        Try
            If objValue Is Nothing Then Return objValue
            If objValue.GetType().Name.Equals("String") Then
                objResult = objValue.ToString().Replace(Chr(10).ToString(), "")
                objResult = objResult.ToString().Replace(Chr(13).ToString(), "")
                objResult = objResult.ToString().Replace(Chr(160).ToString(), "")
                objResult = objResult.ToString().Replace(ChrW(160).ToString(), "")
                objResult = objResult.ToString().Replace("–", "")
            Else
                objResult = objValue
            End If
        Catch ex As Exception
            objResult = objValue
            ErrHandle(ex, "ReplaceAddHocCharacter", "")
        End Try
        Return objResult
    End Function

    ''' <summary>
    ''' Runs strSQL on the caller's connection in the mode chosen by typeExecute. The command's
    ''' Transaction property is not touched here, so a caller working in a transaction sets it on
    ''' sqlCommand beforehand.
    ''' </summary>
    Public Function SQLExecuteWithTransaction(ByVal strSQL As String, ByVal typeExecute As clsMyApp.TypeExecuteSQL, ByVal sqlCommand As DbCommand, ByVal sqlDataAdapter As DbDataAdapter, ByVal sqlConnect As DbConnection) As Object
        Dim ds As DataSet
        Dim dt As DataTable
        Dim objResult As Object = New Object()
        ds = New DataSet()
        dt = New DataTable()
        Try
            ' A missing argument gives Nothing. This early Return still passes through Finally, so
            ' any non-null command or adapter is still disposed.
            If sqlConnect Is Nothing OrElse sqlCommand Is Nothing OrElse sqlDataAdapter Is Nothing Then
                objResult = Nothing
                Return objResult
            End If
            sqlCommand.CommandText = strSQL
            sqlCommand.Connection = sqlConnect
            Select Case typeExecute
                Case clsMyApp.TypeExecuteSQL.ExecuteScalar
                    objResult = sqlCommand.ExecuteScalar()
                Case clsMyApp.TypeExecuteSQL.ExecuteNonQuery
                    objResult = sqlCommand.ExecuteNonQuery()
                Case clsMyApp.TypeExecuteSQL.ExecuteReturnDataset
                    sqlDataAdapter.SelectCommand = sqlCommand
                    sqlDataAdapter.Fill(ds)
                    objResult = ds
                Case clsMyApp.TypeExecuteSQL.ExecuteReturnDatatable
                    sqlDataAdapter.SelectCommand = sqlCommand
                    sqlDataAdapter.Fill(dt)
                    objResult = dt
                Case Else
                    MsgBox("^ ^ chưa thực hiện.", 0, 0)
                    objResult = Nothing
            End Select
        Catch ex As Exception
            ErrorLog.WriteToErrorLog(ex.Message & vbCrLf & strSQL, ex.StackTrace, "Lỗi thực hiện truy vấn")
            ' On failure, scalar and non-query modes return -1 and table modes return Nothing. A
            ' scalar query whose real result is -1 looks the same as a failure.
            Select Case typeExecute
                Case clsMyApp.TypeExecuteSQL.ExecuteScalar
                    objResult = -1
                Case clsMyApp.TypeExecuteSQL.ExecuteNonQuery
                    objResult = -1
                Case clsMyApp.TypeExecuteSQL.ExecuteReturnDataset
                    objResult = Nothing
                Case clsMyApp.TypeExecuteSQL.ExecuteReturnDatatable
                    objResult = Nothing
                Case Else
                    MsgBox("^ ^ chưa thực hiện.", 0, 0)
                    objResult = Nothing
            End Select
        Finally
            ds = Nothing
            dt = Nothing
            ' The command and adapter passed in are disposed after every call, so callers cannot
            ' reuse them. The connection itself is left as it was.
            If sqlDataAdapter IsNot Nothing Then sqlDataAdapter.Dispose()
            If sqlCommand IsNot Nothing Then sqlCommand.Dispose()
        End Try
        Return objResult
    End Function

End Class
