' Loads the application's settings from an XML configuration file beside the executable into
' shared globals, and provides helpers for that file, the Windows registry and string-to-date
' conversion. LoadApp reads each section through readFormFileConfig and fills in defaults and
' two-way fallbacks. It may also run an installer script once per location and update stamp, then
' saves the document back. RegReadRegistry and RegWriteRegistry keep registry-style values under a
' Root/REGISTRY branch of the same file, with upper-cased names, while RegReadRegistry_Binary
' reads the real registry. Each of these reloads the file from disk after
' createFileConfigIfNotExists, so a write becomes visible to later calls only once it has been
' saved.
Imports System.Windows.Forms
Imports System.Security.AccessControl
Imports System.Math
Imports System.IO
Imports System.Xml
Imports Microsoft.Win32
Partial Public Class clsMyApp
    Inherits clsMyApp_Parent
    '================================================================================
    Public Sub LoadApp()
        ' The whole body sits in one Try, so any exception stops the remaining reads at that
        ' point. Globals not yet reached keep whatever they held before, and the Save at the end
        ' is skipped, so the file is not rewritten.
        Try
            Dim sglbIsSign As String = ""
            Dim m_Doc As New XmlDocument
            ' createFileConfigIfNotExists runs before Load so that Load has a file to open; m_Doc
            ' is then the single in-memory copy that every read and write below goes through.
            createFileConfigIfNotExists()
            m_Doc.Load(AppStartupPath & "\" & CONFIG_FILE)

            ' These HaiQuan values are provisional: the same four globals are overwritten from the
            ' VNACCS node further down, so the VNACCS values are the ones in effect when LoadApp
            ' returns.
            Key_MaHQ = readFormFileConfig(m_Doc, CONFIG_NODE_Haiquan & "MaHQ")
            Key_TenHQ = readFormFileConfig(m_Doc, CONFIG_NODE_Haiquan & "TenHQ")
            'Lay mac dinh ma hai quan cua dn bao cao, de test chia bao cao
            Key_MaHQCurr = Key_MaHQ
            Key_TenHQCurr = Key_TenHQ
            '-----------------
            '-----------------
            glbVanUser = readFormFileConfig(m_Doc, CONFIG_NODE_Login & "VanUserName")

            Key_MaDN = Trim(readFormFileConfig(m_Doc, CONFIG_NODE_UserInfo & "Key_MADN"))
            Key_TenDN = Trim(readFormFileConfig(m_Doc, CONFIG_NODE_UserInfo & "Key_TenDN"))
            Key_DiaChiDNGC = Trim(readFormFileConfig(m_Doc, CONFIG_NODE_UserInfo & "DiaChiDNGC"))
            Key_DTFAXDNGC = Trim(readFormFileConfig(m_Doc, CONFIG_NODE_UserInfo & "DTFAXDNGC"))


            Key_MADNCurr = Trim(readFormFileConfig(m_Doc, CONFIG_NODE_UserInfo & "Key_MADNCurr"))
            Key_TenDNCurr = Trim(readFormFileConfig(m_Doc, CONFIG_NODE_UserInfo & "Key_TenDNCurr"))
            Key_DiaChiDNGCCurr = Trim(readFormFileConfig(m_Doc, CONFIG_NODE_UserInfo & "DiaChiDNGCCurr"))
            Key_DTFAXDNGCCurr = Trim(readFormFileConfig(m_Doc, CONFIG_NODE_UserInfo & "DTFAXDNGCCurr"))

            ' These four checks make each pair mirror the other: whichever of Key_MaDN and
            ' Key_MADNCurr is empty takes the other's value. If only Key_MADNCurr is set, both end
            ' up equal to it; if both are empty, both stay empty.
            If Key_MaDN = "" Then
                Key_MaDN = Key_MADNCurr
            End If
            If Key_TenDN = "" Then
                Key_TenDN = Key_TenDNCurr
            End If
            If Key_MADNCurr = "" Then
                Key_MADNCurr = Key_MaDN
            End If
            If Key_TenDNCurr = "" Then
                Key_TenDNCurr = Key_TenDN
            End If
            ' Taken after the fallbacks above, so the TRINH_KY copies are empty only when both
            ' sources were empty.
            Key_MaDN_TRINH_KY = Key_MADNCurr
            Key_TenDN_TRINH_KY = Key_TenDNCurr

            ' Same two-way fallback for the address and phone/fax pairs, here with the Curr side
            ' filled first.
            If Key_DiaChiDNGCCurr = "" Then
                Key_DiaChiDNGCCurr = Key_DiaChiDNGC
            End If
            If Key_DTFAXDNGCCurr = "" Then
                Key_DTFAXDNGCCurr = Key_DTFAXDNGC
            End If

            If Key_DiaChiDNGC = "" Then
                Key_DiaChiDNGC = Key_DiaChiDNGCCurr
            End If
            If Key_DTFAXDNGC = "" Then
                Key_DTFAXDNGC = Key_DTFAXDNGCCurr
            End If


            Key_EMail = readFormFileConfig(m_Doc, CONFIG_NODE_UserInfo & "EMail")
            Key_DT_NLH = readFormFileConfig(m_Doc, CONFIG_NODE_UserInfo & "DT_NLH")
            Key_NguoiLH = readFormFileConfig(m_Doc, CONFIG_NODE_UserInfo & "NguoiLH")
            Key_LaDaiLy = readFormFileConfig(m_Doc, CONFIG_NODE_UserInfo & "LaDaiLy")

            ' The database name and server are fixed here; the database account comes from the
            ' Login node, its password stored encrypted like the other passwords.
            glbDatabaseName = "ECUS5VNACCS_Mobile"
            glbDatabaseServer = "dbhost.example\SQL2008"
            glbDatabaseUser = readFormFileConfig(m_Doc, CONFIG_NODE_Login & "gsUserName")
            glbUser = "Root"
            glbDatabasePassword = GiaiMa(readFormFileConfig(m_Doc, CONFIG_NODE_Login & "txtDatabasePassword"), Key_MaHoa)

            Dim sIPserver As String = readFormFileConfig(m_Doc, CONFIG_NODE_DialUp & "IPServer")
            ' An empty entry leaves glbIPServer with the value it had before LoadApp ran instead
            ' of clearing it.
            If sIPserver <> "" Then
                glbIPServer = sIPserver
            End If

            Dim sIPserver_WebService As String = readFormFileConfig(m_Doc, CONFIG_NODE_DialUp & "IPServer_Webservice")
            If sIPserver_WebService <> "" Then
                glbIPServer_Webservice = sIPserver_WebService
            End If

            gsIsProxy = readFormFileConfig(m_Doc, CONFIG_NODE_DialUp & "IsProxy")
            gsProxyAdd = readFormFileConfig(m_Doc, CONFIG_NODE_DialUp & "ProxyAdd")
            gsProxyPort = readFormFileConfig(m_Doc, CONFIG_NODE_DialUp & "ProxyPort")
            gsProxyUser = readFormFileConfig(m_Doc, CONFIG_NODE_DialUp & "ProxyUser")
            gsProxyPassWord = readFormFileConfig(m_Doc, CONFIG_NODE_DialUp & "ProxyPassWord")
            glbTuDongLayIP = readFormFileConfig(m_Doc, CONFIG_NODE_DialUp & "TuDongLayIP")
            ' A missing or empty entry is treated as "0".
            If glbTuDongLayIP = "" Then glbTuDongLayIP = "0"

            gsIsProxyDefault = readFormFileConfig(m_Doc, CONFIG_NODE_DialUp & "IsProxyDefault")


            ' The _VNACCS proxy globals read the same DialUp entries as the ones above, so both
            ' sets start out identical; only the auto-IP flag has its own TuDongLayIP_VNACCS
            ' entry.
            gsIsProxyDefault_VNACCS = readFormFileConfig(m_Doc, CONFIG_NODE_DialUp & "IsProxyDefault")
            gsIsProxy_VNACCS = readFormFileConfig(m_Doc, CONFIG_NODE_DialUp & "IsProxy")
            gsProxyAdd_VNACCS = readFormFileConfig(m_Doc, CONFIG_NODE_DialUp & "ProxyAdd")
            gsProxyPort_VNACCS = readFormFileConfig(m_Doc, CONFIG_NODE_DialUp & "ProxyPort")
            gsProxyUser_VNACCS = readFormFileConfig(m_Doc, CONFIG_NODE_DialUp & "ProxyUser")
            gsProxyPassWord_VNACCS = readFormFileConfig(m_Doc, CONFIG_NODE_DialUp & "ProxyPassWord")
            glbTuDongLayIP_VNACCS = readFormFileConfig(m_Doc, CONFIG_NODE_DialUp & "TuDongLayIP_VNACCS")
            If glbTuDongLayIP_VNACCS = "" Then glbTuDongLayIP_VNACCS = "0"
            'Proxy domain

            gsIsProxyDomain_VNACCS = readFormFileConfig(m_Doc, CONFIG_NODE_DialUp & "ProxyDomain")

            ' When the lookup yields Nothing, the global becomes "" and an empty ProxyDomain entry
            ' is passed to writeToFileConfig on m_Doc; the Save near the end then writes m_Doc to
            ' disk.
            If gsIsProxyDomain_VNACCS Is Nothing Then
                gsIsProxyDomain_VNACCS = ""
                writeToFileConfig(m_Doc, CONFIG_NODE_DialUp & "ProxyDomain", "")

            End If
            ' Both domain globals end up holding the same text.
            gsIsProxyDomain = gsIsProxyDomain_VNACCS

            glbShowHuongDanToolTip = readFormFileConfig(m_Doc, CONFIG_NODE_ECUSVAR & "ShowHuongDanToolTip")

            If glbShowHuongDanToolTip = "" Then glbShowHuongDanToolTip = "1"
            glbKey_INSTALL_DLL = readFormFileConfig(m_Doc, "Root/ECUSVAR/KEY_INSTALL_DLL")
            glbKey_INSTALL_DLL_Update = readFormFileConfig(m_Doc, "Root/ECUSVAR/glbKey_INSTALL_DLL_Update")
            ' A missing update stamp gets a fixed default, which then takes part in the comparison
            ' with lastUpdate below.
            If glbKey_INSTALL_DLL_Update = "" Then
                glbKey_INSTALL_DLL_Update = "29/05/2014"
            End If
            ' The install script runs when no install path is recorded, when the program now runs
            ' from a different folder, or when the stored stamp differs from lastUpdate. After a
            ' run both values are recorded, so later starts skip it until one of them changes. If
            ' Install.bat is absent, nothing is recorded and the check repeats on every start.
            If glbKey_INSTALL_DLL = "" Or glbKey_INSTALL_DLL <> AppStartupPath Or glbKey_INSTALL_DLL_Update <> lastUpdate Then
                If File.Exists(AppStartupPath & "\Bin5\Install.bat") Then
                    ' Shell starts the batch file hidden and returns without waiting, so the
                    ' one-second sleep is the only pause before loading continues; the doubled
                    ' quotes keep a path with spaces as one command.
                    Shell("""" & AppStartupPath & "\Bin5\Install.bat""", AppWinStyle.Hide)
                    System.Threading.Thread.Sleep(1000)
                    glbKey_INSTALL_DLL = AppStartupPath
                    writeToFileConfig(m_Doc, "Root/ECUSVAR/KEY_INSTALL_DLL", glbKey_INSTALL_DLL)
                    glbKey_INSTALL_DLL_Update = lastUpdate
                    writeToFileConfig(m_Doc, "Root/ECUSVAR/glbKey_INSTALL_DLL_Update", glbKey_INSTALL_DLL_Update)
                End If
            End If
            isAccess = False


            ProductKey = readFormFileConfig(m_Doc, CONFIG_NODE_Key & "ProductKey")

            'Kiem tra xem co ky so hay ko
            glbIsSignDigital = readFormFileConfig(m_Doc, CONFIG_NODE_UserInfo & "Key_sign")
            ' An empty digital-sign flag defaults to "1".
            If glbIsSignDigital = "" Then
                glbIsSignDigital = "1"
            End If

            ' RegReadRegistry reads the Root/REGISTRY branch of the config file reloaded from
            ' disk, so it sees only what was saved, not changes still pending in m_Doc.
            glbSign_Client = RegReadRegistry(RegistryHive.LocalMachine, "UserInfo", "Key_sign_Client")
            glbSign_Server = RegReadRegistry(RegistryHive.LocalMachine, "UserInfo", "Key_sign_Server")
            glbIsSignDigital_PH = RegReadRegistry(RegistryHive.LocalMachine, "UserInfo", "Key_sign_PH")
            glbIsTRINH_KY = RegReadRegistry(Reg_Key_LocalMachine, Reg_Key_UserInfo, "Key_IsTRINH_KY")


            'Doc thong tin tai khoan VNACCS

            User_Code__5 = readFormFileConfig(m_Doc, CONFIG_NODE_VNACCS & "User_Code__5")
            ID_Number__3 = readFormFileConfig(m_Doc, CONFIG_NODE_VNACCS & "ID_Number__3")
            Password__8 = readFormFileConfig(m_Doc, CONFIG_NODE_VNACCS & "Password__8")
            ' The password is decrypted with GiaiMa and Key_MaHoa as soon as it is read; the test
            ' password below is handled the same way.
            Password__8 = GiaiMa(Password__8, Key_MaHoa)
            Terminal_ID__6 = readFormFileConfig(m_Doc, CONFIG_NODE_VNACCS & "Terminal_ID__6")
            Terminal_access_key__16 = readFormFileConfig(m_Doc, CONFIG_NODE_VNACCS & "Terminal_access_key__16")

            VNACCS_SERVER_URL = readFormFileConfig(m_Doc, CONFIG_NODE_VNACCS & "VNACCS_SERVER_URL")
            ' Both sides are trimmed, so surrounding spaces in the stored value don't stop the
            ' substitution; only this one URL is swapped, and any other value is used as read.
            If Trim(VNACCS_SERVER_URL) = Trim("https://intrctv.vnaccs.customs.gov.vn") Then
                VNACCS_SERVER_URL = "https://ediconn.vnaccs.customs.gov.vn"

            End If
            '---------------------------------
            'Truong hop su dung tai khoan test thi lay tai khoan test
            glbIsTaiKhoanTest_VNACCS = "0"

            Test_User_Code__5 = readFormFileConfig(m_Doc, CONFIG_NODE_VNACCS & "Test_User_Code__5")
            Test_ID_Number__3 = readFormFileConfig(m_Doc, CONFIG_NODE_VNACCS & "Test_ID_Number__3")
            Test_Password__8 = readFormFileConfig(m_Doc, CONFIG_NODE_VNACCS & "Test_Password__8")
            Test_Password__8 = GiaiMa(Test_Password__8, Key_MaHoa)
            Test_Terminal_ID__6 = readFormFileConfig(m_Doc, CONFIG_NODE_VNACCS & "Test_Terminal_ID__6")
            Test_Terminal_access_key__16 = readFormFileConfig(m_Doc, CONFIG_NODE_VNACCS & "Test_Terminal_access_key__16")


            isGiaLap_VNACCS = readFormFileConfig(m_Doc, CONFIG_NODE_VNACCS & "isGiaLap_VNACCS")

            'Kiem tra co ky so VNACCS
            glbIsSignDigital_VNACCS = readFormFileConfig(m_Doc, CONFIG_NODE_VNACCS & "glbIsSignDigital_VNACCS")
            If glbIsSignDigital_VNACCS = "" Then
                glbIsSignDigital_VNACCS = "1"
            End If

            glbPLUONG = readFormFileConfig(m_Doc, CONFIG_NODE_VNACCS & "PLUONG")
            ' An empty PLUONG defaults to "xanh".
            If glbPLUONG = "" Then glbPLUONG = "xanh"
            ' Overwrites the HaiQuan values read at the start; Key_CUCHQ below is derived from
            ' this value.
            Key_MaHQ = readFormFileConfig(m_Doc, CONFIG_NODE_VNACCS & "MaHQ")
            Key_TenHQ = readFormFileConfig(m_Doc, CONFIG_NODE_VNACCS & "TenHQ")
            Key_MaHQCurr = Key_MaHQ
            Key_TenHQCurr = Key_TenHQ

            'Cac thong tin ve ban phi xuat linh
            Key_MA_BPXL_IDA = readFormFileConfig(m_Doc, CONFIG_NODE_BPXL & "MA_BPXL_IDA")
            Key_TEN_BPXL_IDA = readFormFileConfig(m_Doc, CONFIG_NODE_BPXL & "TEN_BPXL_IDA")
            Key_MA_BPXL_EDA = readFormFileConfig(m_Doc, CONFIG_NODE_BPXL & "MA_BPXL_EDA")
            Key_TEN_BPXL_EDA = readFormFileConfig(m_Doc, CONFIG_NODE_BPXL & "TEN_BPXL_EDA")

            glbLAM_TRON_LUONG = 4
            glbLAM_TRON_DGIAKB = 4
            glbLAM_TRON_TRIGIA_KB = 4
            glbLAM_TRON_DGIA_TT = 6
            glbLAM_TRON_TRIGIA_TT = 0
            glbLAM_TRON_DINHMUC = 8
            glbLAM_TRON_TL_HH = 6
            glbLAM_TRON_PHANBOPHI = 4
            glbLAM_TRON_KHAC = 4
            glbCHU_HOA = "1"
            ' Takes the first two characters of the trimmed MaHQ, so a code "01AB" yields "01" and
            ' an empty code yields "".
            Key_CUCHQ = Mid(Trim(Key_MaHQ), 1, 2)
            'Cập nhập hằng số mới theo đặc tả VNACCS, ngày 24/04/2015
            glbLAM_TRON_LUONG = 6
            glbLAM_TRON_DGIAKB = 6
            glbLAM_TRON_TRIGIA_KB = 6
            glbLAM_TRON_DGIA_TT = 6
            glbLAM_TRON_TRIGIA_TT = 0
            glbLAM_TRON_DINHMUC = 8
            glbLAM_TRON_TL_HH = 6
            glbLAM_TRON_PHANBOPHI = 6
            glbLAM_TRON_KHAC = 6

            glbLamTron = glbLAM_TRON_KHAC

            ' Each setting is read twice, once to test for empty and once for the value; empty
            ' gives 0, otherwise checkNumber converts the text.
            If RegReadRegistry(Reg_Key_LocalMachine, Reg_Key_ECUSVAR, "Send_TypeData") = "" Then
                glbSend_TypeData = 0
            Else
                glbSend_TypeData = checkNumber(RegReadRegistry(Reg_Key_LocalMachine, Reg_Key_ECUSVAR, "Send_TypeData"))

            End If

            ' Type_Send stays a string, defaulting to "0" when empty.
            If RegReadRegistry(Reg_Key_LocalMachine, Reg_Key_ECUSVAR, "Type_Send") = "" Then
                glbType_SEND = "0"
            Else
                glbType_SEND = RegReadRegistry(Reg_Key_LocalMachine, Reg_Key_ECUSVAR, "Type_Send")
            End If

            'Kiểm tra trạng thái bật, tắt danh sách các quên hồ sơ

            isShowHSList = readFormFileConfig(m_Doc, CONFIG_NODE_UserInfo & "isShowHSList")

            'Kiểm tra tài khoản trình ký VNACCS
            glbVanUser_TRINH_KY = RegReadRegistry(Reg_Key_LocalMachine, Reg_Key_Login, "glbVanUser_TRINH_KY")
            glbVanPassword_TRINH_KY = RegReadRegistry(Reg_Key_LocalMachine, Reg_Key_Login, "glbVanPassword_TRINH_KY")
            ' Decrypted the same way as the other stored passwords.
            glbVanPassword_TRINH_KY = GiaiMa(glbVanPassword_TRINH_KY, Key_MaHoa)

            ' Writes m_Doc, including the entries passed to writeToFileConfig above, back to the
            ' file it was loaded from.
            m_Doc.Save(AppStartupPath & "\" & CONFIG_FILE)

            ' checkFont is reached only after a successful save, since any earlier exception jumps
            ' to the handler.
            checkFont()
        Catch ex As Exception
            ' ErrHandle has its own Try so that a failure while reporting is swallowed and LoadApp
            ' never throws to its caller.
            Try
                ErrHandle(ex, "LoadApp", "")
            Catch ex1 As Exception
            End Try
        End Try
    End Sub
    '---------------------------------------------------------
    Public Function RegReadRegistry(ByVal Hive As RegistryHive, ByVal Key As String, ByVal ValueName As String) As String
        ' Reads the value from the config file rather than the Windows registry, loading a fresh
        ' copy from disk on each call.
        Try
            Dim m_Doc As New XmlDocument
            createFileConfigIfNotExists()
            m_Doc.Load(AppStartupPath & "\" & CONFIG_FILE)

            ' Both names are upper-cased into an XPath, so Key "UserInfo" with ValueName
            ' "Key_sign" becomes Root/REGISTRY/USERINFO/KEY_SIGN, matching the names
            ' RegWriteRegistry creates.
            ValueName = "Root/REGISTRY/" & UCase(Key) & "/" & UCase(ValueName)

            Dim node As XmlNode = m_Doc.SelectSingleNode(ValueName)
            If Not node Is Nothing Then
                Return node.InnerText
            Else
                Return ""
            End If
        Catch ex As Exception
            ' Malformed XML or any other failure yields "", which callers cannot tell apart from a
            ' missing value.
            RegReadRegistry = ""
        End Try
    End Function
    '---------------------------------------------------------
    Public Function RegReadRegistry_Binary(ByVal Hive As RegistryHive, ByVal Key As String, ByVal ValueName As String) As String
        Try
            ' ClassesRoot is the starting value, so a Hive not matched below uses it.
            Dim regkey1 As Microsoft.Win32.RegistryKey = Registry.ClassesRoot

            Dim readingregistry As String = ""
            Dim reader As Microsoft.Win32.RegistryKey = Nothing
            Dim bvalue As Byte() = Nothing

            Dim result As String = ""

            Select Case Hive
                Case RegistryHive.ClassesRoot
                    regkey1 = Registry.ClassesRoot
                Case RegistryHive.CurrentConfig
                    regkey1 = Registry.CurrentConfig
                Case RegistryHive.CurrentUser
                    regkey1 = Registry.CurrentUser
                Case RegistryHive.DynData
                    regkey1 = Registry.DynData
                Case RegistryHive.LocalMachine
                    regkey1 = Registry.LocalMachine
                Case RegistryHive.PerformanceData
                    regkey1 = Registry.PerformanceData
                Case RegistryHive.Users
                    regkey1 = Registry.Users
            End Select

            ' OpenSubKey with one argument opens the key read-only and returns Nothing when the
            ' subkey is absent.
            reader = regkey1.OpenSubKey(Key)

            If (Not (reader Is Nothing)) Then
                ' GetValue returns an Object that is converted to Byte() here; a value of another
                ' type makes the conversion fail, and the function returns "".
                bvalue = reader.GetValue(ValueName)
                reader.Close()
            End If

            ' When the subkey is absent, bvalue stays Nothing and the loop ends in the Catch,
            ' which returns "".
            For i As Long = 0 To bvalue.Length - 1
                ' Each byte becomes two upper-case hex digits followed by a space, so the bytes 1
                ' and 171 give "01 AB " with a trailing space.
                result = result & (String.Format("{0:X2} ", bvalue(i)))

            Next i

            Return result
        Catch ex As Exception
            Try
            Catch ex2 As Exception
            End Try
            Return ""
        End Try
    End Function
    '---------------------------------------------------------
    Public Function RegWriteRegistry(ByVal ParentKeyHive As RegistryHive, ByVal SubKeyName As String, ByVal ValueName As String, ByVal Value As Object) As Boolean
        ' Ensures the path Root/REGISTRY/SUBKEY/VALUENAME level by level, creating each missing
        ' element, then sets the value's text and saves.
        Try
            Dim m_Doc As New XmlDocument
            createFileConfigIfNotExists()
            m_Doc.Load(AppStartupPath & "\" & CONFIG_FILE)

            Dim str_node As String = "Root/" & UCase("Registry")

            Dim m_root As XmlNode = m_Doc.SelectSingleNode("Root")

            Dim m_Node As XmlNode = m_Doc.SelectSingleNode(str_node)

            ' If the file has no Root element, m_root is Nothing, AppendChild throws, and the
            ' function returns False without saving.
            If m_Node Is Nothing Then
                Dim m_NodeNew As XmlNode
                m_NodeNew = m_Doc.CreateElement(UCase("Registry"))
                m_root.AppendChild(m_NodeNew)

            End If
            '--------------------------------
            str_node = "Root/" & UCase("Registry") & "/" & UCase(SubKeyName)
            ' m_root is re-pointed at each level after the level above is ensured, so each new
            ' element lands under its parent.
            m_root = m_Doc.SelectSingleNode("Root/" & UCase("Registry"))
            m_Node = m_Doc.SelectSingleNode(str_node)

            If m_Node Is Nothing Then
                Dim m_NodeNew As XmlNode
                m_NodeNew = m_Doc.CreateElement(UCase(SubKeyName))
                m_root.AppendChild(m_NodeNew)
            End If
            '-----------------------
            str_node = "Root/" & UCase("Registry") & "/" & UCase(SubKeyName) & "/" & UCase(ValueName)
            m_root = m_Doc.SelectSingleNode("Root/" & UCase("Registry") & "/" & UCase(SubKeyName))
            m_Node = m_Doc.SelectSingleNode(str_node)

            If m_Node Is Nothing Then
                Dim m_NodeNew As XmlNode
                m_NodeNew = m_Doc.CreateElement(UCase(ValueName))
                ' Value is an Object converted to text on assignment; for an existing node the
                ' text is replaced, so writing the same name twice leaves a single node.
                m_NodeNew.InnerText = Value
                m_root.AppendChild(m_NodeNew)
            Else
                m_Node.InnerText = Value
            End If
            '-----------------------
            m_Doc.Save(AppStartupPath & "\" & CONFIG_FILE)
            ' Returns True only after Save succeeds; any exception along the way returns False and
            ' leaves the file on disk as it was.
            RegWriteRegistry = True
        Catch ex As Exception

            RegWriteRegistry = False
        End Try
    End Function
    '---------------------------------------------------------
    Public Function checkNullString(ByVal pr As Object) As String
        ' DBNull becomes "", and anything else goes through CStr.
        If IsDBNull(pr) Then Return ""
        Return CStr(pr)
    End Function
    '---------------------------------------------------------
    Public Function checkNullNumber(ByVal pr As Object) As String
        ' Same as checkNullString, except that DBNull becomes "0"; the result is still a String.
        If IsDBNull(pr) Then Return "0"
        Return CStr(pr)
    End Function
    '---------------------------------------------------------
    Public Function checkEmtySetDefault(ByVal pr As Object, ByVal DefaultValue As String) As String
        ' OrElse skips the comparison when pr is DBNull, so DBNull is never compared to "".
        If IsDBNull(pr) OrElse pr = "" Then Return DefaultValue
        Return CStr(pr)
    End Function
    '---------------------------------------------------------
    Public Function StringToDate(ByVal strDate As String, ByVal strFormat As String) As Date
        Dim tempDate As String
        strFormat = strFormat.ToUpper
        ' Uses the positions of YYYY, MM and DD in the upper-cased pattern as offsets into
        ' strDate, so strDate must follow the pattern's layout character for character. For the
        ' pattern dd/MM/yyyy the offsets are 6, 3 and 0. A pattern lacking one of the tokens makes
        ' IndexOf return -1, and Substring throws.
        tempDate = strDate.Substring(strFormat.IndexOf("YYYY"), 4) & "-" & strDate.Substring(strFormat.IndexOf("MM"), 2) & "-" & strDate.Substring(strFormat.IndexOf("DD"), 2)

        ' DateValue parses the rebuilt year-month-day text.
        Return DateValue(tempDate)
    End Function
    '---------------------------------------------------------
    Public Function StrDateMMDDYYYYToStrDateYYYYMMDD(ByVal strDate As String) As String
        ' Keeping only the first ten characters drops any time part that follows a full MM/DD/YYYY
        ' date.
        strDate = Left(strDate, 10)
        Dim arrDate As Array = strDate.Split("/")
        Dim temp As String
        ' The parts are reordered to year-month-day joined by "-" without padding, so a
        ' single-digit month or day stays single-digit; input with fewer than three parts makes
        ' arrDate(2) throw.
        temp = IIf(Len(arrDate(2)) > 4, arrDate(2).ToString.Substring(0, 4), arrDate(2)) & "-" & arrDate(0) & "-" & arrDate(1)
        Return temp
    End Function
    '---------------------------------------------------------
    Public Sub CreateEUCSConfig()
        ' Builds the default config text and saves it as CONFIG_FILE, replacing any existing file.
        Dim m_Doc As New XmlDocument
        Dim strEUCS As String = ""

        strEUCS &= "<Root>"

        strEUCS &= "<BackUp>"
        ' The defaults are a backup interval of 7, a reminder of 1, cboMDS 0 and TuDongLayIP 1;
        ' all other entries start empty, so LoadApp's own fallbacks apply to them.
        strEUCS &= "<KhoangThoiGianBackUp>7</KhoangThoiGianBackUp>"
        strEUCS &= "<NhacNhoBackUp>1</NhacNhoBackUp>"
        strEUCS &= "<Directory></Directory>"
        strEUCS &= "<Date></Date>"
        strEUCS &= "<DateStartUse></DateStartUse>"
        strEUCS &= "</BackUp>"

        strEUCS &= "<HaiQuan>"
        strEUCS &= "<MaHQ></MaHQ>"
        strEUCS &= "<TenHQ></TenHQ>"
        strEUCS &= "</HaiQuan>"

        strEUCS &= "<Login>"
        strEUCS &= "<cboMDS>0</cboMDS>"
        strEUCS &= "<DataBaseName></DataBaseName>"
        strEUCS &= "<DBServerName></DBServerName>"
        strEUCS &= "<gsUserName></gsUserName>"
        strEUCS &= "<txtDatabasePassword></txtDatabasePassword>"
        strEUCS &= " <txtFileAccess></txtFileAccess>"
        strEUCS &= "<UserID></UserID>"
        strEUCS &= "<VanUserName></VanUserName>"
        strEUCS &= "</Login>"

        strEUCS &= "<UserInfo>"
        strEUCS &= "<DiaChiDNGC></DiaChiDNGC>"
        strEUCS &= "<DiaChiDNGCCurr></DiaChiDNGCCurr>"
        strEUCS &= " <DT_NLH></DT_NLH>"
        strEUCS &= " <DTFAXDNGC></DTFAXDNGC>"
        strEUCS &= "<DTFAXDNGCCurr></DTFAXDNGCCurr>"
        strEUCS &= "<EMail></EMail>"
        strEUCS &= "<Key_MADN></Key_MADN>"
        strEUCS &= "<Key_MADNCurr></Key_MADNCurr>"
        strEUCS &= "<Key_TenDN></Key_TenDN>"
        strEUCS &= " <Key_TenDNCurr></Key_TenDNCurr>"
        strEUCS &= "<LaDaiLy></LaDaiLy>"
        strEUCS &= "<NguoiLH></NguoiLH>"
        strEUCS &= "</UserInfo>"

        strEUCS &= "<Key>"
        strEUCS &= "<ProductKey></ProductKey>"
        strEUCS &= "</Key>"

        strEUCS &= "<DialUp>"
        strEUCS &= "<IPServer></IPServer>"
        strEUCS &= "<IPServer_Webservice></IPServer_Webservice>"
        strEUCS &= "<IsProxy></IsProxy>"
        strEUCS &= "<ProxyAdd></ProxyAdd>"
        strEUCS &= "<ProxyPort></ProxyPort>"
        strEUCS &= "<ProxyUser></ProxyUser>"
        strEUCS &= "<ProxyPassWord></ProxyPassWord>"
        strEUCS &= "<TuDongLayIP>1</TuDongLayIP>"
        strEUCS &= "</DialUp>"

        ' No REGISTRY branch is written; RegWriteRegistry adds it the first time a value is
        ' stored.
        strEUCS &= "</Root>"

        ' LoadXml parses the text before Save, so malformed markup throws here and nothing is
        ' written.
        m_Doc.LoadXml(strEUCS)
        m_Doc.Save(AppStartupPath & "\" & CONFIG_FILE)
    End Sub
    '=================================================================================
End Class
