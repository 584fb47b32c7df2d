Imports EVTARO.Util

''' <summary>Values and text.</summary>
Public Class GiaTriTests
    Private ReadOnly app As New clsMyApp

    <Fact>
    Public Sub XMLData_TheoKieuDuLieu()
        ' StringType trims the text and escapes <, > and &. It does this to an entity already in
        ' the text as well, so "&amp;" becomes "&amp;amp;".
        Assert.Equal("a &lt;b&gt; &amp;amp;", app.XMLData("  a <b> &amp;  ", clsMyApp.MyDataType.StringType))
        ' Text of spaces only trims to nothing; the assertion accepts either Nothing or "".
        Assert.True(String.IsNullOrEmpty(app.XMLData("   ", clsMyApp.MyDataType.StringType)))
        Assert.Equal("", app.XMLData("", clsMyApp.MyDataType.StringType))
        Assert.Equal("12.5", app.XMLData("12.5", clsMyApp.MyDataType.NumericType))
        ' For non-numeric input, NumericType gives "" while NumericType0 falls back to "0".
        Assert.Equal("", app.XMLData("x", clsMyApp.MyDataType.NumericType))
        Assert.Equal("0", app.XMLData("x", clsMyApp.MyDataType.NumericType0))
        ' DateType parses the ISO text and returns it formatted by CStr in the current culture.
        ' The expected value is built the same way so the test holds under any locale; text that
        ' cannot be parsed gives "".
        Assert.Equal(CStr(#12/25/2020#), app.XMLData("2020-12-25", clsMyApp.MyDataType.DateType))
        Assert.Equal("", app.XMLData("không phải ngày", clsMyApp.MyDataType.DateType))
    End Sub

    <Fact>
    Public Sub Ngay_TheoDinhDang()
        ' The format "dd/mm/yyyy" reads mm as the month, not minutes, and still gives 25 December.
        Assert.Equal(#12/25/2020#, app.StringToDate("25/12/2020", "dd/mm/yyyy"))
        Assert.Equal(#1/5/2021#, app.StringToDate("2021-01-05", "yyyy-MM-dd"))
        ' StringToDate does not catch conversion errors: the format "dd/MM" against a full date
        ' throws ArgumentOutOfRangeException to the caller.
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() app.StringToDate("25/12/2020", "dd/MM"))
        ' The time part is dropped and the parts are put in the order year-month-day. No zero
        ' padding is added, so "1/5/2020" becomes "2020-1-5".
        Assert.Equal("2020-12-25", app.StrDateMMDDYYYYToStrDateYYYYMMDD("12/25/2020 10:30"))
        Assert.Equal("2020-1-5", app.StrDateMMDDYYYYToStrDateYYYYMMDD("1/5/2020"))
    End Sub

    <Fact>
    Public Sub KiemTraRongVaSo()
        Assert.Equal("", app.checkNullString(DBNull.Value))
        ' checkNullNumber returns text: DBNull gives "0", and any other value gives its string
        ' form.
        Assert.Equal("0", app.checkNullNumber(DBNull.Value))
        Assert.Equal("7", app.checkNullNumber(7))
        Assert.Equal("mặc định", app.checkEmtySetDefault("", "mặc định"))
        ' checkEmtySetDefault treats both "" and DBNull as empty and gives the default for either.
        Assert.Equal("mặc định", app.checkEmtySetDefault(DBNull.Value, "mặc định"))
        Assert.Equal("x", app.checkEmtySetDefault("x", "mặc định"))
        Assert.Equal(12.5, app.checkNumber("12.5"))
        ' checkNumber gives 0 for non-numeric text and for DBNull instead of throwing.
        Assert.Equal(0.0, app.checkNumber("abc"))
        Assert.Equal(0.0, app.checkNumber(DBNull.Value))
        ' myRound rounds halves away from zero (2.5 to 3, "-2.5" to -3). Math.Round's default
        ' would give 2. Numeric text is accepted as input.
        Assert.Equal(3.0, app.myRound(2.5))
        Assert.Equal(-3.0, app.myRound("-2.5"))
        ' The second argument is the number of decimal places: 1.235 to 1.24. Non-numeric input
        ' comes back unchanged.
        Assert.Equal(1.24, app.myRound(1.235, 2))
        Assert.Equal("abc", app.myRound("abc"))
    End Sub

    <Fact>
    Public Sub ChuHoa_VaKyTuThua()
        ' With glbCHU_HOA set to "1", chuyenCHU_HOA upper-cases Vietnamese letters too; with "0"
        ' the character is returned as it is.
        app.glbCHU_HOA = "1"
        Assert.Equal("Ư"c, app.chuyenCHU_HOA("ư"c))
        app.glbCHU_HOA = "0"
        Assert.Equal("ư"c, app.chuyenCHU_HOA("ư"c))
        ' CR and LF are removed. The run of non-breaking space, space and en dash ends up as a
        ' single space, so the result is "ab c". Input that is not a string comes back as is, and
        ' Nothing stays Nothing.
        Assert.Equal("ab c", app.ReplaceAddHocCharacter("a" & vbCrLf & "b" & ChrW(160) & " –c"))
        Assert.Equal(5, app.ReplaceAddHocCharacter(5))
        Assert.Null(app.ReplaceAddHocCharacter(Nothing))
    End Sub

    <Fact>
    Public Sub Base64_VaMaHoa()
        ' Base64_StrToBase64 encodes the UTF-16 bytes ("A" is two bytes, so one pad character).
        ' The _UTF8 variant encodes one byte, so two pad characters.
        Assert.Equal("QQA=", app.Base64_StrToBase64("A"))
        Assert.Equal("QQ==", app.Base64_StrToBase64_UTF8("A"))
        Assert.Equal("Hải quan", app.Base64_Base64ToStr(app.Base64_StrToBase64("Hải quan")))
        ' EncodeHQ gives the same UTF-16 Base64 text, and DeEncodeHQ reverses it.
        Assert.Equal(app.Base64_StrToBase64("Hải quan"), app.EncodeHQ("Hải quan"))
        Assert.Equal("Hải quan", app.DeEncodeHQ(app.EncodeHQ("Hải quan")))

        ' MaHoa and GiaiMa depend on Key_MADNCurr, so it has to be set before they are called.
        app.Key_MADNCurr = "0100109106"
        Dim maHoa As String = app.MaHoa("mật khẩu", clsMyApp.Key_MaHoa)
        Assert.NotEqual(app.EncodeHQ("mật khẩu"), maHoa)
        Assert.Equal("mật khẩu", app.GiaiMa(maHoa, clsMyApp.Key_MaHoa))
        ' Decrypting with a different key throws a CryptographicException (or a subtype of it)
        ' instead of returning unreadable text.
        Assert.ThrowsAny(Of Security.Cryptography.CryptographicException)(Function() app.GiaiMa(maHoa, "khóa khác"))
        ' An empty ciphertext decrypts to "".
        Assert.Equal("", app.GiaiMa("", clsMyApp.Key_MaHoa))
        ' The one company whose stored texts are plain UTF-16 Base64.
        app.Key_MADNCurr = "3600692936-001"
        Assert.Equal(app.EncodeHQ("mật khẩu"), app.MaHoa("mật khẩu", clsMyApp.Key_MaHoa))
        Assert.Equal("mật khẩu", app.GiaiMa(app.EncodeHQ("mật khẩu"), clsMyApp.Key_MaHoa))
    End Sub
End Class
