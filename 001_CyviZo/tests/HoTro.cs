using System;
using System.Collections.Generic;
using System.Configuration;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.ExceptionServices;
using System.Security.Cryptography.X509Certificates;
using System.Windows.Forms;
using Microsoft.Win32;
using Xunit;

namespace ECUSTOOL.Tests
{
    /// <summary>
    /// Shared by the test classes: a temporary folder, the forms' private handlers and fields, dialogs
    /// answered by Timers, input files made here. The settings that the tests change are put back:
    /// the config that OpenExeConfiguration(None) opens (under the xunit runner on Mono that is the
    /// test AppDomain's ECUSTOOL.Tests.dll.config, not the runner's), the caption/status fonts and the
    /// HKCR extension keys in Mono's registry, the TepDaKy folder that frmEsign makes beside the
    /// running program (here the runner).
    /// </summary>
    public abstract class HoTro : IDisposable
    {
        protected readonly string Tmp = Path.Combine(Path.GetTempPath(), "ecustool-" + Guid.NewGuid().ToString("N"));
        readonly string cauHinh = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile;
        readonly string cauHinhCu;
        readonly string tepDaKy = Path.Combine(Application.StartupPath, "TepDaKy");
        readonly bool coTepDaKy;
        readonly RegistryKey wm = Registry.CurrentUser.CreateSubKey(@"Control Panel\Desktop\WindowMetrics");
        readonly object[] fontCu;
        static readonly string[] DuoiTep = { ".xlsx", ".docx", ".xls", ".pdf" };
        readonly bool[] daDangKy;
        static readonly List<Timer> timers = new List<Timer>();
        static readonly HashSet<Form> daTraLoi = new HashSet<Form>();

        protected HoTro()
        {
            Directory.CreateDirectory(Tmp);
            cauHinhCu = File.Exists(cauHinh) ? File.ReadAllText(cauHinh) : null;
            coTepDaKy = Directory.Exists(tepDaKy);
            fontCu = new[] { wm.GetValue("CaptionFont"), wm.GetValue("StatusFont") };
            // A Windows font name, as start.sh sets it, so titles stay in Unicode.
            byte[] logFont = new byte[92];
            logFont[0] = 0xF4; logFont[1] = logFont[2] = logFont[3] = 0xFF; logFont[16] = 0x90; logFont[17] = 1;
            System.Text.Encoding.Unicode.GetBytes("Segoe UI").CopyTo(logFont, 28);
            wm.SetValue("CaptionFont", logFont, RegistryValueKind.Binary);
            wm.SetValue("StatusFont", logFont, RegistryValueKind.Binary);
            daDangKy = DuoiTep.Select(d => Registry.ClassesRoot.OpenSubKey(d) != null).ToArray();
            foreach (string d in DuoiTep) Registry.ClassesRoot.DeleteSubKeyTree(d, false);
        }

        public void Dispose()
        {
            foreach (Timer t in timers) t.Stop();
            timers.Clear();
            foreach (Form f in Application.OpenForms.Cast<Form>().ToList()) f.Close();
            if (cauHinhCu == null) File.Delete(cauHinh); else File.WriteAllText(cauHinh, cauHinhCu);
            ConfigurationManager.RefreshSection("appSettings");
            for (int i = 0; i < 2; i++)
                if (fontCu[i] == null) wm.DeleteValue(new[] { "CaptionFont", "StatusFont" }[i], false);
                else wm.SetValue(new[] { "CaptionFont", "StatusFont" }[i], fontCu[i], RegistryValueKind.Binary);
            for (int i = 0; i < DuoiTep.Length; i++)
                if (daDangKy[i]) Registry.ClassesRoot.CreateSubKey(DuoiTep[i]).Close(); else Registry.ClassesRoot.DeleteSubKeyTree(DuoiTep[i], false);
            if (!coTepDaKy && Directory.Exists(tepDaKy)) Directory.Delete(tepDaKy, true);
            Directory.Delete(Tmp, true);
        }

        /// <summary>Calls a (private) method as its event would, rethrowing what it throws.</summary>
        protected static object Goi(object o, string ten, params object[] a)
        {
            try { return o.GetType().GetMethod(ten, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).Invoke(o, a); }
            catch (TargetInvocationException e) { ExceptionDispatchInfo.Capture(e.InnerException).Throw(); throw; }
        }

        protected static T Truong<T>(object o, string ten)
        {
            return (T)o.GetType().GetField(ten, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).GetValue(o);
        }

        protected static void DatTruong(object o, string ten, object v)
        {
            o.GetType().GetField(ten, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).SetValue(o, v);
        }

        /// <summary>
        /// Answers the next shown form of type T (that fits dieuKien) from a Timer, as the user would;
        /// after 60 s every open form is closed so that a missing dialog fails the test, not hangs it.
        /// </summary>
        protected static void Khi<T>(Action<T> traLoi, Func<T, bool> dieuKien = null) where T : Form
        {
            DateTime han = DateTime.Now.AddSeconds(60);
            Timer t = new Timer { Interval = 100 };
            timers.Add(t);
            t.Tick += (s, e) =>
            {
                T f = Application.OpenForms.OfType<T>().FirstOrDefault(x => x.Visible && !daTraLoi.Contains(x) && (dieuKien == null || dieuKien(x)));
                if (f != null)
                {
                    t.Stop();
                    daTraLoi.Add(f);
                    traLoi(f);
                }
                else if (DateTime.Now > han)
                {
                    t.Stop();
                    foreach (Form o in Application.OpenForms.Cast<Form>().ToList()) o.Close();
                }
            };
            t.Start();
        }

        /// <summary>Files dropped on a list, as from a file manager.</summary>
        protected static DragEventArgs Tha(params string[] tep)
        {
            return new DragEventArgs(new DataObject(DataFormats.FileDrop, tep), 0, 0, 0, DragDropEffects.Move, DragDropEffects.Move);
        }

        /// <summary>The text of a MessageBox (Mono keeps it in MessageBoxForm.msgbox_text).</summary>
        protected static string NoiDungMessageBox(Form f)
        {
            return Truong<string>(f, "msgbox_text");
        }

        /// <summary>Writes a file in the temporary folder and turns it into fmt with LibreOffice.</summary>
        protected string TaoTep(string ten, string noiDung, string fmt)
        {
            string nguon = Path.Combine(Tmp, ten);
            File.WriteAllText(nguon, noiDung);
            Chay("soffice", "\"-env:UserInstallation=file://" + Tmp + "/lo\" --headless" +
                (nguon.EndsWith(".txt") ? " --infilter=\"Text (encoded):UTF8\"" : "") + " --convert-to " + fmt + " --outdir \"" + Tmp + "\" \"" + nguon + "\"");
            return Path.ChangeExtension(nguon, fmt);
        }

        protected string TaoPdf(string ten, int soTrang)
        {
            string p = Path.Combine(Tmp, ten);
            using (FileStream fs = File.Create(p))
            {
                iTextSharp.text.Document d = new iTextSharp.text.Document(iTextSharp.text.PageSize.A4);
                iTextSharp.text.pdf.PdfWriter.GetInstance(d, fs);
                d.Open();
                for (int i = 1; i <= soTrang; i++)
                {
                    d.NewPage();
                    d.Add(new iTextSharp.text.Paragraph("Trang " + i));
                }
                d.Close();
            }
            return p;
        }

        /// <summary>A self-signed certificate with its private key, as the picker would give it.</summary>
        protected X509Certificate2 ChungThu()
        {
            Chay("openssl", "req -x509 -newkey rsa:2048 -nodes -days 2 -subj /CN=Ky_Thu -keyout " + Tmp + "/k.pem -out " + Tmp + "/c.pem");
            Chay("openssl", "pkcs12 -export -in " + Tmp + "/c.pem -inkey " + Tmp + "/k.pem -out " + Tmp + "/c.pfx -passout pass:x" +
                " -certpbe PBE-SHA1-3DES -keypbe PBE-SHA1-3DES -macalg sha1");
            return new X509Certificate2(Tmp + "/c.pfx", "x", X509KeyStorageFlags.Exportable);
        }

        protected static void Chay(string chuongTrinh, string thamSo)
        {
            using (Process p = Process.Start(new ProcessStartInfo(chuongTrinh, thamSo) { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true }))
            {
                p.StandardOutput.ReadToEnd();
                p.StandardError.ReadToEnd();
                p.WaitForExit();
                Assert.Equal(0, p.ExitCode);
            }
        }
    }
}
