Imports EVTARO.Util

''' <summary>The XML config file behind clsMyApp.</summary>
Public Class CauHinhTests
    Private ReadOnly dir As String = ThuMucTam()
    Private ReadOnly app As New clsMyApp With {.AppStartupPath = dir, .lastUpdate = "01/03/2017"}

    Private Function TepCauHinh() As String
        Return Path.Combine(dir, clsMyApp.CONFIG_FILE)
    End Function

    <Fact>
    Public Sub LoadApp_TaoCauHinhMacDinhVaDocThongSo()
        app.LoadApp()
        Assert.True(File.Exists(TepCauHinh()))
        Assert.Equal("1", app.glbTuDongLayIP)
        Assert.Equal("0", app.glbTuDongLayIP_VNACCS)
        Assert.Equal("xanh", app.glbPLUONG)
        Assert.Equal("1", app.glbIsSignDigital)
        Assert.Equal("0", app.glbType_SEND)
        Assert.Equal(6, app.glbLamTron)
    End Sub

    <Fact>
    Public Sub LoadApp_DoiSoHaiChieuGiaiMaVaDangKyTrongXML()
        app.CreateEUCSConfig()
        app.writeNodeFileConfig(clsMyApp.CONFIG_NODE_UserInfo & "Key_MADNCurr", " 0100109106 ")
        app.writeNodeFileConfig(clsMyApp.CONFIG_NODE_UserInfo & "Key_TenDN", "Công ty A")
        app.writeNodeFileConfig(clsMyApp.CONFIG_NODE_Haiquan & "MaHQ", "01AB")
        app.writeNodeFileConfig(clsMyApp.CONFIG_NODE_VNACCS & "MaHQ", "18A1")
        app.writeNodeFileConfig(clsMyApp.CONFIG_NODE_VNACCS & "Password__8", clsMaHoa.MaHoa("matkhau8", clsMyApp.Key_MaHoa))
        app.writeNodeFileConfig(clsMyApp.CONFIG_NODE_VNACCS & "VNACCS_SERVER_URL", "https://intrctv.vnaccs.customs.gov.vn")
        app.writeNodeFileConfig(clsMyApp.CONFIG_NODE_DialUp & "IPServer", "")
        app.writeNodeFileConfig(clsMyApp.CONFIG_NODE_Login & "gsUserName", "nsd_csdl")
        app.writeNodeFileConfig(clsMyApp.CONFIG_NODE_Login & "txtDatabasePassword", clsMaHoa.MaHoa("mkcsdl", clsMyApp.Key_MaHoa))
        app.RegWriteRegistry(clsMyApp.Reg_Key_LocalMachine, clsMyApp.Reg_Key_ECUSVAR, "Send_TypeData", "2")
        app.RegWriteRegistry(clsMyApp.Reg_Key_LocalMachine, clsMyApp.Reg_Key_Login, "glbVanPassword_TRINH_KY", clsMaHoa.MaHoa("kytrinh", clsMyApp.Key_MaHoa))

        app.LoadApp()

        Assert.Equal("0100109106", app.Key_MaDN)
        Assert.Equal("0100109106", app.Key_MaDN_TRINH_KY)
        Assert.Equal("Công ty A", app.Key_TenDNCurr)
        Assert.Equal("18A1", app.Key_MaHQCurr)
        Assert.Equal("18", app.Key_CUCHQ)
        Assert.Equal("matkhau8", app.Password__8)
        Assert.Equal("nsd_csdl", app.glbDatabaseUser)
        Assert.Equal("mkcsdl", app.glbDatabasePassword)
        Assert.Equal("", app.Test_Password__8)
        Assert.Equal("https://ediconn.vnaccs.customs.gov.vn", app.VNACCS_SERVER_URL)
        Assert.Equal(2, app.glbSend_TypeData)
        Assert.Equal("kytrinh", app.glbVanPassword_TRINH_KY)
        Assert.Null(app.glbIPServer)
    End Sub

    <Fact>
    Public Sub LoadApp_DauCaiDatChiGhiKhiCoInstallBat()
        app.LoadApp()
        Assert.Equal("", app.readNodeFileConfig("Root/ECUSVAR/KEY_INSTALL_DLL"))

        Directory.CreateDirectory(Path.Combine(dir, "Bin5"))
        ' Mono runs the batch only as an executable script.
        File.WriteAllText(Path.Combine(dir, "Bin5", "Install.bat"), "#!/bin/sh" & vbLf & "touch ""$(dirname ""$0"")/ran""" & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(dir, "Bin5", "Install.bat")).WaitForExit()
        Dim thay = TraLoi(Sub() app.LoadApp())
        Assert.Empty(thay)
        Assert.Equal(dir, app.readNodeFileConfig("Root/ECUSVAR/KEY_INSTALL_DLL"))
        Assert.Equal("01/03/2017", app.readNodeFileConfig("Root/ECUSVAR/glbKey_INSTALL_DLL_Update"))
        Assert.True(File.Exists(Path.Combine(dir, "Bin5", "ran")))
    End Sub

    <Fact>
    Public Sub LoadApp_TepHongBaoLoiKhongNemNgoaiLe()
        File.WriteAllText(TepCauHinh(), "<Root><HaiQuan>")
        Dim thay = TraLoi(Sub() app.LoadApp())
        Assert.Single(thay)
        Assert.StartsWith("frmErrHandle|LoadApp|", thay(0))
    End Sub

    <Fact>
    Public Sub GhiDocNut_TaoNutVaNutChaConThieu()
        Assert.Equal("", app.readNodeFileConfig("Root/MoiTao/Ten"))
        app.writeNodeFileConfig("Root/MoiTao/Ten", "  giá trị  ")
        app.writeNodeFileConfig(clsMyApp.CONFIG_NODE_Haiquan & "TenHQ", "Hà Nội")
        Assert.Equal("giá trị", app.readNodeFileConfig("Root/MoiTao/Ten"))
        Assert.Equal("Hà Nội", app.readNodeFileConfig(clsMyApp.CONFIG_NODE_Haiquan & "TenHQ"))
        Assert.Equal(1, Xml.Linq.XDocument.Load(TepCauHinh()).Descendants("TenHQ").Count())
    End Sub

    <Fact>
    Public Sub DangKyTrongXML_ChuHoaVaGhiDe()
        Assert.Equal("", app.RegReadRegistry(Microsoft.Win32.RegistryHive.CurrentUser, "UserInfo", "Key_sign_Client"))
        Assert.True(app.RegWriteRegistry(Microsoft.Win32.RegistryHive.LocalMachine, "UserInfo", "Key_sign_Client", "1"))
        app.RegWriteRegistry(Microsoft.Win32.RegistryHive.LocalMachine, "UserInfo", "Key_sign_Client", "2")
        Assert.Equal("2", app.RegReadRegistry(Microsoft.Win32.RegistryHive.CurrentUser, "userinfo", "KEY_SIGN_CLIENT"))
        Dim doc = Xml.Linq.XDocument.Load(TepCauHinh())
        Assert.Single(doc.Descendants("KEY_SIGN_CLIENT"))
        Assert.Equal("REGISTRY", doc.Descendants("USERINFO").Single().Parent.Name.LocalName)
    End Sub
End Class
