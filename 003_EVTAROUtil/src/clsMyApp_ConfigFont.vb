' Keeps an XML settings file beside the application, reading and writing element values by XPath,
' and also holds assorted message-box, process and font helpers. readNodeFileConfig and
' writeNodeFileConfig each make sure the file exists, load a fresh XmlDocument from disk, then
' hand off to readFormFileConfig or writeToFileConfig, which saves the whole document after every
' write. checkFont reads the caption and status font settings from the current user's registry and
' sets shared global flags. SetTitleFont, SetToolTipFont and SetToolTipFontControl read those
' flags to decide whether to convert text, so checkFont must run before them. ArrForm holds
' converted titles so each form name is converted once.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Security.Cryptography
Imports System.Drawing.Printing
Imports System.Collections.Generic

Partial Public Class clsMyApp
    Inherits clsMyApp_Parent
    ''' <summary>
    ''' Cache of converted form titles: the value is the converted title and the key is the form's
    ''' Name. It must be assigned before SetTitleFont handles an unlisted form, or the lookup throws
    ''' and the title is left unchanged.
    ''' </summary>
    Public ArrForm As Collection

    ''' <summary>
    ''' nameNode is an XPath such as "Root/Db/Server". An existing node just gets new text.
    ''' Otherwise the last segment becomes the new element's name and the rest is its parent path.
    ''' Only one missing level directly under Root is created.
    ''' </summary>
    Public Sub writeToFileConfig(ByVal oXml As XmlDocument, ByVal nameNode As String, ByVal valueNode As String)
        Try
            Dim pNode As XmlNode = oXml.SelectSingleNode(nameNode)
            Dim pNodeParent As XmlNode
            If (pNode Is Nothing) Then
                'khong tim thay
                Dim nNode As String = nameNode
                Dim arrNameNode() As String = Split(nNode, "/")
                nameNode = arrNameNode(UBound(arrNameNode))
                ' The parent path is the full length minus the last segment minus one for the
                ' slash: "Root/Db/Server" is 14 - 6 - 1 = 7 characters, giving "Root/Db".
                Dim parentNameNode As String = Microsoft.VisualBasic.Left(nNode, Len(nNode) - Len(nameNode) - 1)
                pNode = oXml.CreateNode(XmlNodeType.Element, nameNode, "")
                pNode.InnerText = valueNode
                pNodeParent = oXml.SelectSingleNode(parentNameNode)
                If (pNodeParent Is Nothing) Then
                    'khong co nut cha
                    Dim rootNode As XmlNode
                    rootNode = oXml.SelectSingleNode("Root")
                    ' Stripping the "Root/" prefix turns "Root/Db" into the element name "Db",
                    ' which is appended under the existing Root element.
                    pNodeParent = oXml.CreateNode(XmlNodeType.Element, Replace(parentNameNode, "Root/", ""), "")
                    rootNode.AppendChild(pNodeParent)
                End If
                pNodeParent.AppendChild(pNode)
                ' Save overwrites the whole file under AppStartupPath, so each write persists
                ' immediately.
                oXml.Save(AppStartupPath & "\" & CONFIG_FILE)
            Else
                pNode.InnerText = valueNode
                oXml.Save(AppStartupPath & "\" & CONFIG_FILE)
            End If

        Catch ex As Exception
            ' ErrHandle is wrapped in its own Try, so a failure while reporting an error is
            ' swallowed.
            Try
                ErrHandle(ex, "writeToFileConfig", "")
            Catch ex1 As Exception
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Returns the trimmed inner text. It returns "" when the node is missing or when
    ''' SelectSingleNode throws, for example on a malformed XPath.
    ''' </summary>
    Public Function readFormFileConfig(ByVal oXml As XmlDocument, ByVal nameNode As String) As String
        Dim s As String
        Try

            s = ""
            Dim xNode As XmlNode = oXml.SelectSingleNode(nameNode)
            If (Not xNode Is Nothing) Then
                s = Trim(xNode.InnerText)
            End If
        Catch ex As Exception
            s = ""
        End Try
        Return s
    End Function


    ''' <summary>
    ''' Reloads the file on every call, so it sees values written since the last read. Any load
    ''' failure also returns "", which looks the same as a missing node.
    ''' </summary>
    Public Function readNodeFileConfig(ByVal nameNode As String) As String
        Try
            Dim oXml As New XmlDocument
            createFileConfigIfNotExists()
            oXml.Load(AppStartupPath & "\" & CONFIG_FILE)
            Return readFormFileConfig(oXml, nameNode)
        Catch ex As Exception
            Return ""
        End Try
    End Function



    ''' <summary>
    ''' Each call is a full load, change and save cycle on the file, and no document is kept between
    ''' calls.
    ''' </summary>
    Public Sub writeNodeFileConfig(ByVal nameNode As String, ByVal valueNode As String)
        Try
            Dim oXml As New XmlDocument
            createFileConfigIfNotExists()
            oXml.Load(AppStartupPath & "\" & CONFIG_FILE)
            writeToFileConfig(oXml, nameNode, valueNode)
        Catch ex As Exception
            Try
                ErrHandle(ex, "writeNodeFileConfig", "")
            Catch ex1 As Exception
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Only the file's existence is checked. An existing file with missing nodes is left as is.
    ''' </summary>
    Public Sub createFileConfigIfNotExists()
        If (Not FileIO.FileSystem.FileExists(AppStartupPath & "\" & CONFIG_FILE)) Then
            CreateEUCSConfig()
        End If
    End Sub

    ''' <summary>
    ''' Close releases the Process object's handle right after Start and does not end the program
    ''' that was launched.
    ''' </summary>
    Public Sub CallProcess(ByVal path As String)
        'Gọi chương trình bên ngoài
        'Ex: CallProcess("C:\logistic\EXCEL.exe")
        Dim newProcess1 As New Process()
        Try
            newProcess1.StartInfo.FileName = path
            newProcess1.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            newProcess1.Start()
            newProcess1.Close()
        Catch ex As Exception
            Try
                ErrHandle(ex, "CallProcess", "")
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' GetProcessesByName takes the name without the ".exe" extension. Every matching process is
    ''' killed. The first Kill that throws ends the loop, and unlike the other helpers, ErrHandle is
    ''' not wrapped here.
    ''' </summary>
    Public Sub KillProcess(ByVal name As String)
        Try
            Dim myProcess() As Process = Process.GetProcessesByName(name)
            Dim currentProcess As Process
            For Each currentProcess In myProcess
                currentProcess.Kill()
            Next
        Catch ex As Exception
            ErrHandle(ex, "KillProcess", "")
        End Try
    End Sub
    ''' <summary>
    ''' Formats a value for XML text by type. Strings are trimmed and escaped. Numbers pass through
    ''' unchanged only if IsNumeric accepts them, and otherwise give "" or, for NumericType0, "0".
    ''' Dates go through StringToDate with MsgDateFormat.
    ''' </summary>
    Public Function XMLData(ByVal Value As String, ByVal varDataType As MyDataType) As String
        Select Case varDataType
            Case MyDataType.StringType
                If Len(Value) > 0 Then
                    Dim temp As String = Trim(Value)
                    ' The ampersand must be escaped first, or the "&" in the "&gt;" and "&lt;"
                    ' added below would be escaped again. For example, "a<b & c" becomes "a&lt;b
                    ' &amp; c".
                    temp = Replace(temp, "&", "&amp;")
                    temp = Replace(temp, ">", "&gt;")
                    temp = Replace(temp, "<", "&lt;")
                    XMLData = temp
                    Exit Function
                End If
                XMLData = ""
            Case MyDataType.NumericType
                If IsNumeric(Value) Then
                    XMLData = Value
                Else
                    XMLData = ""
                End If
            Case MyDataType.DateType
                If IsDate(Value) Then
                    XMLData = StringToDate(Value, MsgDateFormat)
                    Exit Function
                End If
                XMLData = ""
            Case MyDataType.NumericType0
                If IsNumeric(Value) Then
                    XMLData = Value
                Else
                    XMLData = 0
                End If
            Case Else
                XMLData = ""
        End Select
    End Function

    ''' <summary>
    ''' Shows the modal frmMsgBox and returns the ResultMessage the form holds when closed. The
    ''' title is converted by SetTitleFont before the form is shown.
    ''' </summary>
    Public Function MsgBox(ByVal [Message] As String, ByVal StyleMessage As Long, Optional ByVal DefaultCommand As Long = 0) As Long
        Dim f As New frmMsgBox
        f.Message = Message
        f.StyleMessage = StyleMessage
        f.DefaultCommand = DefaultCommand
        SetTitleFont(f)
        f.ShowDialog()
        Return f.ResultMessage
    End Function

    ''' <summary>
    ''' Same flow as MsgBox, but using frmMsgBox1.
    ''' </summary>
    Public Function MsgBox1(ByVal [Message] As String, ByVal StyleMessage As Long, Optional ByVal DefaultCommand As Long = 0) As Long
        Dim f As New frmMsgBox1
        f.Message = Message
        f.StyleMessage = StyleMessage
        f.DefaultCommand = DefaultCommand
        SetTitleFont(f)
        f.ShowDialog()
        Return f.ResultMessage
    End Function
    ''' <summary>
    ''' The binary CaptionFont value comes back as hex text, is turned into characters by hex2ascii,
    ''' is upper-cased, and is then matched against face-name substrings in order, with the first
    ''' match winning. The branches that only set the Unicode flag leave the TCVN3 flag at its
    ''' previous value.
    ''' </summary>
    Public Sub checkFont()
        Dim sRegValue As String = RegReadRegistry_Binary(Microsoft.Win32.RegistryHive.CurrentUser, "Control Panel\Desktop\WindowMetrics", "CaptionFont")
        sRegValue = hex2ascii(sRegValue)
        sRegValue = sRegValue.ToUpper
        If sRegValue.IndexOf("TAHOMA") > 0 Then
            glbIsFontUnicode_FormTitle = True
        ElseIf sRegValue.IndexOf("TIMES NEW ROMAN") > 0 Then
            glbIsFontUnicode_FormTitle = True
        ElseIf sRegValue.IndexOf("ARIAL") > 0 Then
            glbIsFontUnicode_FormTitle = True
        ElseIf sRegValue.IndexOf("MICROSOFT SAN") > 0 Then
            glbIsFontUnicode_FormTitle = True
        ElseIf sRegValue.IndexOf("SEGOE UI") > 0 Then
            glbIsFontUnicode_FormTitle = True
        ElseIf sRegValue.IndexOf("TREBUCHET MS") > 0 Then
            glbIsFontUnicodeTCVN3_FormTitle = True
            glbIsFontUnicode_FormTitle = True
        ElseIf sRegValue.IndexOf("COURIER NEW") > 0 Then
            glbIsFontUnicode_FormTitle = True
        ElseIf sRegValue.IndexOf(".VN") > 0 Then
            glbIsFontUnicodeTCVN3_FormTitle = True
            glbIsFontUnicode_FormTitle = False
        ElseIf sRegValue.IndexOf("MS SANS SERIF") > 0 Then
            glbIsFontUnicodeTCVN3_FormTitle = True
            glbIsFontUnicode_FormTitle = False
        ElseIf sRegValue.IndexOf("VK SANS SERIF") > 0 Then
            glbIsFontUnicodeTCVN3_FormTitle = True
            glbIsFontUnicode_FormTitle = False
        Else
            glbIsFontUnicode_FormTitle = False
            glbIsFontUnicodeTCVN3_FormTitle = False
        End If

        ' StatusFont sets the tooltip flags the same way. MS Sans Serif depends on the OS name,
        ' and ".VN" is not checked here, so it falls into the final branch.
        sRegValue = RegReadRegistry_Binary(Microsoft.Win32.RegistryHive.CurrentUser, "Control Panel\Desktop\WindowMetrics", "StatusFont")
        sRegValue = hex2ascii(sRegValue)
        sRegValue = sRegValue.ToUpper
        If sRegValue.IndexOf("TAHOMA") > 0 Then
            glbIsFontUnicode_ToolTip = True
        ElseIf sRegValue.IndexOf("TIMES NEW ROMAN") > 0 Then
            glbIsFontUnicode_ToolTip = True
        ElseIf sRegValue.IndexOf("ARIAL") > 0 Then
            glbIsFontUnicode_ToolTip = True
        ElseIf sRegValue.IndexOf("MICROSOFT SAN") > 0 Then
            glbIsFontUnicode_ToolTip = True
        ElseIf sRegValue.IndexOf("SEGOE UI") > 0 Then
            glbIsFontUnicode_ToolTip = True
        ElseIf sRegValue.IndexOf("MS SANS SERIF") > 0 Then
            If My.Computer.Info.OSFullName.ToUpper.IndexOf("WINDOWS XP") > 0 Then
                glbIsFontUnicode_ToolTip = False
            Else
                glbIsFontUnicode_ToolTip = True
            End If
        ElseIf sRegValue.IndexOf("TREBUCHET MS") > 0 Then
            glbIsFontUnicodeTCVN3_ToolTip = True
            glbIsFontUnicode_ToolTip = True
        Else
            glbIsFontUnicode_ToolTip = False
            glbIsFontUnicodeTCVN3_ToolTip = False
        End If
    End Sub
    ''' <summary>
    ''' When the title font is not Unicode, the listed forms are converted on every call because
    ''' their text can change between showings. Other forms are converted on first use and then
    ''' reuse the text cached in ArrForm. When both flags are set, the title is reduced to unsigned
    ''' text. Errors are swallowed.
    ''' </summary>
    Public Sub SetTitleFont(ByVal frm As System.Windows.Forms.Form, Optional ByVal isTitleChange As Boolean = False)
        Try
            If (Not glbIsFontUnicode_FormTitle) Then
                If frm.Name = "frmVNACCS_ToKhaiInput" Or frm.Name = "frmHoiDeTiepTuc" Or frm.Name = "frmMsgBox" Or frm.Name = "frmShowMessage" _
                    Or frm.Name = "frmSendError" Or frm.Name = "frmErrHandle" Or frm.Name = "frmInBCTKPgToPg13" Or frm.Name = "frmKhaiBaoHuy" Then
                    frm.Text = FontUnicode2TCVN(frm.Text)
                Else
                    If Not ArrForm.Contains(frm.Name) Then
                        frm.Text = FontUnicode2TCVN(frm.Text)
                        ' Collection.Add takes the item first and the key second, so the converted
                        ' title is stored under the form's Name.
                        ArrForm.Add(frm.Text, frm.Name)
                    ElseIf ArrForm.Contains(frm.Name) Then
                        frm.Text = ArrForm.Item(frm.Name).ToString
                    End If
                End If
            End If
            If (glbIsFontUnicode_FormTitle And glbIsFontUnicodeTCVN3_FormTitle) Then
                frm.Text = FontUnicode2Unsigned(frm.Text)
            End If
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Looks only at top-level controls whose runtime type name is exactly
    ''' System.Windows.Forms.ToolStrip, so derived strips and nested strips are not matched. Item
    ''' access is late-bound through Object.
    ''' </summary>
    Public Sub SetToolTipFont(ByVal frm As System.Windows.Forms.Form)
        If glbIsFontUnicode_ToolTip = False Then
            Dim strTypeName As String
            Dim n As Integer
            Dim obj As Object
            For Each obj In frm.Controls
                strTypeName = obj.GetType.ToString
                Select Case strTypeName
                    Case "System.Windows.Forms.ToolStrip"
                        For n = 0 To obj.items.count - 1
                            obj.items(n).toolTipText = FontUnicode2TCVN(obj.items(n).tooltiptext)
                        Next
                End Select
            Next
        End If
    End Sub
    ''' <summary>
    ''' Walks depth-first and adds each parent before its children, so the list is in pre-order.
    ''' </summary>
    Public Sub AddControlInForm(ByVal ctrlCollection As System.Windows.Forms.Control.ControlCollection, ByRef controlList As List(Of Object))
        For Each ctrl As System.Windows.Forms.Control In ctrlCollection
            controlList.Add(ctrl)
            If (ctrl.HasChildren) Then
                Me.AddControlInForm(ctrl.Controls, controlList)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Flattens the whole control tree, then returns the first control whose Name matches, in
    ''' pre-order. Returns Nothing if no control matches or if the walk throws.
    ''' </summary>
    Public Function FindControlInForm(ByVal ctrlCollection As System.Windows.Forms.Control.ControlCollection, ByVal controlName As String) As Object
        Dim controlList As New List(Of Object)
        Try
            Me.AddControlInForm(ctrlCollection, controlList)
            Dim controlReturn As Object = Nothing
            For Each ctrl As System.Windows.Forms.Control In controlList
                If (ctrl.Name = controlName) Then
                    Return ctrl
                End If
            Next
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Converts the tooltip text only when the status font was judged not Unicode by checkFont.
    ''' </summary>
    Public Sub SetToolTipFontControl(ByVal toolTip As System.Windows.Forms.ToolTip, ByVal control As System.Windows.Forms.Control, ByVal sText As String)
        If glbIsFontUnicode_ToolTip = False Then
            toolTip.SetToolTip(control, Me.FontUnicode2TCVN(sText))
        Else
            toolTip.SetToolTip(control, sText)
        End If
    End Sub
    ''' <summary>
    ''' Removes every "00" substring and all spaces, then reads two hex digits at a time as a
    ''' character code. For example, "54 00 61 00" becomes "5461", which gives "Ta".
    ''' </summary>
    Private Function hex2ascii(ByVal hextext As String) As String
        Dim str_tampon As String
        Dim i As Integer
        hextext = hextext.Replace("00", "")
        If InStr(hextext, " ") > 0 Then
            hextext = hextext.Replace(" ", "")
        End If

        Dim varHex As String = ""

        '-- Lap lai voi so lan tuong ung kick thuoc cua chuoi van ban
        For i = 1 To Len(hextext) Step 2
            '-- dua vao bien tam thoi va tra ve ma ASCII
            str_tampon = Mid(hextext, i, 2)
            varHex = varHex & Chr(Val("&h" & str_tampon))
        Next

        hex2ascii = varHex

    End Function

End Class
