' Gathers shared helpers on the partial clsMyApp class: SYSPARA parameters read and written by
' code (optionally per DNCODE), XML-escaped message text, registry values, character checks
' against fixed allowed lists, and zipping a folder. Each SYSPARA getter/setter loads matching
' rows with SQLOpenDataSet, reads or creates the first row, and the setters hand it back through
' SQLUpdateDataset with the same select text. The isValide_ functions load an EDI template named
' after a business code and run each typed field's value through isCheck_Kytu_an or
' isCheck_Kytu_V. Registry helpers report errors through ErrHandle and return "" or False instead
' of throwing.
Option Explicit On 
Option Strict Off
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO

Imports Microsoft.VisualBasic.FileIO
Imports System.Windows.Forms

Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates

Imports System.Net.Mail
Imports System.Xml

Partial Public Class clsMyApp
    Inherits clsMyApp_Parent

    ''' <summary>
    ''' Returns isAccess unchanged; when it is True the user is also told the function needs the
    ''' full version, so callers can simply exit on a True result.
    ''' </summary>
    Function checkRunAccess() As Boolean
        checkRunAccess = isAccess
        If isAccess Then
            MsgBox("Không thể thực hiện chức năng này." & vbCrLf & "Bạn phải dùng phiên bản đầy đủ để thực hiện chức năng này!", 0)
        End If
    End Function

    Function GetSYSPARA_String(ByVal strCode As String) As String
        Dim dsSysPara As DataSet
        ' Single quotes in the code are doubled so the value stays inside the SQL literal; e.g.
        ' O'K is sent as 'O''K'. This filter has no DNCODE condition, so it matches rows of every
        ' DNCODE and takes the first row returned.
        dsSysPara = SQLOpenDataSet("SELECT * FROM  SYSPARA WHERE Code='" & Replace(strCode, "'", "''") & "' ", "SYSPARA")
        ' A missing code yields "" rather than an error, so callers cannot tell an absent
        ' parameter from one stored as empty.
        If dsSysPara.Tables(0).Rows.Count = 0 Then
            GetSYSPARA_String = ""
        Else
            GetSYSPARA_String = dsSysPara.Tables(0).Rows(0).Item("ECUSString")
        End If
        dsSysPara = Nothing
    End Function
    '4.006 SE 001 Load and Save SYSPARA
    Sub SetSYSPARA_String(ByVal strCode As String, ByVal stringValue As String)
        Dim dsSysPara As DataSet
        dsSysPara = SQLOpenDataSet("SELECT * FROM  SYSPARA WHERE Code='" & Replace(strCode, "'", "''") & "' ", "SYSPARA")
        ' When the code is new, a blank row is added and given the code so the same update path
        ' serves both insert and change.
        If dsSysPara.Tables(0).Rows.Count = 0 Then
            dsSysPara.Tables(0).Rows.Add()
            dsSysPara.Tables(0).Rows(0).Item("Code") = strCode
        End If
        dsSysPara.Tables(0).Rows(0).Item("ECUSString") = stringValue
        ' The same select text is passed with the dataset so the update works against the table it
        ' was loaded from.
        SQLUpdateDataset("SELECT * FROM  SYSPARA WHERE Code='" & Replace(strCode, "'", "''") & "' ", "SYSPARA", dsSysPara, False, False)
        dsSysPara = Nothing
    End Sub
    Function GetSYSPARA_Number(ByVal strCode As String) As Double
        Dim dsSysPara As DataSet
        dsSysPara = SQLOpenDataSet("SELECT * FROM  SYSPARA WHERE Code='" & Replace(strCode, "'", "''") & "' ", "SYSPARA")
        If dsSysPara.Tables(0).Rows.Count = 0 Then
            GetSYSPARA_Number = 0
        Else
            ' Only the first matching row is read; with no row the result is 0, which also cannot
            ' be told apart from a stored zero.
            GetSYSPARA_Number = dsSysPara.Tables(0).Rows(0).Item("ECUSNumber")
        End If
        dsSysPara = Nothing
    End Function
    '4.006 SE 001 Load and Save SYSPARA
    Sub SetSYSPARA_Number(ByVal strCode As String, ByVal stringValue As String)
        Dim dsSysPara As DataSet
        dsSysPara = SQLOpenDataSet("SELECT * FROM  SYSPARA WHERE Code='" & Replace(strCode, "'", "''") & "' ", "SYSPARA")
        If dsSysPara.Tables(0).Rows.Count = 0 Then
            dsSysPara.Tables(0).Rows.Add()
            dsSysPara.Tables(0).Rows(0).Item("Code") = strCode
        End If
        dsSysPara.Tables(0).Rows(0).Item("ECUSNumber") = stringValue
        SQLUpdateDataset("SELECT * FROM  SYSPARA WHERE Code='" & Replace(strCode, "'", "''") & "' ", "SYSPARA", dsSysPara, False, False)
        dsSysPara = Nothing
    End Sub
    '20170405
    Function GetSYSPARA_String_ByDN(ByVal strCode As String, ByVal sMaDN As String) As String
        Dim dsSysPara As DataSet
        ' Both Code and DNCODE are filtered, so the same code can hold a separate value for each
        ' DNCODE.
        dsSysPara = SQLOpenDataSet("SELECT * FROM  SYSPARA WHERE Code='" & Replace(strCode, "'", "''") & "' And " &
                                   "DNCODE = '" & Replace(sMaDN, "'", "''") & "'", "SYSPARA")
        If dsSysPara.Tables(0).Rows.Count = 0 Then
            GetSYSPARA_String_ByDN = ""
        Else
            GetSYSPARA_String_ByDN = dsSysPara.Tables(0).Rows(0).Item("ECUSString")
        End If
        dsSysPara = Nothing
    End Function
    '20170405
    '4.006 SE 001 Load and Save SYSPARA
    Sub SetSYSPARA_String_ByDN(ByVal strCode As String, ByVal stringValue As String, ByVal sMaDN As String)
        Dim dsSysPara As DataSet
        dsSysPara = SQLOpenDataSet("SELECT * FROM  SYSPARA WHERE Code='" & Replace(strCode, "'", "''") & "' And " &
                                   "DNCODE = '" & Replace(sMaDN, "'", "''") & "'", "SYSPARA")
        ' A new row gets both Code and DNCODE, so a later read with the same pair finds it again.
        If dsSysPara.Tables(0).Rows.Count = 0 Then
            dsSysPara.Tables(0).Rows.Add()
            dsSysPara.Tables(0).Rows(0).Item("Code") = strCode
            dsSysPara.Tables(0).Rows(0).Item("DNCODE") = sMaDN
        End If
        dsSysPara.Tables(0).Rows(0).Item("ECUSString") = stringValue
        SQLUpdateDataset("SELECT * FROM  SYSPARA WHERE Code='" & Replace(strCode, "'", "''") & "' And " &
                         "DNCODE = '" & Replace(sMaDN, "'", "''") & "' ", "SYSPARA", dsSysPara, False, False)
        dsSysPara = Nothing
    End Sub
    Function GetSYSPARA_Number_ByDN(ByVal strCode As String, ByVal sMaDN As String) As Double
        Dim dsSysPara As DataSet
        dsSysPara = SQLOpenDataSet("SELECT * FROM  SYSPARA WHERE Code='" & Replace(strCode, "'", "''") & "' And " &
                                   "DNCODE = '" & Replace(sMaDN, "'", "''") & "' ", "SYSPARA")
        If dsSysPara.Tables(0).Rows.Count = 0 Then
            GetSYSPARA_Number_ByDN = 0
        Else
            GetSYSPARA_Number_ByDN = dsSysPara.Tables(0).Rows(0).Item("ECUSNumber")
        End If
        dsSysPara = Nothing
    End Function
    '20170405
    '4.006 SE 001 Load and Save SYSPARA
    Sub SetSYSPARA_Number_ByDN(ByVal strCode As String, ByVal stringValue As String, ByVal sMaDN As String)
        Dim dsSysPara As DataSet
        dsSysPara = SQLOpenDataSet("SELECT * FROM  SYSPARA WHERE Code='" & Replace(strCode, "'", "''") & "' " &
                                   " And DNCODE = '" & Replace(sMaDN, "'", "''") & "'", "SYSPARA")
        If dsSysPara.Tables(0).Rows.Count = 0 Then
            dsSysPara.Tables(0).Rows.Add()
            dsSysPara.Tables(0).Rows(0).Item("Code") = strCode
            dsSysPara.Tables(0).Rows(0).Item("DNCODE") = sMaDN
        End If
        dsSysPara.Tables(0).Rows(0).Item("ECUSNumber") = stringValue
        SQLUpdateDataset("SELECT * FROM  SYSPARA WHERE Code='" & Replace(strCode, "'", "''") & "' And " &
                         "DNCODE = '" & Replace(sMaDN, "'", "''") & "'", "SYSPARA", dsSysPara, False, False)
        dsSysPara = Nothing
    End Sub

    '----------------------------------------------------------------------
    Function MsgXMLData2TCVN(ByVal Value As String) As String
        ' The value is trimmed before conversion, so leading and trailing spaces never reach the
        ' XML message.
        MsgXMLData2TCVN = FontUnicode2TCVN(Trim(Value))
        ' Ampersands are escaped first; done later, the "&" inside "&gt;" and the rest would be
        ' escaped again. Example: "a<b" becomes "a&lt;b", but with "&" last it would become
        ' "a&amp;lt;b".
        MsgXMLData2TCVN = Replace(MsgXMLData2TCVN, "&", "&amp;")
        MsgXMLData2TCVN = Replace(MsgXMLData2TCVN, ">", "&gt;")
        MsgXMLData2TCVN = Replace(MsgXMLData2TCVN, "<", "&lt;")
        MsgXMLData2TCVN = Replace(MsgXMLData2TCVN, "'", "&apos;")
        MsgXMLData2TCVN = Replace(MsgXMLData2TCVN, Chr(34), "&quot;")
    End Function

    Sub SaveSetHLM(ByVal AppName As String, ByVal Section As String, ByVal Key As String, ByVal Value As Object)
        ' Values are stored under HKLM\Software\EVTARO\<AppName>\<Section> as strings. The write
        ' result is dropped here, so a failure is only visible through ErrHandle.
        RegWriteRegistryWin(Microsoft.Win32.RegistryHive.LocalMachine, "Software\EVTARO\" & AppName & "\" & Section, Key, CStr(Value))
    End Sub
    ''' <summary>
    ''' Any empty read falls back to sDefault, including a missing key, a missing value, a value
    ''' stored as "" and a read that failed.
    ''' </summary>
    Function GetSetHLM(ByVal sAppName As String, ByVal sSection As String, ByVal sKey As String, Optional ByVal sDefault As String = "") As String
        Dim x As String
        x = RegReadRegistryWin(Microsoft.Win32.RegistryHive.LocalMachine, "Software\EVTARO\" & sAppName & "\" & sSection, sKey)
        If x = "" Then
            GetSetHLM = sDefault
        Else
            GetSetHLM = x
        End If

    End Function
    Function RegReadRegistryWin(ByVal Hive As Microsoft.Win32.RegistryHive, ByVal SubKeyName As String, ByVal ValueName As String) As String
        Try
            ' ClassesRoot is the starting value, so a hive not listed below reads from
            ' ClassesRoot.
            Dim phm As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot
            Dim Value As String = ""
            Select Case Hive
                Case Microsoft.Win32.RegistryHive.ClassesRoot
                    phm = Microsoft.Win32.Registry.ClassesRoot
                Case Microsoft.Win32.RegistryHive.CurrentConfig
                    phm = Microsoft.Win32.Registry.CurrentConfig
                Case Microsoft.Win32.RegistryHive.CurrentUser
                    phm = Microsoft.Win32.Registry.CurrentUser
                Case Microsoft.Win32.RegistryHive.DynData
                    phm = Microsoft.Win32.Registry.DynData
                Case Microsoft.Win32.RegistryHive.LocalMachine
                    phm = Microsoft.Win32.Registry.LocalMachine
                Case Microsoft.Win32.RegistryHive.PerformanceData
                    phm = Microsoft.Win32.Registry.PerformanceData
                Case Microsoft.Win32.RegistryHive.Users
                    phm = Microsoft.Win32.Registry.Users
            End Select
            ' The key is opened read-only; a missing key returns Nothing and leaves Value as "".
            Dim sk1 As Microsoft.Win32.RegistryKey = phm.OpenSubKey(SubKeyName)

            If Not sk1 Is Nothing Then
                ' GetValue returns Nothing for an absent value name; in VB a Nothing string
                ' compares equal to "", so GetSetHLM still falls back to its default.
                Value = sk1.GetValue(ValueName)
                sk1.Close()
            End If
            RegReadRegistryWin = Value
        Catch ex As Exception
            ' The error handler is itself guarded so a failure while reporting cannot escape this
            ' function.
            Try
                ErrHandle(ex, "RegReadRegistryWin", "")
            Catch ex1 As Exception
            End Try
            RegReadRegistryWin = ""
        End Try
    End Function
    Function RegWriteRegistryWin(ByVal ParentKeyHive As Microsoft.Win32.RegistryHive, ByVal SubKeyName As String, ByVal ValueName As String, ByVal Value As Object) As Boolean
        Dim phm As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot
        Try
            Select Case ParentKeyHive
                Case Microsoft.Win32.RegistryHive.ClassesRoot
                    phm = Microsoft.Win32.Registry.ClassesRoot
                Case Microsoft.Win32.RegistryHive.CurrentConfig
                    phm = Microsoft.Win32.Registry.CurrentConfig
                Case Microsoft.Win32.RegistryHive.CurrentUser
                    phm = Microsoft.Win32.Registry.CurrentUser
                Case Microsoft.Win32.RegistryHive.DynData
                    phm = Microsoft.Win32.Registry.DynData
                Case Microsoft.Win32.RegistryHive.LocalMachine
                    phm = Microsoft.Win32.Registry.LocalMachine
                Case Microsoft.Win32.RegistryHive.PerformanceData
                    phm = Microsoft.Win32.Registry.PerformanceData
                Case Microsoft.Win32.RegistryHive.Users
                    phm = Microsoft.Win32.Registry.Users
            End Select
            Dim ParentKey As Microsoft.Win32.RegistryKey = phm
            ' The key is opened writable so SetValue can change it.
            Dim sk1 As Microsoft.Win32.RegistryKey = ParentKey.OpenSubKey(SubKeyName, True)

            If sk1 Is Nothing Then
                ' CreateSubKey builds any missing intermediate keys along the path, so a fresh
                ' install needs no setup before the first write.
                sk1 = ParentKey.CreateSubKey(SubKeyName)
            End If

            ' The value's .NET type decides the registry type; SaveSetHLM passes a String, which
            ' is stored as a string value.
            sk1.SetValue(ValueName, Value)
            sk1.Close()
            ' True only after the value is written and the key closed; any failure, such as
            ' missing rights under LocalMachine, returns False.
            RegWriteRegistryWin = True
        Catch ex As Exception
            Try
                ErrHandle(ex, "RegWriteRegistryWin", "")
            Catch ex1 As Exception
            End Try
            RegWriteRegistryWin = False
        End Try
    End Function
    '26.6.2018
    Function isValide_an(dsTokhai As DataSet, dshang As DataSet, MA_NGHIEP_VU As String, frm As Form, Optional Master As String = "") As String()
        ' Checks only template fields whose Type is "an". Returns a 101-slot array (grown by 100
        ' slots whenever the detail rows fill it) filled from index 0, with unused slots left
        ' Nothing. Any exception, such as a Field node without Name or Type or a Name with no
        ' matching column, is reported and the function returns Nothing.
        Dim obj As Object
        Dim arrTextbox As String() = Nothing
        Dim i As Integer = 0
        Dim gt_tx, kdl_tx, val_field_tx As String
        Dim XMLdoc As New XmlDocument()
        arrTextbox = New String(100) {}
        Dim sl_truong_khong_dat As Integer = 0
        Try
            ' The template file is EDI_ plus the business code, looked up under
            ' glbTemplateXML_Path.
            XMLdoc = getContentFileXML(glbTemplateXML_Path & "\EDI_" & MA_NGHIEP_VU & ".xml")
            ' A non-empty Master switches to checking the detail rows of dshang; otherwise only
            ' the first row of dsTokhai is checked.
            If Master <> "" Then
                Dim xml_detail_node As XmlNode = XMLdoc.SelectSingleNode("Root/Items_Detail")
                If xml_detail_node IsNot Nothing Then
                    For k As Integer = 0 To dshang.Tables(0).Rows.Count - 1
                        For Each xml_con_node As XmlNode In XMLdoc.SelectNodes("Root/Items_Detail/Items/Field")
                            gt_tx = xml_con_node.SelectSingleNode("Name").InnerText
                            kdl_tx = xml_con_node.SelectSingleNode("Type").InnerText
                            ' Concatenating with "" turns a DBNull cell into "", and
                            ' isCheck_Kytu_an accepts "", so empty fields never fail.
                            val_field_tx = dshang.Tables(0).Rows(k)(gt_tx) & ""
                            If kdl_tx = "an" Then
                                If isCheck_Kytu_an(val_field_tx) = False Then
                                    ' The array is grown before writing: at count 101 with upper
                                    ' bound 100 it becomes upper bound 201.
                                    If sl_truong_khong_dat > UBound(arrTextbox) Then ReDim Preserve arrTextbox(sl_truong_khong_dat + 100)
                                    ' In detail mode the field name itself is recorded, once per
                                    ' failing row, so the same name can appear several times.
                                    arrTextbox(sl_truong_khong_dat) = gt_tx
                                    sl_truong_khong_dat = sl_truong_khong_dat + 1
                                End If
                            End If
                        Next
                    Next
                End If
            Else
                For Each xml_con_node As XmlNode In XMLdoc.SelectNodes("Root/Items/Field")
                    gt_tx = xml_con_node.SelectSingleNode("Name").InnerText
                    kdl_tx = xml_con_node.SelectSingleNode("Type").InnerText
                    val_field_tx = dsTokhai.Tables(0).Rows(0)(gt_tx) & ""
                    If kdl_tx = "an" Then
                        If isCheck_Kytu_an(val_field_tx) = False Then
                            ' In header mode the failing field is reported as its form control,
                            ' found under the name txt plus the field name; fields without such a
                            ' control are not reported.
                            obj = FindControlInForm(frm.Controls, "txt" & gt_tx)
                            If obj IsNot Nothing Then
                                arrTextbox(sl_truong_khong_dat) = obj.Name
                                sl_truong_khong_dat = sl_truong_khong_dat + 1
                            End If
                        End If
                    End If
                Next
            End If
            isValide_an = arrTextbox
        Catch ex As Exception
            Try
                ErrHandle(ex, "isValide_an", "")
            Catch ex1 As Exception
            End Try
        End Try
    End Function
    '12.7.2018
    Function isValide_V(dsTokhai As DataSet, MA_NGHIEP_VU As String, frm As Form, Optional Master As String = "") As String()
        Dim obj As Object
        Dim arrTextbox As String() = Nothing
        Dim i As Integer = 0
        Dim gt_tx, kdl_tx, val_field_tx As String
        Dim XMLdoc As New XmlDocument()
        arrTextbox = New String(100) {}
        Dim sl_truong_khong_dat As Integer = 0
        Try
            XMLdoc = getContentFileXML(glbTemplateXML_Path & "\EDI_" & MA_NGHIEP_VU & ".xml")
            For Each xml_con_node As XmlNode In XMLdoc.SelectNodes("Root/Items/Field")
                gt_tx = xml_con_node.SelectSingleNode("Name").InnerText
                kdl_tx = xml_con_node.SelectSingleNode("Type").InnerText
                ' DBNull becomes "" here, which isCheck_Kytu_V accepts.
                val_field_tx = dsTokhai.Tables(0).Rows(0)(gt_tx) & ""
                If kdl_tx = "v" Then
                    If isCheck_Kytu_V(val_field_tx) = False Then
                        obj = FindControlInForm(frm.Controls, "txt" & gt_tx)
                        If obj IsNot Nothing Then
                            arrTextbox(sl_truong_khong_dat) = obj.Name
                            sl_truong_khong_dat = sl_truong_khong_dat + 1
                        End If
                    End If
                End If
            Next
            isValide_V = arrTextbox
        Catch ex As Exception
            Try
                ErrHandle(ex, "isValide_an", "")
            Catch ex1 As Exception
            End Try
        End Try
    End Function
    Public Function isCheck_Kytu_an(ByVal Data As String) As Boolean
        Try
            ' Despite its name, this list holds the allowed characters: a character passes only if
            ' it appears here. Matching is by exact character, so "A1" passes while "a1" fails
            ' because no lowercase letters are listed.
            Dim strBadChars As String = " 0@P!1AQ2BR#3CS4DT%5EU&6FV'7GW(8HX)9IY*:JZ+;K,<L\-=M.>N/?O'""'"
            Dim Result As Boolean = True
            Dim c As Integer
            Dim nIndex As Integer
            ' Empty input passes, so blank fields are never flagged.
            If Data = "" Then
                Return True
            End If
            Dim TextLength As Integer
            TextLength = Data.Length
            Dim NewText As New System.Text.StringBuilder(TextLength)
            For nIndex = 0 To Data.Length - 1
                c = strBadChars.IndexOf(Data.Chars(nIndex))
                If c < 0 Then
                    ' The first character not in the list ends the scan with False.
                    Return False
                End If
            Next
            Return Result
        Catch ex As Exception
            Try
                ErrHandle(ex, "isCheck_Kytu_an", "")
            Catch ex1 As Exception
            End Try
            ' An unexpected error counts as a failed check.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Removes every character not in the allowed list and returns the rest in order; e.g. "Ab1"
    ''' becomes "A1" because 'b' is not listed. On error the result is Nothing.
    ''' </summary>
    Public Function Replace_Kytu_an(ByVal Data As String) As String
        Try
            Dim strBadChars As String = " 0@P!1AQ2BR#3CS4DT%5EU&6FV'7GW(8HX)9IY*:JZ+;K,<L\-=M.>N/?O'""'"
            Dim c As Integer
            Dim nIndex As Integer
            Dim arrKytu_3 As String()
            Dim arrIndex = 0

            If Data = "" Then
                Return ""
            End If
            Dim TextLength As Integer
            TextLength = Data.Length
            Dim NewText As New System.Text.StringBuilder(TextLength)
            ' One slot per input character is enough, since at most every character can be
            ' disallowed.
            ReDim arrKytu_3(Data.Length - 1)
            For nIndex = 0 To Data.Length - 1
                c = strBadChars.IndexOf(Data.Chars(nIndex))
                If c < 0 Then
                    ' Each disallowed occurrence is collected, so repeats are stored more than
                    ' once; the second Replace of the same character simply finds nothing.
                    arrKytu_3(arrIndex) = Data.Chars(nIndex)
                    arrIndex += 1
                End If
            Next
            If arrIndex > 0 Then
                For k As Integer = 0 To arrKytu_3.Length - 1
                    ' Unused slots are Nothing, which Trim turns into "", so they are skipped;
                    ' space-only entries are skipped too.
                    If Trim(arrKytu_3(k)) <> "" Then
                        ' Replace removes all occurrences of the character at once, not just the
                        ' one found at this position.
                        Data = Data.Replace(arrKytu_3(k), "")
                    End If
                Next
            End If
            Return Data
        Catch ex As Exception
            Try
                ErrHandle(ex, "isCheck_Kytu_an", "")
            Catch ex1 As Exception
            End Try
            Return Nothing
        End Try
    End Function
    Public Function isCheck_Kytu_V(ByVal Data As String) As Boolean
        Try
            ' Works like isCheck_Kytu_an, but this allowed list also holds lowercase letters, more
            ' punctuation and Vietnamese letters with diacritics, so "a1" passes here.
            Dim strBadChars As String = "0@P`p!1AQaq'""'2BRbr#3CScs$4DTdt%5EUeu&6FVfv7GWgw(8HXhx)9IYiy*:JZjz+;K[k{ắếỏởữ ,<L\l|-=M]m}.>N^n~/?O_oÀàÁáÂÒâÒÃÓãÓÔÔÕÕÈèÉÙéùÙÊÚêÚÌìÍÝíÝĐđƠươĂăĨĨŨũƯ""ẮẾỎỞỮẠẰỀỐỠỰạằềốỡựẢẲỂỒỢỲảẳểồợỳẤẴỄỔỤỴấẵễổóụỵẦẶỆỖúỦỶầặệỗủỷẨẸỈỘỨỸẩẹỉộứỹẪẺỊỚỪẫẻịớừẬẼỌỜỬậẽọờửáàảãạăắằẳẵặâấầẩẫậéèẻẽẹêếềểễệíìỉĩịóòỏõọôốồổỗộơớờởỡợúùủũụưứừửữựýỳỷỹỵđÁÀẢÃẠĂẮẰẲẴẶÂẤẦẨẪẬÉÈẺẼẸÊẾỀỂỄỆÍÌỈĨỊÓÒỎÕỌÔỐỒỔỖỘƠỚỜỞỠỢÚÙỦŨỤƯỨỪỬỮỰÝỲỶỸỴĐÐ"
            Dim Result As Boolean = True
            Dim c As Integer
            Dim nIndex As Integer
            If Data = "" Then
                Return True
            End If
            Dim TextLength As Integer
            TextLength = Data.Length
            Dim NewText As New System.Text.StringBuilder(TextLength)
            For nIndex = 0 To Data.Length - 1
                c = strBadChars.IndexOf(Data.Chars(nIndex))
                If c < 0 Then
                    Return False
                End If
            Next
            Return Result
        Catch ex As Exception
            Try
                ErrHandle(ex, "isCheck_Kytu_an", "")
            Catch ex1 As Exception
            End Try
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same removal as Replace_Kytu_an, but against the wider allowed list used by isCheck_Kytu_V;
    ''' the result keeps allowed characters in their original order, and on error it is Nothing.
    ''' </summary>
    Public Function Replace_Kytu_V(ByVal Data As String) As String
        Try
            Dim strBadChars As String = "0@P`p!1AQaq'""'2BRbr#3CScs$4DTdt%5EUeu&6FVfv7GWgw(8HXhx)9IYiy*:JZjz+;K[k{ắếỏởữ ,<L\l|-=M]m}.>N^n~/?O_oÀàÁáÂÒâÒÃÓãÓÔÔÕÕÈèÉÙùéÙÊÚêÚÌìÍÝíÝĐđƠươĂăĨĨŨũƯ""ẮẾỎỞỮẠẰỀỐỠỰạằềốỡựẢẲỂỒỢỲảẳểồợỳẤẴỄỔóỤỴấẵễổụỵẦẶỆỖỦúỶầặệỗủỷẨẸỈỘỨỸẩẹỉộứỹẪẺỊỚỪẫẻịớừẬẼỌỜỬậẽọờửáàảãạăắằẳẵặâấầẩẫậéèẻẽẹêếềểễệíìỉĩịóòỏõọôốồổỗộơớờởỡợúùủũụưứừửữựýỳỷỹỵđÁÀẢÃẠĂẮẰẲẴẶÂẤẦẨẪẬÉÈẺẼẸÊẾỀỂỄỆÍÌỈĨỊÓÒỎÕỌÔỐỒỔỖỘƠỚỜỞỠỢÚÙỦŨỤƯỨỪỬỮỰÝỲỶỸỴĐÐ"
            Dim c As Integer
            Dim nIndex As Integer
            Dim arrKytu_3 As String()
            If Data = "" Then
                Return ""
            End If
            Dim arrIndex = 0
            Dim TextLength As Integer
            TextLength = Data.Length
            Dim NewText As New System.Text.StringBuilder(TextLength)
            ' Sized to the input length so every character can be collected if none is allowed.
            ReDim arrKytu_3(Data.Length - 1)

            For nIndex = 0 To Data.Length - 1
                c = strBadChars.IndexOf(Data.Chars(nIndex))
                If c < 0 Then
                    arrKytu_3(arrIndex) = Data.Chars(nIndex)
                    arrIndex += 1
                End If
            Next
            If arrIndex > 0 Then
                For k As Integer = 0 To arrKytu_3.Length - 1
                    ' Nothing slots and space-only entries are skipped before removal.
                    If Trim(arrKytu_3(k)) <> "" Then
                        Data = Data.Replace(arrKytu_3(k), "")
                    End If
                Next
            End If
            Return Data
        Catch ex As Exception
            Try
                ErrHandle(ex, "isCheck_Kytu_an", "")
            Catch ex1 As Exception
            End Try
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Writes each file directly inside sPath into a password-protected zip at fileZip; subfolders
    ''' are not included and entries use bare file names.
    ''' </summary>
    Sub NenFileTrongMotThuMuc(sPath As String, fileZip As String)
        Dim objFastZip As New ICSharpCode.SharpZipLib.Zip.FastZip()
        Dim arrListFile As New ArrayList()
        ' File.Create opens the archive with no sharing before the folder is listed, so fileZip
        ' must lie outside sPath or reading it back would fail.
        Using s As New ICSharpCode.SharpZipLib.Zip.ZipOutputStream(File.Create(fileZip))
            s.Password = "ZIP_PASSWORD_PLACEHOLDER"

            Dim buffer As Byte()
            ' An empty folder yields a valid archive with no entries.
            For Each sFile As String In Directory.GetFiles(sPath)
                Dim fi As New FileInfo(sFile)
                Dim entry As New ICSharpCode.SharpZipLib.Zip.ZipEntry(fi.Name)
                Using fs As FileStream = File.OpenRead(sFile)
                    ' Each file is read whole into memory; Convert.ToInt32 throws for files of 2
                    ' GB or more.
                    ReDim buffer(Convert.ToInt32(fs.Length) - 1)
                    fs.Read(buffer, 0, fs.Length)
                    ' Keeping the last-write time and size on the entry lets extraction restore
                    ' the file's timestamp.
                    entry.DateTime = fi.LastWriteTime
                    entry.Size = fs.Length
                End Using
                s.PutNextEntry(entry)
                s.Write(buffer, 0, buffer.Length)
            Next
            ' Finish writes the archive's central directory; the Using block then closes the
            ' underlying file.
            s.Finish()
        End Using
    End Sub

End Class
