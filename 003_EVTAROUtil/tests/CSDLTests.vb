Imports EVTARO.Util
Imports Mono.Data.Sqlite

''' <summary>
''' The database calls, on a SQLite connection handed in as a caller would (SQL Server can't
''' run here). isAccess is set where the given SQL has an Access branch.
''' </summary>
Public Class CSDLTests
    Implements IDisposable
    Private ReadOnly conn As New SqliteConnection("Data Source=" & Path.Combine(ThuMucTam(), "ecus.db"))
    Private ReadOnly app As New clsMyApp

    Public Sub New()
        conn.Open()
        app.glbConn = conn
        app.glbCommand = conn.CreateCommand()
        app.glbDataAdapter = New SqliteDataAdapter()
        app.glbBuilder = New SqliteCommandBuilder()
        Chay("CREATE TABLE SYSPARA(ID INTEGER PRIMARY KEY AUTOINCREMENT, Code TEXT, DNCODE TEXT, ECUSString TEXT, ECUSNumber REAL);
              CREATE TABLE SYSAPPMENU(MenuID INTEGER PRIMARY KEY AUTOINCREMENT, MenuName TEXT, MenuForm TEXT, ParentID INTEGER, MenuCode TEXT COLLATE NOCASE, MenuBar TEXT);
              CREATE TABLE SYSAPPUSER(UserID INTEGER PRIMARY KEY, UserName TEXT);
              CREATE TABLE SYSAPPUSERGROUP(UserGroupID INTEGER PRIMARY KEY AUTOINCREMENT, UserGroupName TEXT, Description TEXT, IsActive INTEGER);
              CREATE TABLE SYSAPPMENU_USER(ID INTEGER PRIMARY KEY AUTOINCREMENT, MenuID INTEGER, UserID INTEGER, IsAccess INTEGER, Created INTEGER, Edited INTEGER, Deleted INTEGER, IsView INTEGER);
              CREATE TABLE SYSAPPMENU_GROUP(ID INTEGER PRIMARY KEY AUTOINCREMENT, MenuID INTEGER, UserGroupID INTEGER, IsAccess INTEGER, Created INTEGER, Edited INTEGER, Deleted INTEGER, IsView INTEGER);
              CREATE TABLE SCUCHQ(Ma_CUC TEXT, Ten_CUC TEXT); INSERT INTO SCUCHQ VALUES('18', 'Bắc Ninh');
              CREATE TABLE SHAIQUAN(Ma_HQ TEXT, Ten_HQ TEXT); INSERT INTO SHAIQUAN VALUES('18A1', 'Chi cục HQ Bắc Ninh');
              CREATE TABLE SDVT(Ma_DVT TEXT, Ten_DVT TEXT); INSERT INTO SDVT VALUES('KGM', 'Kilôgam');
              CREATE TABLE SNUOC(MA_NUOC TEXT, TEN_NUOC TEXT); INSERT INTO SNUOC VALUES('VN', 'Việt Nam');
              CREATE TABLE SCUAKHAU(Ma_CK TEXT, Ten_CK TEXT); INSERT INTO SCUAKHAU VALUES('VNHPH', 'Cảng Hải Phòng');
              CREATE TABLE DTOKHAIMD(_DTokhaiMDID INTEGER PRIMARY KEY, MA_HQ TEXT); INSERT INTO DTOKHAIMD VALUES(5, 'X18Y');
              CREATE TABLE DTOKHAIMD_VNACCS(_DTokhaiMDID INTEGER, SO_TK TEXT); INSERT INTO DTOKHAIMD_VNACCS VALUES(5, '1001');
              CREATE TABLE DTOKHAIMD_VNACCS2(_DTokhaiMDID INTEGER, SO_TK TEXT); INSERT INTO DTOKHAIMD_VNACCS2 VALUES(5, '1002');
              CREATE TABLE DHANGMDDK(_DtokhaiMDID INTEGER, STTHANG INTEGER, MA_HANG TEXT);
              INSERT INTO DHANGMDDK VALUES(5, 2, 'H2'); INSERT INTO DHANGMDDK VALUES(5, 1, 'H1'); INSERT INTO DHANGMDDK VALUES(6, 1, 'K');")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        conn.Close()
    End Sub

    Private Function Chay(ByVal sql As String) As Object
        Using cmd As New SqliteCommand(sql, conn)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    <Fact>
    Public Sub SYSPARA_DocGhiChungVaTheoDoanhNghiep()
        Assert.Equal("", app.GetSYSPARA_String("ThuMuc"))
        Assert.Equal(0.0, app.GetSYSPARA_Number("SoLan"))
        app.SetSYSPARA_String("ThuMuc", "C:\ECUS")
        app.SetSYSPARA_String("ThuMuc", "D:\ECUS's")
        app.SetSYSPARA_Number("SoLan", "3.5")
        Assert.Equal("D:\ECUS's", app.GetSYSPARA_String("ThuMuc"))
        Assert.Equal(3.5, app.GetSYSPARA_Number("SoLan"))
        Assert.Equal(1L, Chay("SELECT COUNT(*) FROM SYSPARA WHERE Code='ThuMuc'"))

        app.SetSYSPARA_String_ByDN("NamTC", "2024", "DN1")
        app.SetSYSPARA_String_ByDN("NamTC", "2025", "DN2")
        app.SetSYSPARA_Number_ByDN("Muc", "7", "DN1")
        Assert.Equal("2024", app.GetSYSPARA_String_ByDN("NamTC", "DN1"))
        Assert.Equal("2025", app.GetSYSPARA_String_ByDN("NamTC", "DN2"))
        Assert.Equal("", app.GetSYSPARA_String_ByDN("NamTC", "DN3"))
        Assert.Equal(7.0, app.GetSYSPARA_Number_ByDN("Muc", "DN1"))
        Assert.Equal(0.0, app.GetSYSPARA_Number_ByDN("Muc", "DN2"))
    End Sub

    <Fact>
    Public Sub ThongSoKho_LuuVaNapTheoDoanhNghiep()
        app.Key_MADNCurr = "DN1"
        app.SetSYSPARA_String_ByDN("FiscalYear", "2023", "DN1")
        app.SetSYSPARA_String("FiscalFromDate_DN1", "01/01/2024")
        app.loadThongSoKho()
        Assert.Equal("2023", app.Kho_glbFiscalYear)
        Assert.Equal("01/01/2024", app.Kho_glbFiscalFromDate)
        Assert.Equal(0, app.Kho_glbAuto_GhiSo)

        app.Kho_glbFiscalYear = "2024"
        app.Kho_glbAuto_GhiSo = 1
        app.Kho_glbNhapDonGiaXuat = 2
        Assert.True(app.saveThongSoKho())
        Dim app2 As New clsMyApp With {.glbConn = conn, .glbCommand = conn.CreateCommand(), .glbDataAdapter = New SqliteDataAdapter(),
                                       .glbBuilder = New SqliteCommandBuilder(), .Key_MADNCurr = "DN1"}
        app2.loadThongSoKho()
        Assert.Equal("2024", app2.Kho_glbFiscalYear)
        Assert.Equal(1, app2.Kho_glbAuto_GhiSo)
        Assert.Equal(2, app2.Kho_glbNhapDonGiaXuat)
        Assert.Equal(0, app2.Kho_glbWarning_TonKho)
    End Sub

    <Fact>
    Public Sub TraCuuTenVaToKhai()
        Assert.Equal("Cục Hải Quan Bắc Ninh", app.Get_TenCucHQ("X18A"))
        Assert.Equal("", app.Get_TenCucHQ("X18"))
        Assert.Equal("Bắc Ninh", app.Get_TenTinhHQ("X18A"))
        Assert.Equal("Chi cục HQ Bắc Ninh", app.Get_TenCCHQ("18A1"))
        Assert.Equal("", app.Get_TenCCHQ("O'Hare"))
        Assert.Equal("KGM", app.Get_MaDVTByTen("Kilôgam"))
        Assert.Equal("Kilôgam", app.Get_TenDVT("KGM"))
        Assert.Equal("Việt Nam", app.Get_TenNuoc("VN"))
        Assert.Equal("VN", app.Get_MaNuocByTen("Việt Nam"))
        Assert.Equal("Cảng Hải Phòng", app.Get_TenCK("VNHPH"))
        Assert.Equal("", app.Get_TenCK("KHONG"))

        Assert.Equal("18", app.getCucHQ(5))
        app.Key_MaHQCurr = "Z34B"
        Assert.Equal("34", app.getCucHQ(0))
        Assert.Equal("X18Y", app.SQLOpenDataTable_DTOKHAIMD(5).Rows(0)("MA_HQ"))
        Assert.Equal("X18Y", app.SQLGetRowDtokhaiMD(5)("MA_HQ"))
        Assert.Null(app.SQLGetRowDtokhaiMD(9))
        Assert.Equal("1001", app.SQLOpenDataTable_DTOKHAIMD_VNACCS(5).Rows(0)("SO_TK"))
        Assert.Equal("1002", app.SQLOpenDataTable_DTOKHAIMD_VNACCS2(5).Rows(0)("SO_TK"))
        Assert.Equal({"H1", "H2"}, app.SQLOpenDataTable_DHANGMDDK(5).Rows.Cast(Of DataRow).Select(Function(r) r("MA_HANG")))
    End Sub

    Private Function MenuForm(ByVal coThuCong As Boolean) As Form
        Dim heThong As New ToolStripMenuItem("Hệ thống") With {.Name = "mnuHeThong"}
        Dim troGiup As New ToolStripMenuItem("Trợ giúp") With {.Name = "mnu1Hepl", .Tag = "mnuHeThong"}
        heThong.DropDownItems.Add(troGiup)
        heThong.DropDownItems.Add(New ToolStripSeparator)
        troGiup.DropDownItems.Add(New ToolStripMenuItem("Nhóm") With {.Name = "mnuHeThong_QuanlyNSD", .Tag = "mnu1Hepl"})
        If coThuCong Then
            Dim thuCong As New ToolStripMenuItem("Thủ công") With {.Name = "mnuThuCong"}
            troGiup.DropDownItems.Add(thuCong)
            ' The fourth level, two items under a third-level one.
            thuCong.DropDownItems.Add(New ToolStripMenuItem("Nhập") With {.Name = "mnuThuCong_Nhap", .Tag = "mnuThuCong"})
            thuCong.DropDownItems.Add(New ToolStripMenuItem("Xem") With {.Name = "mnuThuCong_Xem", .Tag = "mnuThuCong"})
        End If
        Dim frm As New Form
        Dim menu As New MenuStrip
        menu.Items.Add(heThong)
        frm.Controls.Add(menu)
        Return frm
    End Function

    <Fact>
    Public Sub insertMenu_DongBoMenuVaQuyen()
        app.isAccess = True
        Chay("INSERT INTO SYSAPPUSER VALUES(1, 'admin'); INSERT INTO SYSAPPUSERGROUP(UserGroupName) VALUES('Nhóm A');")
        app.insertMenu(MenuForm(True))
        app.insertMenu(MenuForm(True))
        Dim dt As DataTable = app.SQLOpenDataTable("SELECT * FROM SYSAPPMENU ORDER BY MenuID", "SYSAPPMENU")
        Assert.Equal({"mnuHeThong|0|", "mnu1Hepl|1|ToolHelp", "mnuHeThong_QuanlyNSD|2|", "mnuThuCong|0|", "mnuThuCong_Nhap|4|", "mnuThuCong_Xem|4|"},
                     dt.Rows.Cast(Of DataRow).Select(Function(r) r("MenuCode") & "|" & r("ParentID") & "|" & r("MenuBar")))
        Assert.True(app.isMenuParent(1))
        Assert.False(app.isMenuParent(3))
        Assert.Equal(6L, Chay("SELECT COUNT(*) FROM SYSAPPMENU_USER WHERE UserID=1"))
        Assert.Equal(6L, Chay("SELECT COUNT(*) FROM SYSAPPMENU_GROUP"))
        ' A user or group added later gets its rights at the next sync.
        Chay("INSERT INTO SYSAPPUSER VALUES(2, 'nsd2'); INSERT INTO SYSAPPUSERGROUP(UserGroupName) VALUES('Nhóm B');")
        app.insertMenu(MenuForm(True))
        Assert.Equal(6L, Chay("SELECT COUNT(*) FROM SYSAPPMENU_USER WHERE UserID=2"))
        Assert.Equal(6L, Chay("SELECT COUNT(*) FROM SYSAPPMENU_GROUP WHERE UserGroupID=2"))
        Assert.Equal(12L, Chay("SELECT COUNT(*) FROM SYSAPPMENU_USER"))

        ' A menu gone from the form is deleted with its rights.
        app.insertMenu(MenuForm(False))
        Assert.Equal(0L, Chay("SELECT COUNT(*) FROM SYSAPPMENU WHERE MenuCode LIKE 'mnuThuCong%'"))
        Assert.Equal(6L, Chay("SELECT COUNT(*) FROM SYSAPPMENU_USER"))
        ' Without users or groups no rights are kept.
        Chay("DELETE FROM SYSAPPUSER; DELETE FROM SYSAPPUSERGROUP;")
        Assert.False(app.CheckTable("SYSAPPUSER"))
        app.insertMenu(MenuForm(False))
        Assert.Equal(0L, Chay("SELECT COUNT(*) FROM SYSAPPMENU_USER"))
        Assert.Equal(0L, Chay("SELECT COUNT(*) FROM SYSAPPMENU_GROUP"))
    End Sub

    <Fact>
    Public Sub CreateGroupDefault_BaNhomVaQuyenMotLan()
        app.isAccess = True
        app.insertMenu(MenuForm(True))
        app.CreateGroupDefault()
        app.CreateGroupDefault()
        Assert.Equal({"Nhóm người quản trị", "Nhóm người sử dụng", "Nhóm người chỉ xem"},
                     app.SQLOpenDataTable("SELECT * FROM SYSAPPUSERGROUP ORDER BY UserGroupID", "G").Rows.Cast(Of DataRow).Select(Function(r) r("UserGroupName")))
        Dim quyen As String = String.Join(",", app.SQLOpenDataTable("SELECT UserGroupID, COUNT(*) AS N, SUM(Edited) AS E FROM SYSAPPMENU_GROUP GROUP BY UserGroupID", "Q").
                                         Rows.Cast(Of DataRow).Select(Function(r) r("UserGroupID") & ":" & r("N") & ":" & r("E")))
        ' The admin group may edit every menu; users and viewers get all but mnuHeThong_QuanlyNSD, viewers read only.
        Assert.Equal("1:6:-6,2:5:-5,3:5:0", quyen)
    End Sub

    <Fact>
    Public Sub BangPhuK3G3X3_VaGiaoTac()
        app.glbConnK3 = conn : app.glbCommandK3 = conn.CreateCommand() : app.glbDataAdapterK3 = New SqliteDataAdapter()
        app.glbConnG3 = conn : app.glbCommandG3 = conn.CreateCommand() : app.glbDataAdapterG3 = New SqliteDataAdapter()
        app.glbConnX3 = conn : app.glbCommandX3 = conn.CreateCommand() : app.glbDataAdapterX3 = New SqliteDataAdapter()
        app.SQLExecuteSQLK3("INSERT INTO SNUOC VALUES('CN', 'Trung Qu' || char(232) || 'c')")
        app.SQLExecuteSQLX3("INSERT INTO SNUOC VALUES('LA', 'L' || char(181) || 'o')")
        Dim ds As New DataSet
        Assert.Equal(3, app.SQLAddDataTableToDS(ds, "SELECT * FROM SNUOC", "A").Rows.Count)
        app.glbDataAdapter = New SqliteDataAdapter()
        Assert.Equal(1, app.SQLAddDataTableToDSK3(ds, "SELECT * FROM SCUCHQ", "B").Rows.Count)
        ' Only the G3 variant turns TCVN3 text into Unicode.
        Assert.Equal("Trung Quốc", app.SQLAddDataTableToDSG3(ds, "SELECT * FROM SNUOC WHERE MA_NUOC='CN'", "C").Rows(0)("TEN_NUOC"))
        Assert.Equal({"A", "B", "C"}, ds.Tables.Cast(Of DataTable).Select(Function(t) t.TableName))
        Assert.Equal("Lµo", app.SQLOpenDataSetX3("SELECT * FROM SNUOC WHERE MA_NUOC='LA'", "X").Tables("X").Rows(0)("TEN_NUOC") & "")
        Assert.Equal(1, app.SQLOpenDataSetK3("SELECT * FROM SDVT", "K").Tables("K").Rows.Count)
        Assert.Equal(1, app.SQLOpenDataSetG3("SELECT * FROM SDVT", "G").Tables("G").Rows.Count)

        Dim kieu = Function(sql As String, k As clsMyApp.TypeExecuteSQL) app.SQLExecuteWithTransaction(sql, k, conn.CreateCommand(), New SqliteDataAdapter(), conn)
        Assert.Equal(3L, kieu("SELECT COUNT(*) FROM SNUOC", clsMyApp.TypeExecuteSQL.ExecuteScalar))
        Assert.Equal(1, kieu("DELETE FROM SNUOC WHERE MA_NUOC='LA'", clsMyApp.TypeExecuteSQL.ExecuteNonQuery))
        Assert.Equal(2, CType(kieu("SELECT * FROM SNUOC", clsMyApp.TypeExecuteSQL.ExecuteReturnDataset), DataSet).Tables(0).Rows.Count)
        Assert.Equal(2, CType(kieu("SELECT * FROM SNUOC", clsMyApp.TypeExecuteSQL.ExecuteReturnDatatable), DataTable).Rows.Count)
        Assert.Equal(-1, kieu("SELECT * FROM KHONGCO", clsMyApp.TypeExecuteSQL.ExecuteScalar))
        Assert.Null(kieu("SELECT * FROM KHONGCO", clsMyApp.TypeExecuteSQL.ExecuteReturnDatatable))
        Assert.Null(app.SQLExecuteWithTransaction("SELECT 1", clsMyApp.TypeExecuteSQL.ExecuteScalar, Nothing, New SqliteDataAdapter(), conn))
    End Sub

    <Fact>
    Public Sub LoiSQL_BaoLoiGhiLogVaTraVeRong()
        Dim thay = TraLoi(Sub()
                              Assert.Null(app.SQLOpenDataSet("SELECT * FROM KHONGCO", "X"))
                              Assert.Null(app.SQLExecuteScalar("SELECT * FROM KHONGCO"))
                              ' SQL Server's DELETE without FROM fails here: the transaction is rolled back.
                              Assert.False(app.DeleteToKhai("5"))
                              ' SQL Server's TOP fails here too: the old code is kept.
                              Assert.Equal("VN", app.GetNewCodeVNACCS5("VN", "SNUOC", "MA_NUOC", "TEN_NUOC"))
                          End Sub)
        Assert.Equal({"frmErrHandle|SQLOpenDataSet|", "frmErrHandle|SQLExecuteScalar|", "frmErrHandle|SQLExecuteSQLNonQuery|",
                      "frmErrHandle|SQLOpenDataSet|", "frmErrHandle|GetNewCodeVNACCS5|"},
                     thay.Select(Function(s) s.Substring(0, s.IndexOf("|", 13) + 1)))
        Assert.Equal(1L, Chay("SELECT COUNT(*) FROM DTOKHAIMD"))
        Assert.Contains("SELECT * FROM KHONGCO", File.ReadAllText(Path.Combine(Application.StartupPath, "ErrorLog.txt")))
        Assert.False(app.DeleteToKhai("5; DROP TABLE DTOKHAIMD"))
    End Sub
End Class
