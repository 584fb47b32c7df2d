/*
 * Drives frmEsign and clsConvertOffice03To07 through their private handlers, the way a user's
 * drops, clicks and keys would, then checks the grids, counts, messages and files that result. The
 * code under test opens dialogs modally, and the call that shows one returns only after it is
 * closed. So each Khi answer is registered before that call, and its Timer ticks inside the modal
 * loop. Inputs are built in HoTro's temporary folder. HoTro also removes the HKCR
 * .xlsx/.docx/.xls/.pdf keys before each test and restores them, along with the config and fonts,
 * afterwards.
 */
using System;
using System.ComponentModel;
using System.Configuration;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using CyviZo;
using ETASIgn;
using EVTARO.Util;
using EVTAROSign;
using Microsoft.Win32;
using Xunit;

namespace ECUSTOOL.Tests
{
    /// <summary>The rules and error paths that signing, the settings and viewing rest on.</summary>
    public class QuyTacTests : HoTro
    {
        /// <summary>
        /// Reads one column top to bottom as strings; Convert.ToString turns an empty (null) cell
        /// into "", so rows without a value still line up by index.
        /// </summary>
        static string[] Cot(DataGridView grd, string cot)
        {
            return grd.Rows.Cast<DataGridViewRow>().Select(r => Convert.ToString(r.Cells[cot].Value)).ToArray();
        }

        [Fact]
        public void ThemFile_LocDuoiVaTrung_SapXepDanhLaiSTT_XoaBangPhimVaMenu_XoaHet()
        {
            // b, c and txt hold only "x": the list is expected to judge files by extension and
            // existence, not by content.
            string a = TaoPdf("a.pdf", 1), b = Path.Combine(Tmp, "b.xlsx"), c = Path.Combine(Tmp, "c.docx"), txt = Path.Combine(Tmp, "d.txt");
            foreach (string p in new[] { b, c, txt }) File.WriteAllText(p, "x");
            frmEsign f = new frmEsign();
            f.Show();
            DataGridView grd = Truong<DataGridView>(f, "grdFileCanKy");
            Button ky = Truong<Button>(f, "btnSign");
            Assert.False(ky.Enabled);
            // The drop holds a .txt, a path that does not exist, a folder and a second copy of a.
            // Only a, b and c are expected to survive, in drop order, so each of those four must
            // be filtered out.
            Goi(f, "grdFileCanKy_DragDrop", grd, Tha(a, b, txt, Path.Combine(Tmp, "khong co.pdf"), Tmp, c, a));
            Assert.Equal(new[] { a, b, c }, Cot(grd, "DuongDan"));
            Assert.Equal(new[] { "1", "2", "3" }, Cot(grd, "STT"));
            Assert.Equal(new[] { "Chưa ký", "Chưa ký", "Chưa ký" }, Cot(grd, "Ky"));
            Assert.Equal("Danh sách tệp cần ký:3", Truong<GroupBox>(f, "groupBox4").Text);
            // The sign button follows the row count: off when empty, on as soon as a file is
            // listed.
            Assert.True(ky.Enabled);

            // A click on the header picks the grid, the sort renumbers in the new order.
            Goi(f, "grdFileCanKy_MouseDown", grd, new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0));
            // Descending by path puts c.docx, b.xlsx, a.pdf in that order. STT still reads 1, 2,
            // 3, so numbers follow the displayed order, not the order of adding.
            grd.Sort(grd.Columns["DuongDan"], ListSortDirection.Descending);
            Assert.Equal(new[] { c, b, a }, Cot(grd, "DuongDan"));
            Assert.Equal(new[] { "1", "2", "3" }, Cot(grd, "STT"));

            grd.ClearSelection();
            grd.Rows[0].Selected = true;
            // Delete removes the selected top row (c) and the remaining two are renumbered 1, 2.
            Goi(f, "grdFileCanKy_KeyUp", grd, new KeyEventArgs(Keys.Delete));
            Assert.Equal(new[] { b, a }, Cot(grd, "DuongDan"));
            Assert.Equal(new[] { "1", "2" }, Cot(grd, "STT"));
            grd.ClearSelection();
            grd.Rows[1].Selected = true;
            // The context-menu entry removes the selected row, here a at index 1, leaving only b.
            Goi(f, "mnuXoaTep_Click", null, EventArgs.Empty);
            Assert.Equal(new[] { b }, Cot(grd, "DuongDan"));

            // Clearing the list also turns the sign button off and resets the group caption count
            // to 0.
            Goi(f, "xóaToànBộDanhSáchTệpToolStripMenuItem_Click", null, EventArgs.Empty);
            Assert.Empty(Cot(grd, "DuongDan"));
            Assert.False(ky.Enabled);
            Assert.Equal("Danh sách tệp cần ký:0", Truong<GroupBox>(f, "groupBox4").Text);
            f.Close();
        }

        [Fact]
        public void Ky_TepKyLoiToDo_TomTat_PdfKhongDocDuocThiBaoLoiVaKyTiep()
        {
            string mot = TaoPdf("mot trang.pdf", 1), ba = TaoPdf("ba trang.pdf", 3), hong = Path.Combine(Tmp, "hong.pdf");
            File.WriteAllText(hong, "not a pdf");
            frmEsign f = new frmEsign();
            f.Show();
            DatTruong(f, "Certilicate", ChungThu());
            string ra = Directory.CreateDirectory(Path.Combine(Tmp, "ra")).FullName;
            Truong<TextBox>(f, "txtSavePath").Text = ra;
            DataGridView grd = Truong<DataGridView>(f, "grdFileCanKy");
            // Page 3 fails on the one-page file; the rewrite through PDFTech is refused for want of a licence.
            f.trang = 3;
            Goi(f, "grdFileCanKy_DragDrop", grd, Tha(mot, ba));
            string tomTat = null, loi = null;
            // Three answers are queued, one per dialog expected from btnSign_Click: the config
            // dialog, the error box and the summary.
            Khi<frmSignConfig>(c => c.Close()); // cancelled: signs with the current values
            // The filter on Mono's MessageBoxForm is needed because Khi<Form> alone would match
            // the visible frmEsign itself and close it.
            Khi<Form>(mb => { loi = mb.Text + "|" + NoiDungMessageBox(mb); mb.Close(); }, mb => mb.GetType().Name == "MessageBoxForm");
            Khi<frmMsgBox>(b => { tomTat = b.Message; b.Close(); });
            Goi(f, "btnSign_Click", null, EventArgs.Empty);
            Assert.Equal("Error|The PDFTech license key is not valid.", loi);
            // Two files queued, one signed: the failure on the first file does not stop the loop,
            // and the summary counts both.
            Assert.Equal("Ký thành công: 1 tệp\ntrên tổng số: 2 tệp cần ký!", tomTat);
            grd.Refresh(); // painting marks the failed row
            Assert.Equal(new[] { "Ký lỗi", "Chưa ký" }, Cot(grd, "Ky"));
            Assert.Equal(Color.Red, grd.Rows[0].DefaultCellStyle.BackColor);
            // The signed copy is listed as the output folder joined with a backslash and the
            // input's file name.
            Assert.Equal(new[] { ra + "\\ba trang.pdf" }, Cot(Truong<DataGridView>(f, "grdFileDaKy"), "DuongDan"));
            // No "-copy" file is left in the source folder for the file that failed.
            Assert.False(File.Exists(Path.Combine(Tmp, "mot trang-copy.pdf")));

            // A file that PDFTech cannot load either: its message, it is marked failed and the next file is signed.
            Goi(f, "grdFileCanKy_MouseDown", grd, new MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0));
            Goi(f, "xóaToànBộDanhSáchTệpToolStripMenuItem_Click", null, EventArgs.Empty);
            Goi(f, "grdFileCanKy_DragDrop", grd, Tha(hong, mot));
            // With trang back to 0 the box goes on the last page, so the one-page file now signs.
            f.trang = 0;
            // Both captures are reset: the Timers of the first run have stopped, and their forms
            // are remembered as answered, so only the new answers can set them.
            loi = null;
            Khi<Form>(mb => { loi = mb.Text + "|" + NoiDungMessageBox(mb); mb.Close(); }, mb => mb.GetType().Name == "MessageBoxForm");
            tomTat = null;
            Khi<frmSignConfig>(c => c.Close());
            Khi<frmMsgBox>(b => { tomTat = b.Message; b.Close(); });
            Goi(f, "btnSign_Click", null, EventArgs.Empty);
            // The message is the PDF reader's own text for a file without a PDF header.
            Assert.Equal("Error|PDF header signature not found.", loi);
            Assert.Equal("Ký thành công: 1 tệp\ntrên tổng số: 2 tệp cần ký!", tomTat);
            Assert.True(File.Exists(Path.Combine(ra, "mot trang.pdf")));
            // The signed list keeps the entry from the first run and appends the new one as number
            // 2.
            Assert.Equal(new[] { "1", "2" }, Cot(Truong<DataGridView>(f, "grdFileDaKy"), "STT"));
            grd.Refresh();
            Assert.Equal("Ký lỗi", Cot(grd, "Ky")[0]);
            f.Close();
        }

        [Fact]
        public void LoadFromConfigFile_GiaTriSai_BaoLoiTepConfig()
        {
            // This config file is the test assembly's, which HoTro restores afterwards, so the
            // added keys do not outlive the test.
            Configuration cfg = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None);
            cfg.AppSettings.Settings.Add("Height", "45");
            cfg.AppSettings.Settings.Add("Width", "rộng");
            cfg.AppSettings.Settings.Add("LeNgang", "2");
            cfg.Save(ConfigurationSaveMode.Full);
            frmErrHandle hop = null;
            // Registered before the form exists: the error box appears while the form loads the
            // config, so hop is already set when Show returns.
            Khi<frmErrHandle>(e => { hop = e; e.Close(); });
            frmEsign f = new frmEsign();
            f.Show();
            Assert.Equal("Lỗi tệp config", hop.msgError);
            // Parsing "rộng" as a number raises the FormatException that the box carries.
            Assert.IsType<FormatException>(hop.ex);
            // Read up to the bad value; it and the keys after it keep their defaults.
            Assert.Equal(new[] { 45, 300, 0 }, new[] { f.SignHeight, f.SignWidth, f.LeNgang });
            f.Close();
        }

        [Fact]
        public void ViewFile_KhongCoTep_ChuaDangKyXlsxVaXls_DaDangKyThiMo()
        {
            // xls is written but no HKCR .xls key exists, so it stands for an Office file with
            // Office missing.
            string xlsx = Path.Combine(Tmp, "a.xlsx"), xls = Path.Combine(Tmp, "a.xls"), dau = Path.Combine(Tmp, "da mo");
            File.WriteAllText(xls, "x");
            // A script under an .xlsx name: opening it runs it, which shows that the file was started.
            File.WriteAllText(xlsx, "#!/bin/sh\ntouch \"" + dau + "\"\n");
            // The script must be executable for the later start to run it.
            Chay("chmod", "+x \"" + xlsx + "\"");
            string[] thongBao = new string[3];
            Khi<frmMsgBox>(b => { thongBao[0] = b.Message; b.Close(); });
            // A missing path is reported before any registry check.
            clsConvertOffice03To07.ViewFile(Path.Combine(Tmp, "khong co.xlsx"), "1");
            Khi<frmThongBaoCaiDatExcel>(t => { thongBao[1] = t.GetType().Name; t.Close(); });
            // The file exists but HoTro has removed the .xlsx key, so the install notice is shown
            // instead of the file being opened.
            clsConvertOffice03To07.ViewFile(xlsx, "1");
            Khi<frmMsgBox>(b => { thongBao[2] = b.Message; b.Close(); });
            clsConvertOffice03To07.ViewFile(xls, "1");
            Assert.Equal(new[] { "File không tồn tại", "frmThongBaoCaiDatExcel", "Máy tính của bạn chưa cài đặt phần mềm MS Office!" }, thongBao);
            // None of the three calls started the file.
            Assert.False(File.Exists(dau));

            // Adding the bare .xlsx key is enough for ViewFile to start the file.
            Registry.ClassesRoot.CreateSubKey(".xlsx").Close();
            clsConvertOffice03To07.ViewFile(xlsx, "1");
            // The started script runs on its own, so this polls up to 50 × 100 ms = 5 s for its
            // mark file.
            for (int i = 0; i < 50 && !File.Exists(dau); i++) Thread.Sleep(100);
            Assert.True(File.Exists(dau));
        }
    }
}
