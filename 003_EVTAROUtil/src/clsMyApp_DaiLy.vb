' Extends clsMyApp with database helpers: keeping the menu permission tables SYSAPPMENU_USER and
' SYSAPPMENU_GROUP in step with menus, users and groups; looking up names and codes in reference
' tables; mapping combo-box positions to numbers; rounding; Base64 and key-dependent text
' encoding; and opening and querying three further SQL Server databases (K3, X3, G3). The lookups
' build their SQL in the shared strSQL field and run it through SQLOpenDataSet, SQLExecuteScalar
' and similar helpers, so each call overwrites strSQL. For each extra database the opener must run
' first. It creates the connection and sets glbIsConnnected, and outside Access mode it runs SET
' DATEFORMAT through the matching execute method. That execute method also creates the command
' object that the K3 and X3 data-set methods later reuse. Most failures are passed to ErrHandle
' and turned into empty, zero, False or Nothing results instead of being thrown.
Imports System.Windows.Forms

Partial Public Class clsMyApp
    Inherits clsMyApp_Parent

    ''' <summary>
    ''' X3 connection, replaced on each SQLOpenConnX3 call and used by SQLExecuteSQLX3 and
    ''' SQLOpenDataSetX3.
    ''' </summary>
    Public glbConnX3 As Data.Common.DbConnection
    ''' <summary>
    ''' Must hold an adapter before SQLOpenDataSetX3 runs, because that method only sets its
    ''' SelectCommand and calls Fill.
    ''' </summary>
    Public glbDataAdapterX3 As Data.Common.DbDataAdapter
    ''' <summary>
    ''' Recreated from glbConnX3 by every SQLExecuteSQLX3 call; SQLOpenDataSetX3 reuses whatever
    ''' command is stored here at that moment.
    ''' </summary>
    Public glbCommandX3 As Data.Common.DbCommand
    ''' <summary>
    ''' X3 server settings, concatenated into the connection string by SQLOpenConnX3, which uses SQL
    ''' authentication.
    ''' </summary>
    Public glbDatabaseNameX3 As String
    Public glbDatabaseUserX3 As String
    Public glbDatabasePasswordX3 As String
    Public glbDatabaseServerX3 As String
    ''' <summary>
    ''' G3 server settings, read only by SQLOpenConnG3.
    ''' </summary>
    Public glbDatabaseNameG3 As String
    Public glbDatabaseUserG3 As String
    Public glbDatabasePasswordG3 As String
    Public glbDatabaseServerG3 As String


    ''' <summary>
    ''' Returns the MenuID whose MenuCode matches menuName in upper case. A zero result yields 0,
    ''' and on an exception the message box is shown and the function returns the Long default 0.
    ''' The logic is the same as GetMenuID.
    ''' </summary>
    Private Function CheckMenu(ByVal menuName As String) As Long

        Try

            ' Menu codes are compared in upper case, and doubling quotes keeps a name such as O'K
            ' inside the SQL literal.
            strSQL = "Select MenuID From SYSAPPMENU Where MenuCode = '" & Replace(UCase(menuName), "'", "''") & "'"
            Dim MenuID As Long
            MenuID = SQLExecuteScalar(strSQL)
            If MenuID <> 0 Then

                CheckMenu = MenuID
            Else
                CheckMenu = 0
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, 0, 0)
        End Try

    End Function
    ''' <summary>
    ''' True when at least one SYSAPPMENU row has this menu as its ParentID, so the menu has
    ''' children. Any failure, including a table that cannot be read, gives False instead of an
    ''' error.
    ''' </summary>
    Public Function isMenuParent(ByVal menuID As Long) As Boolean
        Dim dtTable As Data.DataTable

        Try
            strSQL = "Select * From " & "SYSAPPMENU" & " Where " & "ParentID" & " = " & menuID
            dtTable = SQLOpenDataTable(strSQL, "SYSAPPMENU")
            If dtTable.Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Same lookup as CheckMenu: upper-cased, quote-escaped code, with 0 for no match or after an
    ''' error has been shown in a message box.
    ''' </summary>
    Private Function GetMenuID(ByVal menuName As String) As Long

        Try

            strSQL = "Select MenuID From SYSAPPMENU Where MenuCode = '" & Replace(UCase(menuName), "'", "''") & "'"
            Dim MenuID As Long
            MenuID = SQLExecuteScalar(strSQL)
            If MenuID <> 0 Then

                GetMenuID = MenuID
            Else
                GetMenuID = 0
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, 0, 0)
        End Try

    End Function

    '-----------------------------------------------------------------------------------------
    Private Sub UpdateSYSAPPMENU_USER()

        ' CheckTable is False when SYSAPPUSER has no rows, and then every user grant is cleared.
        ' Otherwise orphaned grants for removed users or menus are deleted, and only the missing
        ' menu-user pairs are added.
        If CheckTable("SYSAPPUSER") = False Then
            strSQL = "Delete from SYSAPPMENU_USER"
            SQLExecuteSQL(strSQL)
        Else
            ' Delete User was Deleted from SYSAPPMENU_USER 
            strSQL = "Delete from SYSAPPMENU_USER Where UserID not in (Select UserID From SYSAPPUSER)"
            SQLExecuteSQL(strSQL)

            ' Delete MENU was Deleted from SYSAPPMENU_USER
            strSQL = "Delete from SYSAPPMENU_USER Where MenuID not in (Select MenuID From SYSAPPMENU)"
            SQLExecuteSQL(strSQL)

            ' Insert new User to SYSAPPMENU_USER 
            strSQL = "Insert into " & "SYSAPPMENU_USER" & "(MenuID, UserID, " & "IsAccess" & ", Created, " & "Edited" & ", " & "Deleted" & ", " & "IsView" & ")" & " Select MenuID, UserID, 1,0,1,0,1 From SYSAPPMENU, SYSAPPUSER Where Not Exists (Select * From SYSAPPMENU_USER Where SYSAPPMENU_USER.MenuID = SYSAPPMENU.MenuID And SYSAPPMENU_USER.UserID = SYSAPPUSER.UserID)"
            SQLExecuteSQL(strSQL)
        End If

    End Sub
    '-----------------------------------------------------------------------------------------
    Private Sub UpdateSYSAPPMENU_GROUP()

        ' Group counterpart of UpdateSYSAPPMENU_USER: if SYSAPPUSERGROUP is empty all group grants
        ' are removed, otherwise orphans are pruned and missing menu-group pairs are added.
        If CheckTable("SYSAPPUSERGROUP") = False Then
            strSQL = "Delete from SYSAPPMENU_GROUP"
            SQLExecuteSQL(strSQL)
        Else
            ' Delete GROUP was Deleted from SYSAPPMENU_GROUP 
            strSQL = "Delete from SYSAPPMENU_GROUP Where UserGroupID not in (Select UserGroupID From SYSAPPUSERGROUP)"
            SQLExecuteSQL(strSQL)

            ' Delete MENU was Deleted from SYSAPPMENU_GROUP
            strSQL = "Delete from SYSAPPMENU_GROUP Where MenuID not in (Select MenuID From SYSAPPMENU)"
            SQLExecuteSQL(strSQL)

            ' Insert new Group to SYSAPPMENU_GROUP 
            strSQL = "Insert into " & "SYSAPPMENU_GROUP" & "(MenuID, UserGroupID, " & "IsAccess" & ", Created, " & "Edited" & ", " & "Deleted" & ", " & "IsView" & ")" & " Select MenuID, UserGroupID, 1,0,1,0,1 From SYSAPPMENU, SYSAPPUSERGROUP Where Not Exists (Select * From SYSAPPMENU_GROUP Where SYSAPPMENU_GROUP.MenuID = SYSAPPMENU.MenuID And SYSAPPMENU_GROUP.UserGroupID = SYSAPPUSERGROUP.UserGroupID)"
            SQLExecuteSQL(strSQL)
        End If

    End Sub
    ''' <summary>
    ''' Loads every row of the table only to count them, so it is True only when the table has at
    ''' least one row; an empty table gives False. TableName is inserted into the SQL unquoted.
    ''' </summary>
    Public Function CheckTable(ByVal TableName As String) As Boolean
        Dim ds As New DataSet()

        '-Check  CATUSER Table, if is exists record set TRUE and MUST is created 
        strSQL = "Select * From " & TableName
        ds = SQLOpenDataSet(strSQL, TableName)
        If ds.Tables(0).Rows.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    ' thoi gian giu cho
    Public Sub WaitSeconds(ByVal prTime As Integer)
        Dim a As Integer = 0
        Dim prPrev As Integer = CInt(Microsoft.VisualBasic.DateAndTime.Second(Microsoft.VisualBasic.DateAndTime.Now))
        ' Busy loop on the calling thread that counts changes of the clock's seconds field. prPrev
        ' starts at the current second, so each counted change is a real tick: prTime = 3 returns
        ' after 2–3 seconds. prTime = 0 returns at once.
        While 1
            ' The check runs before any polling, so prTime = 0 returns at once. prTime must be
            ' zero or more, because a counts up from 0 and a negative value is never matched.
            If a = prTime Then
                Exit While
            End If
            If Not prPrev = CInt(Microsoft.VisualBasic.DateAndTime.Second(Microsoft.VisualBasic.DateAndTime.Now)) Then
                prPrev = CInt(Microsoft.VisualBasic.DateAndTime.Second(Microsoft.VisualBasic.DateAndTime.Now))
                a = a + 1
            End If
        End While
    End Sub
    ''' <summary>
    ''' For a positive declaration ID, reads MA_HQ from that DtokhaiMD row; otherwise it uses
    ''' Key_MaHQCurr. With no matching row, Rows(0) throws, and there is no handler here.
    ''' </summary>
    Public Function getCucHQ(ByVal KEY_DTOKHAIMDID As Long) As String
        Dim strResult As String
        If KEY_DTOKHAIMDID > 0 Then
            Dim dtTmp As DataTable
            dtTmp = SQLOpenDataTable("SELECT MA_HQ FROM DtokhaiMD WHERE [_DtokhaiMDID]=" & KEY_DTOKHAIMDID, "DtokhaiMD")
            strResult = dtTmp.Rows(0)("MA_HQ")
        Else
            strResult = Key_MaHQCurr
        End If

        ' Takes characters 2–3 of the trimmed code: "X12Y" gives "12". A one-character code gives
        ' "" and a two-character code gives one character.
        getCucHQ = Mid(Trim(strResult), 2, 2)
    End Function
    ''' <summary>
    ''' Selects the item whose index equals NumberID; 0 selects the first item. A NumberID outside
    ''' 0..Count-1 leaves the selection unchanged. Example: NumberID 3 in a five-item list selects
    ''' index 3.
    ''' </summary>
    Public Sub PosComboBox(ByVal cbo As ComboBox, ByVal NumberID As Long)
        If NumberID = 0 Then cbo.SelectedIndex = 0
        For i As Long = 0 To cbo.Items.Count - 1
            If i = NumberID Then
                cbo.SelectedIndex = i : Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Both branches return SelectedIndex itself, so the result is the position, with -1 when
    ''' nothing is selected.
    ''' </summary>
    Public Function GetItemData(ByVal cbo As ComboBox) As Long
        If cbo.SelectedIndex = 0 Then
            Return 0
        Else
            Return cbo.SelectedIndex
        End If

    End Function
    ' phuong an voi cac cong ty khai sai.
    'item after PA1 on Combo box E31 will return value (+ 9)
    Public Function GetItemDataKBNPL(ByVal cbo As ComboBox) As Long

        ' Indexes 0 and 1 map to themselves, 2 and 3 to 11 and 12, and 4 and 5 back to 2 and 3.
        ' Any other index, including -1, falls through the Select and returns the Long default 0.
        Select Case cbo.SelectedIndex

            Case 0
                Return 0
            Case 1
                Return 1
            Case 2
                Return 11
            Case 3
                Return 12
            Case 4
                Return 2
            Case 5
                Return 3
        End Select

    End Function
    ''' <summary>
    ''' Resets the current code and name to the configured Key_MaHQ/Key_TenHQ; getCucHQ falls back
    ''' to Key_MaHQCurr.
    ''' </summary>
    Public Sub GetHQCurrThietLap()
        Key_MaHQCurr = Key_MaHQ
        Key_TenHQCurr = Key_TenHQ
    End Sub
    ''' <summary>
    ''' The local strSQL hides the shared field, so this call does not overwrite the SQL text held
    ''' by the other helpers.
    ''' </summary>
    Public Function SQLGetRowDtokhaiMD(ByVal Key_ToKhaiID As Long) As DataRow
        Dim strSQL As String
        strSQL = "SELECT * FROM DtokhaiMD WHERE [_DtokhaiMDID]= " & Key_ToKhaiID
        Return SQLOpenDataRow(strSQL, "DtokhaiMD")
    End Function

    ''' <summary>
    ''' Has no As clause, so it returns Object. Non-numeric input comes back unchanged. Numbers go
    ''' through checkNumber and are rounded half away from zero, so 2.5 gives 3 and -2.5 gives -3,
    ''' where banker's rounding would give 2. On error it returns Nothing.
    ''' </summary>
    Public Function myRound(ByVal dNum As Object, Optional ByVal numDecimalPlaces As Integer = 0)

        Try
            If Not IsNumeric(dNum) Then
                Return dNum
            End If
            Dim dNumx = checkNumber(dNum)
            Dim dre = Math.Round(dNumx, numDecimalPlaces, MidpointRounding.AwayFromZero)
            Return dre
        Catch ex As Exception
            ' The nested Try keeps a failure inside ErrHandle from escaping myRound.
            Try
                ErrHandle(ex, "myRound", "")
            Catch ex2 As Exception

            End Try
            Return Nothing
        End Try
    End Function
    '-----------------------------------------------------------------------------
    Public Function Get_TenCucHQ(ByVal Ma_HQ As String) As String
        ' Codes shorter than 4 characters return "". Otherwise characters 2–3 select the SCUCHQ
        ' row (for "X12Y", Ma_CUC '12'), and the name is returned with the fixed prefix.
        Dim ds As New DataSet()
        Try
            If Len(Ma_HQ) < 4 Then
                Return ""
            End If
            strSQL = "Select Ten_CUC  From SCUCHQ  Where Ma_CUC='" & Replace(Mid(Ma_HQ, 2, 2), "'", "''") & "'"
            ds = SQLOpenDataSet(strSQL, "SCUCHQ")
            If ds.Tables(0).Rows.Count > 0 Then
                ' Appending "" turns a DBNull Ten_CUC into an empty name instead of an error.
                Return "Cục Hải Quan " & ds.Tables(0).Rows(0)("Ten_CUC") & ""
            Else
                Return ""
            End If
        Catch ex As Exception
            Get_TenCucHQ = ""
            ErrHandle(ex, "Get_TenCucHQ", "")
        End Try
    End Function
    '-----------------------------------------------------------------------------
    Public Function Get_TenTinhHQ(ByVal Ma_HQ As String) As String
        ' Runs the same SCUCHQ query as Get_TenCucHQ, but without the length check and returning
        ' the bare Ten_CUC.
        Dim ds As New DataSet()
        Try

            strSQL = "Select Ten_CUC  From SCUCHQ  Where Ma_CUC='" & Replace(Mid(Ma_HQ, 2, 2), "'", "''") & "'"
            ds = SQLOpenDataSet(strSQL, "SCUCHQ")
            If ds.Tables(0).Rows.Count = 0 Then
                Return ""
            Else
                Return ds.Tables(0).Rows(0)("Ten_CUC") & ""
            End If
        Catch ex As Exception
            Get_TenTinhHQ = ""
            ErrHandle(ex, "Get_TenTinhHQ", "")
        End Try
    End Function

    '-----------------------------------------------------------------------------
    Public Function Get_TenCCHQ(ByVal Ma_HQ As String) As String
        ' Looks up the whole code in SHAIQUAN, unlike the two lookups above, which use only
        ' characters 2–3.
        Dim ds As New DataSet()
        Try

            strSQL = "Select Ten_HQ  From SHAIQUAN  Where Ma_HQ='" & Replace(Ma_HQ, "'", "''") & "'"
            ds = SQLOpenDataSet(strSQL, "SHAIQUAN")
            If ds.Tables(0).Rows.Count = 0 Then
                Return ""
            Else
                Return ds.Tables(0).Rows(0)("Ten_HQ") & ""
            End If
        Catch ex As Exception
            ErrHandle(ex, "Get_TenCCHQ", "")
            Get_TenCCHQ = ""
        End Try
    End Function
    '-----------------------------------------------------------------------------
    '-----------------------------------------------------------------------------
    Public Function Get_MaDVTByTen(ByVal Ten_DVT As String) As String
        ' Reverse lookup by unit name. If several rows share the name, whichever row the query
        ' returns first is used.
        Dim ds As New DataSet()
        Try

            strSQL = "Select Ma_DVT  From SDVT  Where Ten_DVT='" & Replace(Ten_DVT, "'", "''") & "'"
            ds = SQLOpenDataSet(strSQL, "SDVT")
            If ds.Tables(0).Rows.Count = 0 Then
                Return ""
            Else
                Return ds.Tables(0).Rows(0)("Ma_DVT") & ""
            End If
        Catch ex As Exception
            ErrHandle(ex, "Get_MaDVTByTen", "")
            Get_MaDVTByTen = ""
        End Try
    End Function
    '-----------------------------------------------------------------------------------------------------
    Public Function Get_TenNuoc(ByVal MA_NUOC As String) As String
        ' Name from country code; "" for no match or after ErrHandle reports a failure.
        Dim ds As New DataSet()
        Try

            strSQL = "Select TEN_NUOC  From SNUOC Where MA_NUOC='" & Replace(MA_NUOC, "'", "''") & "'"
            ds = SQLOpenDataSet(strSQL, "SNUOC")
            If ds.Tables(0).Rows.Count = 0 Then
                Return ""
            Else
                Return ds.Tables(0).Rows(0)("TEN_NUOC") & ""
            End If
        Catch ex As Exception
            Get_TenNuoc = ""
            ErrHandle(ex, "Get_TenNuoc", "")
        End Try
    End Function
    '-----------------------------------------------------------------------------------------------------
    Public Function Get_MaNuocByTen(ByVal TEN_NUOC As String) As String
        ' Reverse of Get_TenNuoc; if names repeat, the first row returned is used.
        Dim ds As New DataSet()
        Try

            strSQL = "Select MA_NUOC  From SNUOC Where TEN_NUOC='" & Replace(TEN_NUOC, "'", "''") & "'"
            ds = SQLOpenDataSet(strSQL, "SNUOC")
            If ds.Tables(0).Rows.Count = 0 Then
                Return ""
            Else
                Return ds.Tables(0).Rows(0)("MA_NUOC") & ""
            End If
        Catch ex As Exception
            Get_MaNuocByTen = ""
            ErrHandle(ex, "Get_MaNuocByTen", "")
        End Try
    End Function
    '-----------------------------------------------------------------------------------------------------
    Public Function Get_TenDVT(ByVal MaDVT As String) As String
        ' Unit name from Ma_DVT, the inverse of Get_MaDVTByTen.
        Dim ds As New DataSet()
        Try

            strSQL = "Select Ten_DVT From SDVT Where Ma_DVT='" & Replace(MaDVT, "'", "''") & "'"
            ds = SQLOpenDataSet(strSQL, "SDVT")
            If ds.Tables(0).Rows.Count > 0 Then
                Return ds.Tables(0).Rows(0)("Ten_DVT") & ""
            Else
                Return ""
            End If
        Catch ex As Exception
            Get_TenDVT = ""
            ErrHandle(ex, "Get_TenDVT", "")
        End Try
    End Function
    '-----------------------------------------------------------------------------
    Public Function Get_TenCK(ByVal Ma_CK As String) As String
        ' Name from SCUAKHAU by Ma_CK, with the same "" result on no match or error.
        Dim ds As New DataSet()
        Try

            strSQL = "Select Ten_CK  From SCUAKHAU Where Ma_CK='" & Replace(Ma_CK, "'", "''") & "'"
            ds = SQLOpenDataSet(strSQL, "SCUAKHAU")
            If ds.Tables(0).Rows.Count = 0 Then
                Return ""
            Else
                Return ds.Tables(0).Rows(0)("Ten_CK") & ""
            End If
        Catch ex As Exception
            Get_TenCK = ""
            ErrHandle(ex, "Get_TenCK", "")
        End Try
    End Function
    '-----------------------------------------------------------------------------------------------------
    ' ma hoa du lieu truyen vao
    Public Function Base64_StrToBase64(ByVal strOriginal As String) As String
        ' Encoding.Unicode is UTF-16 little-endian, so "ab" becomes bytes 61 00 62 00 and then
        ' "YQBiAA==". Base64_Base64ToStr decodes it with the same encoding.
        Dim b As Byte() = System.Text.Encoding.Unicode.GetBytes(strOriginal)
        Dim base64String As String = System.Convert.ToBase64String(b)
        Return base64String
    End Function
    Public Function Base64_StrToBase64_UTF8(ByVal strOriginal As String) As String
        ' UTF-8 variant: "ab" gives "YWI=". Base64_Base64ToStr reads bytes as UTF-16, so it does
        ' not reverse this method.
        Dim b As Byte() = System.Text.Encoding.UTF8.GetBytes(strOriginal)
        Dim base64String As String = System.Convert.ToBase64String(b)
        Return base64String
    End Function
    '-----------------------------------------------------------------------------------------------------
    ' giai ma du lieu nhan ve
    Public Function Base64_Base64ToStr(ByVal strBase64 As String) As String
        ' FromBase64String throws on text that is not valid Base64, and nothing here catches it.
        Dim b As Byte() = System.Convert.FromBase64String(strBase64)
        Dim originalString As String = System.Text.Encoding.Unicode.GetString(b)
        Return originalString
    End Function
    '-----------------------------------------------------------------------------------------------------
    Public Function EncodeHQ(ByVal strOriginal As String) As String
        ' Pass-through to the UTF-16 Base64 encoder; DeEncodeHQ is its inverse.
        Return Base64_StrToBase64(strOriginal)
    End Function
    '-----------------------------------------------------------------------------
    Public Function DeEncodeHQ(ByVal strOriginal As String) As String
        Return Base64_Base64ToStr(strOriginal)
    End Function
    '-----------------------------------------------------------------------------------------------------
    Public Function MaHoa(ByVal src As String, ByVal FStr As String) As String
        ' When the first ten characters of Key_MADNCurr equal the fixed value, text is only UTF-16
        ' Base64-encoded and FStr is ignored; otherwise clsMaHoa.MaHoa is used with FStr. GiaiMa
        ' makes the same test, so Key_MADNCurr must not change between encoding and decoding a
        ' value.
        If Microsoft.VisualBasic.Left(Key_MADNCurr, 10) = "3600692936" Then
            Return EncodeHQ(src)
        Else
            Return clsMaHoa.MaHoa(src, FStr)
        End If
    End Function
    Public Function GiaiMa(ByVal src As String, ByVal FStr As String) As String

        ' Mirrors MaHoa's branch: plain UTF-16 Base64 decode for the matching prefix,
        ' clsMaHoa.GiaiMa with FStr otherwise.
        If Microsoft.VisualBasic.Left(Key_MADNCurr, 10) = "3600692936" Then
            Return Base64_Base64ToStr(src)
        Else
            Return clsMaHoa.GiaiMa(src, FStr)
        End If

    End Function
    ' start: Open Connection to registry
    Public Function SQLOpenConnK3() As Boolean
        ' Builds a SQL-authenticated connection string from the K3 fields and opens it. On success
        ' it returns True, and on any failure it returns False after ErrHandle. glbIsConnnected is
        ' shared by all three openers, so it reflects only the last attempt.
        Try
            glbConnK3 = Nothing

            glbConnK3 = New SqlClient.SqlConnection
            glbConnK3.ConnectionString = "Server=" & glbDatabaseServerK3 & _
                                        ";Database=" & glbDatabaseNameK3 & _
                                        ";User ID=" & glbDatabaseUserK3 & _
                                        ";Password=" & glbDatabasePasswordK3 & _
                                        ";Trusted_Connection=False;"
            glbConnK3.Open()
            glbIsConnnected = True
            If Not isAccess Then
                ' SET DATEFORMAT ymd lasts for this connection's session, so date strings are read
                ' year-month-day. Running it through SQLExecuteSQLK3 also creates glbCommandK3,
                ' which SQLOpenDataSetK3 needs.
                SQLExecuteSQLK3("Set dateformat  ymd ")
            End If
            Return True
        Catch ex As Exception
            Try
                glbIsConnnected = False
                ' All three openers report under the name "SQLOpenConn".
                ErrHandle(ex, "SQLOpenConn", "")

            Catch ex2 As Exception
            End Try

            Return False

        End Try
    End Function
    ''' <summary>
    ''' Same steps as SQLOpenConnK3, using the X3 fields and glbConnX3.
    ''' </summary>
    Public Function SQLOpenConnX3() As Boolean
        Try
            glbConnX3 = Nothing

            glbConnX3 = New SqlClient.SqlConnection
            glbConnX3.ConnectionString = "Server=" & glbDatabaseServerX3 & _
                                        ";Database=" & glbDatabaseNameX3 & _
                                        ";User ID=" & glbDatabaseUserX3 & _
                                        ";Password=" & glbDatabasePasswordX3 & _
                                        ";Trusted_Connection=False;"
            glbConnX3.Open()
            glbIsConnnected = True
            If Not isAccess Then
                ' Besides setting the date format, this call creates glbCommandX3. Without it,
                ' SQLOpenDataSetX3 fails when it sets CommandText and returns Nothing.
                SQLExecuteSQLX3("Set dateformat  ymd ")
            End If
            Return True
        Catch ex As Exception
            Try
                glbIsConnnected = False
                ErrHandle(ex, "SQLOpenConn", "")

            Catch ex2 As Exception
            End Try

            Return False

        End Try
    End Function

    ''' <summary>
    ''' Same steps for G3. It leaves glbIsConnnected reflecting only the G3 attempt.
    ''' </summary>
    Public Function SQLOpenConnG3() As Boolean
        Try
            glbConnG3 = Nothing

            glbConnG3 = New SqlClient.SqlConnection
            glbConnG3.ConnectionString = "Server=" & glbDatabaseServerG3 & _
                                        ";Database=" & glbDatabaseNameG3 & _
                                        ";User ID=" & glbDatabaseUserG3 & _
                                        ";Password=" & glbDatabasePasswordG3 & _
                                        ";Trusted_Connection=False;"
            glbConnG3.Open()
            glbIsConnnected = True
            If Not isAccess Then
                SQLExecuteSQLG3("Set dateformat  ymd ")
            End If
            Return True
        Catch ex As Exception
            Try
                glbIsConnnected = False
                ErrHandle(ex, "SQLOpenConn", "")

            Catch ex2 As Exception
            End Try

            Return False

        End Try
    End Function
    '
    Public Function RegReadRegistryK3(ByVal Hive As Microsoft.Win32.RegistryHive, _
                ByVal Key As String, ByVal ValueName As String) As String
        ' Reads ValueName under Key in the chosen hive. Any hive not listed stays ClassesRoot. A
        ' missing key gives "", and a value that cannot be converted to String is caught and also
        ' gives "".
        Try
            Dim reghive As Microsoft.Win32.RegistryKey = _
                        Microsoft.Win32.Registry.ClassesRoot
            Dim regkey As Microsoft.Win32.RegistryKey
            Dim strval As String = ""

            Select Case Hive
                Case Microsoft.Win32.RegistryHive.ClassesRoot
                    reghive = Microsoft.Win32.Registry.ClassesRoot
                Case Microsoft.Win32.RegistryHive.CurrentConfig
                    reghive = Microsoft.Win32.Registry.CurrentConfig
                Case Microsoft.Win32.RegistryHive.CurrentUser
                    reghive = Microsoft.Win32.Registry.CurrentUser
                Case Microsoft.Win32.RegistryHive.DynData
                    reghive = Microsoft.Win32.Registry.DynData
                Case Microsoft.Win32.RegistryHive.LocalMachine
                    reghive = Microsoft.Win32.Registry.LocalMachine
                Case Microsoft.Win32.RegistryHive.PerformanceData
                    reghive = Microsoft.Win32.Registry.PerformanceData
                Case Microsoft.Win32.RegistryHive.Users
                    reghive = Microsoft.Win32.Registry.Users
            End Select

            regkey = reghive.OpenSubKey(Key)
            If Not (regkey Is Nothing) Then
                ' GetValue returns Nothing when the value name is absent, so the result is Nothing
                ' rather than "" in that case.
                strval = regkey.GetValue(ValueName)
                regkey.Close()
            End If
            Return strval
        Catch ex As Exception
            Try
                ErrHandle(ex, "RegReadRegistryK3", "")
            Catch ex2 As Exception

            End Try
            Return ""
        End Try
    End Function
    Public Function RegReadRegistryX3(ByVal Hive As Microsoft.Win32.RegistryHive, _
               ByVal Key As String, ByVal ValueName As String) As String
        ' Same behaviour as RegReadRegistryK3; only the name passed to ErrHandle differs.
        Try
            Dim reghive As Microsoft.Win32.RegistryKey = _
                        Microsoft.Win32.Registry.ClassesRoot
            Dim regkey As Microsoft.Win32.RegistryKey
            Dim strval As String = ""

            Select Case Hive
                Case Microsoft.Win32.RegistryHive.ClassesRoot
                    reghive = Microsoft.Win32.Registry.ClassesRoot
                Case Microsoft.Win32.RegistryHive.CurrentConfig
                    reghive = Microsoft.Win32.Registry.CurrentConfig
                Case Microsoft.Win32.RegistryHive.CurrentUser
                    reghive = Microsoft.Win32.Registry.CurrentUser
                Case Microsoft.Win32.RegistryHive.DynData
                    reghive = Microsoft.Win32.Registry.DynData
                Case Microsoft.Win32.RegistryHive.LocalMachine
                    reghive = Microsoft.Win32.Registry.LocalMachine
                Case Microsoft.Win32.RegistryHive.PerformanceData
                    reghive = Microsoft.Win32.Registry.PerformanceData
                Case Microsoft.Win32.RegistryHive.Users
                    reghive = Microsoft.Win32.Registry.Users
            End Select

            regkey = reghive.OpenSubKey(Key)
            If Not (regkey Is Nothing) Then
                strval = regkey.GetValue(ValueName)
                regkey.Close()
            End If
            Return strval
        Catch ex As Exception
            Try
                ErrHandle(ex, "RegReadRegistryX3", "")
            Catch ex2 As Exception

            End Try

            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Makes a fresh command on glbConnK3 for every call and keeps it in glbCommandK3. Errors write
    ''' the SQL text to the error log and go to ErrHandle, but nothing is thrown, so callers cannot
    ''' tell success from failure.
    ''' </summary>
    Public Sub SQLExecuteSQLK3(ByVal strSQL As String)

        Try

            glbCommandK3 = glbConnK3.CreateCommand
            glbCommandK3.CommandText = strSQL
            glbCommandK3.ExecuteNonQuery()
        Catch ex As Exception
            Try
                ' ghi log
                ErrorLog.WriteToErrorLog(strSQL, "SQL", "Loi SQL")
                ErrHandle(ex, "SQLExecuteSQL", "")
            Catch ex2 As Exception
            End Try

        End Try
    End Sub
    ''' <summary>
    ''' X3 counterpart; each call replaces glbCommandX3, which SQLOpenDataSetX3 later reuses.
    ''' </summary>
    Public Sub SQLExecuteSQLX3(ByVal strSQL As String)

        Try

            glbCommandX3 = glbConnX3.CreateCommand
            glbCommandX3.CommandText = strSQL
            glbCommandX3.ExecuteNonQuery()
        Catch ex As Exception
            Try
                ' ghi log
                ErrorLog.WriteToErrorLog(strSQL, "SQL", "Loi SQL")
                ErrHandle(ex, "SQLExecuteSQL", "")
            Catch ex2 As Exception
            End Try

        End Try
    End Sub
    '-----------------------------------------------------------------------------
    Public Sub SQLExecuteSQLG3(ByVal strSQL As String)

        ' G3 counterpart, with the same logging and error handling.
        Try

            glbCommandG3 = glbConnG3.CreateCommand
            glbCommandG3.CommandText = strSQL
            glbCommandG3.ExecuteNonQuery()
        Catch ex As Exception
            Try
                ' ghi log
                ErrorLog.WriteToErrorLog(strSQL, "SQL", "Loi SQL")
                ErrHandle(ex, "SQLExecuteSQL", "")
            Catch ex2 As Exception
            End Try

        End Try
    End Sub
    ''' <summary>
    ''' Reuses glbCommandK3 and glbDataAdapterK3 and fills a new DataSet with one table named
    ''' tableName. On failure it logs the SQL and returns Nothing, so callers that read Tables(0)
    ''' must check for Nothing first.
    ''' </summary>
    Public Function SQLOpenDataSetK3(ByVal SQLString As String, ByVal tableName As String) As DataSet

        Dim dsSet As New DataSet
        Try

            glbCommandK3.CommandText = SQLString
            glbCommandK3.Connection = glbConnK3
            glbDataAdapterK3.SelectCommand = glbCommandK3
            glbDataAdapterK3.Fill(dsSet, tableName)
            Return dsSet
        Catch ex As Exception
            Try
                ' ghi log
                ErrorLog.WriteToErrorLog(SQLString, "SQL", "Loi SQL")
                ErrHandle(ex, "SQLOpenDataSet", "")
            Catch ex2 As Exception
            End Try

            Return Nothing
        End Try
    End Function
    '******
    Public Function SQLOpenDataSetX3(ByVal SQLString As String, ByVal tableName As String) As DataSet

        ' X3 counterpart; it needs glbCommandX3 and glbDataAdapterX3 already set, and it returns
        ' Nothing after logging on failure.
        Dim dsSet As New DataSet
        Try

            glbCommandX3.CommandText = SQLString
            glbCommandX3.Connection = glbConnX3
            glbDataAdapterX3.SelectCommand = glbCommandX3
            glbDataAdapterX3.Fill(dsSet, tableName)
            Return dsSet
        Catch ex As Exception
            Try
                ' ghi log
                ErrorLog.WriteToErrorLog(SQLString, "SQL", "Loi SQL")
                ErrHandle(ex, "SQLOpenDataSet", "")
            Catch ex2 As Exception
            End Try

            Return Nothing
        End Try
    End Function


End Class
