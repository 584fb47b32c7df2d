Imports EVTARO.Util

''' <summary>Character checks against the EDI templates.</summary>
Public Class KyTuTests
    ''' <summary>
    ''' Each test instance points glbTemplateXML_Path at its own new temp folder, so a template
    ''' written by one test is never seen by another.
    ''' </summary>
    Private ReadOnly app As New clsMyApp With {.glbTemplateXML_Path = ThuMucTam()}

    <Fact>
    Public Sub KyTuAnVaV_KiemTraVaLoaiBo()
        ' isCheck_Kytu_an accepts capitals, digits, spaces and punctuation such as ":", "/" and
        ' "-", and also empty text. Lower-case letters fail.
        Assert.True(app.isCheck_Kytu_an("SO TK: 123/A-B"))
        Assert.True(app.isCheck_Kytu_an(""))
        Assert.False(app.isCheck_Kytu_an("abc"))
        ' Replace_Kytu_an drops every character that check would reject: "AbCđ 1b" becomes "AC 1".
        Assert.Equal("AC 1", app.Replace_Kytu_an("AbCđ 1b"))
        ' A run of 40 rejected letters is removed silently, with no dialog.
        Assert.Empty(TraLoi(Sub() Assert.Equal("SO 1", app.Replace_Kytu_an("SO " & New String("x"c, 40) & "1"))))
        ' isCheck_Kytu_V accepts Vietnamese letters, digits and commas but not "€". Replace_Kytu_V
        ' removes only that character and keeps the space beside it.
        Assert.True(app.isCheck_Kytu_V("Hàng hóa Việt Nam, số 5"))
        Assert.False(app.isCheck_Kytu_V("Giá €5"))
        Assert.Equal("Giá 5", app.Replace_Kytu_V("Giá €5"))
        Assert.Equal("", app.Replace_Kytu_V(""))
    End Sub

    <Fact>
    Public Sub isValide_an_isValide_V_TheoMauEDI()
        ' Header fields are read from Root/Items and detail fields from Items_Detail/Items. Each
        ' field has a Name and a Type of "an" or "v", and the file name is EDI_ followed by the
        ' type code passed in.
        File.WriteAllText(Path.Combine(app.glbTemplateXML_Path, "EDI_IDA.xml"),
            "<Root><Items><Field><Name>SO_TK</Name><Type>an</Type></Field><Field><Name>TEN</Name><Type>v</Type></Field>" &
            "<Field><Name>GHI_CHU</Name><Type>an</Type></Field></Items>" &
            "<Items_Detail><Items><Field><Name>MA_HANG</Name><Type>an</Type></Field></Items></Items_Detail></Root>")
        Dim dsToKhai As New DataSet, dsHang As New DataSet
        dsToKhai.Tables.Add().Columns.AddRange({New DataColumn("SO_TK"), New DataColumn("TEN"), New DataColumn("GHI_CHU")})
        dsToKhai.Tables(0).Rows.Add("so1", "Giá €5", "ghi chú")
        dsHang.Tables.Add().Columns.Add("MA_HANG")
        dsHang.Tables(0).Rows.Add("x1")
        dsHang.Tables(0).Rows.Add("OK1")
        dsHang.Tables(0).Rows.Add("y2")
        Dim frm As New Form
        Dim nhom As New GroupBox
        nhom.Controls.Add(New TextBox With {.Name = "txtSO_TK"})
        nhom.Controls.Add(New TextBox With {.Name = "txtTEN"})
        frm.Controls.Add(nhom)

        ' Header mode names the failing fields' controls; a field without a control is left out.
        Dim kq() As String = app.isValide_an(dsToKhai, dsHang, "IDA", frm)
        ' The result is an array of 101 slots, and the slots not used are Nothing.
        Assert.Equal(101, kq.Length)
        ' "so1" fails the "an" check and is reported as txtSO_TK. GHI_CHU fails too but has no
        ' control, and the "v" field TEN is not checked here.
        Assert.Equal({"txtSO_TK", Nothing}, kq.Take(2))
        ' Detail mode names the field once per failing row.
        Assert.Equal({"MA_HANG", "MA_HANG", Nothing}, app.isValide_an(dsToKhai, dsHang, "IDA", frm, "1").Take(3))
        For i As Integer = 1 To 120
            dsHang.Tables(0).Rows.Add("z" & i)
        Next
        ' With 122 failing rows the result grows past 101 entries, and still no dialog appears.
        Assert.Empty(TraLoi(Sub() Assert.Equal(122, app.isValide_an(dsToKhai, dsHang, "IDA", frm, "1").Count(Function(t) t = "MA_HANG"))))
        ' isValide_V checks only the "v" fields: TEN fails because it holds "€".
        Assert.Equal({"txtTEN", Nothing}, app.isValide_V(dsToKhai, "IDA", frm).Take(2))

        ' A type code with no template file shows the error form with the caption isValide_an and
        ' returns Nothing.
        Dim thay = TraLoi(Sub() Assert.Null(app.isValide_V(dsToKhai, "KHONGCO", frm)))
        Assert.StartsWith("frmErrHandle|isValide_an|", thay.Single())
    End Sub
End Class
