''' <summary>
''' Holds the updater download constants and a request/reply exchange for checking the last update.
''' GetLastUpdate builds a fixed request with CreateCheckDayNode, posts it synchronously through
''' SendRequest, and reduces the reply with KQPro to its text when Root carries Ok="yes". A failure
''' at any step collapses to an empty string. CatChuoiZero is a separate helper that trims trailing
''' zeros from decimal strings, and the wininet functions are declared for native HTTP access.
''' </summary>
Module mdUpdateOnline
    Public Const APP_UPDATE_DOWNLOAD_FILE_SIZE As Integer = 2600
    Public Const AUTO_UPDATE_FILE As String = "ECUSTOOLUpdater"
    Public Const URL_DOWNLOAD As String = "http://www.softvendor.example/ecus/ECUSTOOLUpdate.EXE"
    Public Const APP_UPDATE_DOWNLOAD_FILE_COMPLETE As String = "ECUSTOOLUpdate.exe"
    Public Const APP_UPDATE_DOWNLOAD_FILE_TEMP As String = "ECUSTOOLUpdateTempt.exe"
    Public Const INTERNET_OPEN_TYPE_PRECONFIG As Integer = 0
    Public Const INTERNET_FLAG_EXISTING_CONNECT As Integer = &H20000000

    Public Declare Function InternetOpen Lib "wininet.dll" Alias "InternetOpenA" (ByVal lpszAgent As String, ByVal dwAccessType As Long, ByVal lpszProxyName As String, ByVal lpszProxyBypass As String, ByVal dwFlags As Long) As Long
    Public Declare Function InternetOpenUrl Lib "wininet.dll" Alias "InternetOpenUrlA" (ByVal hInternetSession As Long, ByVal lpszUrl As String, ByVal lpszHeaders As String, ByVal dwHeadersLength As Long, ByVal dwFlags As Long, ByVal dwContext As Long) As Long
    Public Declare Function InternetCloseHandle Lib "wininet.dll" Alias "InternetCloseHandle" (ByVal hInet As Long) As Integer
    Public Declare Function InternetReadFile Lib "wininet.dll" Alias "InternetReadFile" (ByVal hFile As Long, ByVal lpbuffer As String, ByVal dwNumberOfBytesToRead As Long, ByVal lNumberOfBytesRead As Long) As Integer

    ' GetLastUpdate lay du  lieu neu thay Update
    Public Function GetLastUpdate() As String
        Dim strInput As String
        Dim strOutput As String
        Dim oMsgDOM As Xml.XmlDocument
        Dim valReturn As String
        Try
            ' An exception from building, sending or parsing ends here and returns an empty
            ' string. This includes the Nothing document that CreateCheckDayNode returns on
            ' failure, which throws when SendRequest reads OuterXml.
            oMsgDOM = CreateCheckDayNode()
            strInput = SendRequest(oMsgDOM)
            strOutput = KQPro(strInput)
            valReturn = strOutput
            oMsgDOM = Nothing
        Catch ex As Exception
            oMsgDOM = Nothing
            valReturn = ""
        End Try
        Return valReturn
    End Function
    Public Function CreateCheckDayNode() As Xml.XmlDocument
        Dim oMsgDOM As New Xml.XmlDocument
        Dim strMsg As String
        Try
            ' The request is a fixed document: the function name, product, version 1.0 and demo
            ' flag never vary between calls.
            strMsg = "<?xml version='1.0'?>"
            strMsg = strMsg & "<Root>"
            strMsg = strMsg & "<Function>" & "GetLastUpdate" & "</Function>"
            strMsg = strMsg & "<SanPham>" & "ECUSTOOL" & "</SanPham>"
            strMsg = strMsg & "<Version>" & "1.0" & "</Version>"
            strMsg = strMsg & "<Demo>" & "Yes" & "</Demo>"
            strMsg = strMsg & "</Root>"
            'For demo. load the message into the DOM object.
            oMsgDOM.LoadXml(strMsg)
            Return oMsgDOM
        Catch ex As Exception
            ' On failure the error is reported and Nothing is returned to GetLastUpdate.
            Call ErrorLog.ErrHandle(ex, "fileName")
            Return Nothing

        End Try
    End Function
    Public Function KQPro(ByVal KQ As String) As String
        Dim valReturn As String
        Dim innerXML As String
        Dim ConvertdDOM As New Xml.XmlDocument
        Try
            'Load the string value from the output into the DOM.
            ConvertdDOM.LoadXml(KQ)

        Catch
            ' A reply that is not XML, including an empty response, gives an empty string.
            Return ""  'Invalid input.
        End Try

        ' A reply without a top-level Root element leaves msgRoot as Nothing, and the next line
        ' throws to the caller.
        Dim msgRoot As Xml.XmlElement = ConvertdDOM.SelectSingleNode("Root")

        ' Only the exact lowercase value yes counts. The text of the whole document is then
        ' concatenated, so <Root Ok='yes'><A>x</A><B>y</B></Root> gives xy, while any other value
        ' gives an empty string.
        Select Case msgRoot.GetAttribute("Ok")

            Case "yes"

                valReturn = CType(True, String)

                innerXML = ConvertdDOM.InnerText

            Case Else
                valReturn = CType(False, String)
                innerXML = ""
        End Select
        ' The True/False strings set above are overwritten here, so only the extracted text is
        ' returned.
        valReturn = innerXML
        ConvertdDOM = Nothing
        Return valReturn '//Tra ve du lieu group lai thi  True
    End Function
    Function SendRequest(ByVal oMsgDOM As Xml.XmlDocument) As String
        Dim outMsg As String
        Dim oXMLHTTP As Object      'XMLHTTP request object.
        Dim sAction As String       'SOAPAction value.
        Dim sURL As String          'URL of SOAP listener.
        ' The MSXML object is late-bound, so the calls below are resolved at run time and need
        ' Option Strict Off.
        oXMLHTTP = CreateObject("Msxml2.XMLHTTP")

        Const sSOAP_NAMESPACE As String = "http://schemas.xmlsoap.org"

        'Create the Soap Action parameter
        Const sMethod As String = "PutHopDong"
        ' The SOAPAction header value becomes the namespace, a #, and PutHopDong.
        sAction = sSOAP_NAMESPACE & "#" & sMethod

        sURL = "http://www.softvendor.example/ECUS/SoapListener/ECUSUpdateOnline.asp"

        ' The third argument False makes the request synchronous, so Send blocks until the reply
        ' arrives and responseText is ready afterwards.
        oXMLHTTP.Open("POST", sURL, False)

        'setRequestHeader must be called after open.
        'SOAPAction value is: namespace + !#! + operation/method name
        oXMLHTTP.setRequestHeader("SOAPAction", sAction)

        oXMLHTTP.setRequestHeader("Content-Type", "text/xml")

        ' The loop body runs exactly once, because bDone is cleared right after the first send.
        Dim bDone As Boolean = True

        'Now send the XML.
        While bDone
            oXMLHTTP.Send(oMsgDOM.OuterXml)
            bDone = False
        End While

        outMsg = oXMLHTTP.responseText

        oXMLHTTP = Nothing
        oMsgDOM = Nothing

        Return outMsg
    End Function
    Function SendRequest1(ByVal oMsgDOM As Xml.XmlDocument) As String
        ' Always returns an empty string without sending anything.
        Return ""

    End Function
    ''' <summary>
    ''' Strips trailing zeros after the first decimal point and then any bare trailing point. For
    ''' example, "12.500" becomes "12.5" and "3.000" becomes "3", while a value with no point is
    ''' returned unchanged.
    ''' </summary>
    Public Function CatChuoiZero(ByVal value As String) As String
        Dim socham As Long
        Dim Lenght As Integer
        Dim Lenght2 As Long
        Dim FndRet As String
        If IsDBNull(value) Then
            Return ""
        End If
        FndRet = value
        Lenght2 = value.Length()
        socham = value.IndexOf(".")
        If socham < 0 Then
            Return value
        End If
        If socham >= 0 Then
            Lenght = FndRet.LastIndexOf("0")
            ' The loop stops once the last zero is at or before the point, so zeros in the integer
            ' part survive. For example, "100.0" trims to "100." and then the point is dropped to
            ' give "100".
            Do While Lenght = (FndRet.Length - 1) And Lenght > socham
                FndRet = FndRet.Substring(0, FndRet.Length - 1)
                Lenght = FndRet.LastIndexOf("0")
            Loop
            If socham = (FndRet.Length - 1) Then
                FndRet = FndRet.Substring(0, FndRet.Length - 1)
            End If
            Return FndRet
        Else
            Return FndRet
        End If
    End Function
End Module
