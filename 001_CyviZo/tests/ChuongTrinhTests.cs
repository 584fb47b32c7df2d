/*
 * Drives the program's forms through their private handlers and fields, inspected with the base
 * class's helpers. Each dialog a click opens is handled by a Khi callback registered before that
 * click. The callback reads or fills the dialog and then closes it. The tests cover the main
 * window's pictures and links, Office conversion, signing with its configuration, the saved
 * configuration, viewing, the guide and the thread-exception handler. They work on real files in
 * Tmp and, in one case, the registry.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Resources;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using CyviZo;
using ETASIgn;
using EVTAROSign;
using Microsoft.Win32;
using Xunit;

namespace ECUSTOOL.Tests
{
    /// <summary>
    /// The main window, conversion, signing, its configuration, viewing and the guide, through the
    /// forms, as the program joins them.
    /// </summary>
    public class ChuongTrinhTests : HoTro
    {
        /// <summary>
        /// Images are taken from MAIN's assembly so that LaHinh compares against the exact bitmaps
        /// the window uses.
        /// </summary>
        static readonly ResourceManager Res = new ResourceManager("ECUSTOOL.Properties.Resources", typeof(MAIN).Assembly);

        /// <summary>
        /// Compares a resource bitmap with an image pixel by pixel; a size mismatch or any
        /// differing pixel returns false.
        /// </summary>
        static bool LaHinh(string ten, Image hinh)
        {
            Bitmap a = (Bitmap)Res.GetObject(ten), b = (Bitmap)hinh;
            for (int x = 0; x < a.Width; x++)
                for (int y = 0; y < a.Height; y++)
                    if (a.Size != b.Size || a.GetPixel(x, y) != b.GetPixel(x, y)) return false;
            return true;
        }

        [Fact]
        public void CuaSoChinh_HinhDoiKhiTroChuot_MoiLienKetMoHopThoai()
        {
            // Resource names end in 1 for the normal picture and 2 for the one shown while the
            // pointer is over it; entering switches to 2 and the hand cursor, and leaving switches
            // back to 1.
            MAIN m = new MAIN();
            m.Show();
            Assert.Equal("ECUSTOOL", m.Text);
            foreach (string[] p in new[] { new[] { "picChuyenDinhDang", "ChuyenDinhDang" }, new[] { "picKy", "KyVanBan" } })
            {
                PictureBox pic = Truong<PictureBox>(m, p[0]);
                Assert.True(LaHinh(p[1] + "1", pic.Image));
                Goi(m, p[0] + "_MouseEnter", pic, EventArgs.Empty);
                Assert.True(LaHinh(p[1] + "2", pic.Image));
                Assert.Equal(Cursors.Hand, m.Cursor);
                Goi(m, p[0] + "_MouseLeave", pic, EventArgs.Empty);
                Assert.True(LaHinh(p[1] + "1", pic.Image));
            }

            // Each slot gets the title of the form one click or link opens, and all four are
            // checked together at the end in click order.
            string[] moRa = new string[4];
            Khi<frmConvertOffice03To07>(f => { moRa[0] = f.Text; f.Close(); });
            Goi(m, "picChuyenDinhDang_Click", null, EventArgs.Empty);
            Khi<frmEsign>(f => { moRa[1] = f.Text; f.Close(); });
            Goi(m, "picKy_Click", null, EventArgs.Empty);
            Form capNhat = null;
            Khi<ECUSToolManualUpdate.frmSYS_UpdateOnline>(f => { capNhat = f; moRa[2] = f.Text + "|" + f.lastUpdate; f.Close(); });
            Goi(m, "linkCapNhat_LinkClicked", null, null);
            capNhat.Dispose(); // with its 2 s Timer that would ask the update server
            Khi<ECUSToolManualUpdate.frmUpdateTeamview>(f => { moRa[3] = f.Text; f.Close(); });
            Goi(m, "linkTeamView_LinkClicked", null, null);
            Assert.Equal(new[] { "Chuyển định dạng Office 2003 sang 2007", "Sign",
                "Cập nhật phiên bản mới từ Internet|" + MAIN.LastUpdate, "Trợ giúp qua Teamviewer" }, moRa);
            m.Close();
        }

        [Fact]
        public void ChuyenXlsVaDoc_MoKetQua()
        {
            string xls = TaoTep("bang.csv", "Ten,SoLuong\nHang A,10\n", "xls");
            string doc = TaoTep("vanban.txt", "Văn bản thử\n", "doc");
            int thongBao = 0;
            Khi<frmConvertOffice03To07>(f =>
            {
                foreach (string nguon in new[] { xls, doc })
                {
                    // No reader of .xlsx/.docx is registered here, so opening the result shows the notice.
                    Khi<frmThongBaoCaiDatExcel>(tb => { thongBao++; tb.Close(); });
                    Truong<TextBox>(f, "txtFileIn").Text = nguon;
                    // The output box is filled by txtFileIn_TextChanged alone: "x" is appended to
                    // the extension, so bang.xls gives bang.xlsx.
                    Assert.Equal(nguon + "x", Truong<TextBox>(f, "txtFileOut").Text);
                    Goi(f, "btChuyenDoi_Click", null, EventArgs.Empty);
                }
                f.Close();
            });
            Goi(new MAIN(), "picChuyenDinhDang_Click", null, EventArgs.Empty);
            // Two notices mean that both conversions reached ViewFile without throwing, since an
            // exception would go to ErrorBox instead.
            Assert.Equal(2, thongBao);
            // An .xlsx or .docx is a ZIP package whose part names are stored uncompressed, so
            // finding the main part's name shows that a real 2007 file was written.
            Assert.Contains("xl/workbook.xml", Encoding.ASCII.GetString(File.ReadAllBytes(xls + "x")));
            Assert.Contains("word/document.xml", Encoding.ASCII.GetString(File.ReadAllBytes(doc + "x")));
        }

        [Fact]
        public void KyPdfXlsxDocx_CauHinhTruocLanKyDau()
        {
            string pdf = TaoPdf("hoso.pdf", 2);
            string xlsx = TaoTep("bang.csv", "Ten,SoLuong\nHang A,10\n", "xlsx");
            string docx = TaoTep("vanban.txt", "Văn bản thử\n", "docx");
            string thuMuc = Directory.CreateDirectory(Path.Combine(Tmp, "da ky")).FullName;
            string tomTat = null;
            DataTable daKy = null;
            Khi<frmEsign>(f =>
            {
                // A certificate is put straight into the form's field, so no certificate is chosen
                // through the UI.
                DatTruong(f, "Certilicate", ChungThu());
                Truong<TextBox>(f, "txtSavePath").Text = thuMuc;
                DataGridView grd = Truong<DataGridView>(f, "grdFileCanKy");
                Goi(f, "grdFileCanKy_DragDrop", grd, Tha(pdf, xlsx, docx));
                // The config has no Height yet: the configuration opens before signing.
                Khi<frmSignConfig>(c =>
                {
                    Truong<TextBox>(c, "txtTrang").Text = "1";
                    Truong<ComboBox>(c, "cboLeNgang").SelectedIndex = 2;
                    Truong<ComboBox>(c, "cboLeDoc").SelectedIndex = 0;
                    Truong<ComboBox>(c, "cboRenderMode").SelectedIndex = 1;
                    Truong<TextBox>(c, "txtWidth").Text = "200";
                    Truong<TextBox>(c, "txtHeight").Text = "50";
                    Goi(c, "btnOK_Click", null, EventArgs.Empty);
                });
                Khi<EVTARO.Util.frmMsgBox>(b => { tomTat = b.Message; b.Close(); });
                Goi(f, "btnSign_Click", null, EventArgs.Empty);
                // The table is read before Close, while the form still holds it.
                daKy = Truong<DataTable>(f, "fileDaKyTable");
                f.Close();
            });
            Goi(new MAIN(), "picKy_Click", null, EventArgs.Empty);

            // Both counts are 3, so every dropped file, the PDF and both Office files, was signed.
            Assert.Equal("Ký thành công: 3 tệp\ntrên tổng số: 3 tệp cần ký!", tomTat);
            string[] ra = daKy.Rows.Cast<DataRow>().Select(r => (string)r["DuongDan"]).ToArray();
            // Signed copies keep their file names in the chosen folder, in the order the files
            // were dropped.
            Assert.Equal(new[] { "hoso.pdf", "bang.xlsx", "vanban.docx" }, ra.Select(Path.GetFileName));
            frmEsign kiemTra = new frmEsign();
            Assert.All(ra, p => Assert.True(kiemTra.Issigned(p))); // PDFUtil.IsSignedPdf, ESign.isSignedExcel
            // The source PDF is unchanged; only the copy carries a signature.
            Assert.False(kiemTra.Issigned(pdf));

            // The visible box where configured: page 1, right, top, 200 x 50 points, 20 from the edges.
            iTextSharp.text.pdf.PdfReader reader = new iTextSharp.text.pdf.PdfReader(ra[0]);
            // GetFieldPositions gives page, left, bottom, right and top for each placement; the
            // first five values describe the first placement.
            float[] o = reader.AcroFields.GetFieldPositions((string)reader.AcroFields.GetSignatureNames()[0]);
            iTextSharp.text.Rectangle trang = reader.GetPageSize(1);
            reader.Close();
            // For example, on a 595 x 842 page the expected box is page 1 from (375, 772) to (575,
            // 822): right edge 20 in, left edge 200 further, top 20 down and bottom 50 below it.
            float[] muon = { 1, trang.Width - 220, trang.Height - 70, trang.Width - 20, trang.Height - 20 };
            // Each value is compared to one decimal place, which allows for rounding of the float
            // coordinates.
            for (int i = 0; i < 5; i++) Assert.Equal(muon[i], o[i], 1);
        }

        [Fact]
        public void CauHinhQuaLienKet_LuuVaFormMoiDocLai()
        {
            string anh = Path.Combine(Tmp, "chuky.png");
            using (Bitmap b = new Bitmap(4, 2)) b.Save(anh);
            frmEsign f = new frmEsign();
            f.Show();
            string macDinh = null;
            Khi<frmSignConfig>(c =>
            {
                // With nothing saved yet, the form offers 300 x 20 as the default size.
                macDinh = Truong<TextBox>(c, "txtWidth").Text + "x" + Truong<TextBox>(c, "txtHeight").Text;
                Truong<TextBox>(c, "txtTrang").Text = "2";
                Truong<ComboBox>(c, "cboLeNgang").SelectedIndex = 1;
                Truong<ComboBox>(c, "cboLeDoc").SelectedIndex = 0;
                Truong<ComboBox>(c, "cboRenderMode").SelectedIndex = 3;
                Truong<TextBox>(c, "txtImagePath").Text = anh;
                Truong<TextBox>(c, "txtWidth").Text = "120";
                Truong<TextBox>(c, "txtHeight").Text = "40";
                Goi(c, "btnOK_Click", null, EventArgs.Empty);
            });
            // The link opens frmSignConfig; the handler registered above fills it and presses OK,
            // and the values are saved when it returns.
            Goi(f, "linkLabel1_LinkClicked", null, null);
            f.Close();
            Assert.Equal("300x20", macDinh);

            frmEsign moi = new frmEsign();
            moi.Show();
            // A fresh form reads every saved value back, including the image path, which gives a 4
            // x 2 image loaded from that file.
            Assert.Equal(new object[] { 2, 1, 0, 3, anh, 120, 40 },
                new object[] { moi.trang, moi.LeNgang, moi.LeDoc, moi.renderMode, moi.imagePath, moi.SignWidth, moi.SignHeight });
            Assert.Equal(new Size(4, 2), moi.image.Size);
            moi.Close();
        }

        [Fact]
        public void XemTep_ChuaCoChuongTrinhDoc_ThongBao_DaDangKy_MoTep()
        {
            // A script under a .docx name: "opening" it runs it, which shows that the file was started.
            string tep = Path.Combine(Tmp, "mo.docx"), dau = Path.Combine(Tmp, "da mo");
            File.WriteAllText(tep, "#!/bin/sh\ntouch \"" + dau + "\"\n");
            Chay("chmod", "+x \"" + tep + "\"");
            frmEsign f = new frmEsign();
            f.Show();
            DataGridView grd = Truong<DataGridView>(f, "grdFileCanKy");
            Goi(f, "grdFileCanKy_DragDrop", grd, Tha(tep));
            // Column 1, row 0 with a left click selects the only dropped file as the one to view.
            Goi(f, "grdFileCanKy_CellMouseDown", grd, new DataGridViewCellMouseEventArgs(1, 0, 0, 0, new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)));
            bool thongBao = false;
            Khi<frmThongBaoCaiDatExcel>(tb => { thongBao = true; tb.Close(); });
            Goi(f, "button1_Click", null, EventArgs.Empty);
            Assert.True(thongBao);
            // With no handler registered for .docx, the notice replaces opening, so the script
            // never runs.
            Assert.False(File.Exists(dau));

            // An empty key under ClassesRoot is enough for the program to treat .docx as openable.
            Registry.ClassesRoot.CreateSubKey(".docx").Close();
            Goi(f, "grdFileCanKy_CellDoubleClick", grd, new DataGridViewCellEventArgs(1, 0));
            // The file is started asynchronously, so the test polls for up to 50 x 100 ms, about 5
            // s.
            for (int i = 0; i < 50 && !File.Exists(dau); i++) Thread.Sleep(100);
            Assert.True(File.Exists(dau));
            f.Close();
        }

        [Fact]
        public void HuongDan_MoCanhChuongTrinh_KhongMoDuocThiBoXuLyChungBao()
        {
            // The working folder is changed below and restored in finally, so other tests keep
            // their folder.
            string cu = Directory.GetCurrentDirectory();
            string ra = AppDomain.CurrentDomain.BaseDirectory;
            // The guide ships beside the program as a Word 97 document (an OLE compound file).
            Assert.Equal(new byte[] { 0xD0, 0xCF, 0x11, 0xE0 }, File.ReadAllBytes(Path.Combine(ra, "HDSDECUSTOOL.doc")).Take(4));
            Win32Exception khongCo, coTep;
            // The guide is looked up beside the program (here the test runner), whatever the working folder.
            string canh = Path.Combine(Application.StartupPath, "HDSDECUSTOOL.doc");
            try
            {
                Directory.SetCurrentDirectory(Tmp);
                // With Tmp as the working folder and no guide beside the program, opening the
                // guide throws rather than finding a copy elsewhere.
                khongCo = Assert.Throws<Win32Exception>(() => Goi(new MAIN(), "linkLabel1_LinkClicked", null, null));
                File.Copy(Path.Combine(ra, "HDSDECUSTOOL.doc"), canh);
                // Mono 6.8 finds the file (its backslashes are mapped) but its shell-open never reaches
                // xdg-open: a present document gives ERROR_ACCESS_DENIED, a missing one ERROR_FILE_NOT_FOUND.
                coTep = Assert.Throws<Win32Exception>(() => Goi(new MAIN(), "linkLabel1_LinkClicked", null, null));
            }
            finally
            {
                Directory.SetCurrentDirectory(cu);
                File.Delete(canh);
            }
            // Both failures are native Win32 errors, so the codes tell the two cases apart.
            Assert.Equal(2, khongCo.NativeErrorCode);
            Assert.Equal(5, coTep.NativeErrorCode);

            // The handler is a private static method of CyviZo.Program, reached by reflection and
            // attached only while the exception is raised.
            ThreadExceptionEventHandler xuLy = (ThreadExceptionEventHandler)Delegate.CreateDelegate(typeof(ThreadExceptionEventHandler),
                typeof(MAIN).Assembly.GetType("CyviZo.Program").GetMethod("Application_ThreadException", BindingFlags.NonPublic | BindingFlags.Static));
            string hop = null;
            // The predicate limits this callback to the platform's message box form, whose title
            // and text are read before it is closed.
            Khi<Form>(mb => { hop = mb.Text + "|" + NoiDungMessageBox(mb); mb.Close(); }, mb => mb.GetType().Name == "MessageBoxForm");
            Application.ThreadException += xuLy;
            try { Application.OnThreadException(coTep); }
            finally { Application.ThreadException -= xuLy; }
            // The handler's box shows a fixed title and the exception's own message, with nothing
            // added to it.
            Assert.Equal("ETAXSign - An error occured|" + coTep.Message, hop);
        }
    }
}
