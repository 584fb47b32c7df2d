Imports EVTARO.Util
Imports ICSharpCode.SharpZipLib.Zip

''' <summary>Compression and archives.</summary>
Public Class NenTests
    Private ReadOnly app As New clsMyApp

    <Fact>
    Public Sub NenChuoi_LHCVaObveDex()
        Dim chuoi As String = String.Concat(Enumerable.Repeat("Tờ khai hải quan điện tử; ", 50))
        Dim lhc As String = app.LHCCompress(chuoi)
        ' LHCCompress returns Base64 whose first four bytes, read by BitConverter.ToInt32, hold
        ' the UTF-8 byte count of the original text.
        Assert.Equal(Text.Encoding.UTF8.GetByteCount(chuoi), BitConverter.ToInt32(Convert.FromBase64String(lhc), 0))
        Assert.Equal(chuoi, app.LHCDecompress(lhc))
        ' Empty text survives a round trip as "".
        Assert.Equal("", app.LHCDecompress(app.LHCCompress("")))
        Dim nen As String = app.Compress(chuoi)
        ' Fifty copies of the same phrase come out shorter than the input even after Base64.
        Assert.True(nen.Length < chuoi.Length)
        Assert.Equal(chuoi, app.DeCompress(nen))
        ' Input that is not Base64 is reported on frmErrHandle with the caption DeCompress, and ""
        ' is returned instead of throwing.
        Dim thay = TraLoi(Sub() Assert.Equal("", app.DeCompress("không phải base64")))
        Assert.StartsWith("frmErrHandle|DeCompress|", thay.Single())
    End Sub

    <Fact>
    Public Sub NenThuMucCoMatKhau_GiaiNenVaoThuMucMoi()
        ' The target keeps a trailing separator, so file names are joined onto it by plain
        ' concatenation below.
        Dim nguon As String = ThuMucTam(), dich As String = ThuMucTam() & Path.DirectorySeparatorChar
        File.WriteAllText(Path.Combine(nguon, "a.xml"), "<Root>một</Root>")
        File.WriteAllBytes(Path.Combine(nguon, "b.bin"), {0, 1, 2, 255})
        File.WriteAllText(Path.Combine(nguon, "rong.txt"), "")
        Directory.CreateDirectory(Path.Combine(nguon, "con"))
        Dim tepZip As String = Path.Combine(ThuMucTam(), "goi.zip")
        ' Every file in the folder is added, the empty one included. The empty subfolder "con"
        ' gets no entry.
        app.NenFileTrongMotThuMuc(nguon, tepZip)

        Using z As New ZipFile(tepZip)
            ' Entries are stored by file name alone, without the source folder path.
            Assert.Equal({"a.xml", "b.bin", "rong.txt"}, z.Cast(Of ZipEntry).Select(Function(e) e.Name).OrderBy(Function(n) n))
            Assert.All(z.Cast(Of ZipEntry), Sub(e) Assert.True(e.IsCrypted))
            ' Without the password the entries can't be read.
            Assert.Throws(Of ZipException)(Sub() z.GetInputStream(z.GetEntry("a.xml")).ReadByte())
        End Using

        ' GiaiNenThuMuc supplies the archive password itself, so the encrypted entries are
        ' extracted.
        app.GiaiNenThuMuc(tepZip, dich)
        Assert.Equal("<Root>một</Root>", File.ReadAllText(dich & "a.xml"))
        ' Binary content, including byte 255, comes back byte for byte.
        Assert.Equal({0, 1, 2, 255}, File.ReadAllBytes(dich & "b.bin").Select(Function(b) CInt(b)))
        Assert.Equal(0, New FileInfo(dich & "rong.txt").Length)
    End Sub

    <Fact>
    Public Sub GiaiNenThuMuc_ThuMucCon_BoQuaMucRaNgoaiThuMuc()
        Dim goc As String = ThuMucTam()
        Dim dich As String = Path.Combine(goc, "dich") & Path.DirectorySeparatorChar
        Directory.CreateDirectory(dich)
        Dim tepZip As String = Path.Combine(goc, "xau.zip")
        ' The archive is built by hand with an entry that climbs out of the folder, a folder entry
        ' and a nested file.
        Using s As New ZipOutputStream(File.Create(tepZip)) With {.Password = "ZIP_PASSWORD_PLACEHOLDER"}
            For Each ten In {"../ngoai.txt", "con/", "con/chau/sau.txt", "trong.txt"}
                Dim data() As Byte = Text.Encoding.UTF8.GetBytes(ten)
                s.PutNextEntry(New ZipEntry(ten) With {.Size = data.Length})
                s.Write(data, 0, data.Length)
            Next
        End Using
        app.GiaiNenThuMuc(tepZip, dich)
        ' "../ngoai.txt" would land in goc; it is skipped instead of being written there.
        Assert.False(File.Exists(Path.Combine(goc, "ngoai.txt")))
        Assert.Equal("trong.txt", File.ReadAllText(dich & "trong.txt"))
        ' The nested folders are created and the file inside them is extracted.
        Assert.Equal("con/chau/sau.txt", File.ReadAllText(dich & "con/chau/sau.txt"))
        ' The archive is closed again: it can be opened for writing alone.
        Using New FileStream(tepZip, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
        End Using
    End Sub
End Class
