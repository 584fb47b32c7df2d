// Stand-in for the outside library ESignLibrary (ESignLibrary.ESign), which can't be had here:
// a working replacement with only the members frmEsign calls. GetCertificate lets the user pick
// a certificate with a private key from CurrentUser\My; ETAXSign writes a PDF with a visible
// PKCS#7 (CMS, SHA-256) signature made by iTextSharp.LGPLv2.Core. The Office signing is in
// ESign.Office.cs.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Security.Cryptography.X509Certificates;
using System.Windows.Forms;
using iTextSharp.text.pdf;
using iTextSharp.text.pdf.security;
using Org.BouncyCastle.Security;

namespace ESignLibrary
{
    public static partial class ESign
    {
        /// <summary>Image drawn by signRender 2 and 3.</summary>
        public static Image signImage;
        /// <summary>Page of the box: 0 the last page, otherwise that page number.</summary>
        public static int trang;
        /// <summary>0 left, 1 centre, 2 right.</summary>
        public static int LeNgang;
        /// <summary>0 top, 1 bottom.</summary>
        public static int LeDoc;
        /// <summary>0 text, 1 signer's name and text, 2 image and text, 3 image alone.</summary>
        public static int signRender;
        public static int signWidth = 300;
        public static int signHeight = 20;

        // Distance of the box from the page edges, in points.
        const float Le = 20;

        public static X509Certificate2 GetCertificate(IntPtr owner, string title, string message)
        {
            List<X509Certificate2> certs = new List<X509Certificate2>();
            X509Store store = new X509Store(StoreName.My, StoreLocation.CurrentUser);
            store.Open(OpenFlags.ReadOnly);
            foreach (X509Certificate2 c in store.Certificates)
                if (c.HasPrivateKey) certs.Add(c);
            store.Close();
            if (certs.Count == 0) return null;

            using (Form f = new Form())
            {
                f.Text = title;
                f.FormBorderStyle = FormBorderStyle.FixedDialog;
                f.MinimizeBox = f.MaximizeBox = f.ShowInTaskbar = false;
                f.StartPosition = FormStartPosition.CenterParent;
                f.ClientSize = new Size(460, 250);
                Label lbl = new Label { Text = message, Location = new Point(10, 10), AutoSize = true };
                ListBox list = new ListBox { Location = new Point(10, 32), Size = new Size(440, 174) };
                foreach (X509Certificate2 c in certs)
                    list.Items.Add(c.GetNameInfo(X509NameType.SimpleName, false) + " - " +
                        c.GetNameInfo(X509NameType.SimpleName, true) + " - " + c.NotAfter.ToString("dd/MM/yyyy"));
                list.SelectedIndex = 0;
                list.DoubleClick += (s, e) => f.DialogResult = DialogResult.OK;
                Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(290, 216) };
                Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(375, 216) };
                f.AcceptButton = ok;
                f.CancelButton = cancel;
                f.Controls.AddRange(new Control[] { lbl, list, ok, cancel });
                if (f.ShowDialog(Control.FromHandle(owner)) != DialogResult.OK || list.SelectedIndex < 0) return null;
                return certs[list.SelectedIndex];
            }
        }

        public static bool ETAXSign(X509Certificate2 cert, string inPath, string outPath)
        {
            PdfReader reader = null;
            bool created = false;
            try
            {
                reader = new PdfReader(inPath);
                int page = trang == 0 ? reader.NumberOfPages : trang;
                iTextSharp.text.Rectangle pg = reader.GetPageSizeWithRotation(page);
                float x = LeNgang == 0 ? pg.Left + Le : LeNgang == 1 ? pg.Left + (pg.Width - signWidth) / 2 : pg.Right - Le - signWidth;
                float y = LeDoc == 0 ? pg.Top - Le - signHeight : pg.Bottom + Le;
                using (FileStream fs = new FileStream(outPath, FileMode.Create))
                {
                    created = true;
                    // Appended as an incremental update, so earlier signatures stay valid.
                    PdfStamper stamper = PdfStamper.CreateSignature(reader, fs, '\0', null, true);
                    PdfSignatureAppearance sap = stamper.SignatureAppearance;
                    sap.SetVisibleSignature(new iTextSharp.text.Rectangle(x, y, x + signWidth, y + signHeight), page, null);
                    sap.Acro6Layers = true;
                    sap.SignDate = DateTime.Now;
                    sap.Layer2Text = "Ký bởi: " + cert.GetNameInfo(X509NameType.SimpleName, false) +
                        "\nNgày ký: " + sap.SignDate.ToString("dd/MM/yyyy HH:mm:ss");
                    iTextSharp.text.Font font = UnicodeFont();
                    if (font != null) sap.Layer2Font = font;
                    iTextSharp.text.Image img = null;
                    if (signImage != null)
                        using (MemoryStream ms = new MemoryStream())
                        {
                            signImage.Save(ms, ImageFormat.Png);
                            img = iTextSharp.text.Image.GetInstance(ms.ToArray());
                        }
                    if (signRender == 1)
                        sap.Render = PdfSignatureAppearance.SignatureRender.NameAndDescription;
                    else if (signRender == 2 && img != null)
                    {
                        sap.Render = PdfSignatureAppearance.SignatureRender.GraphicAndDescription;
                        sap.SignatureGraphic = img;
                    }
                    else if (signRender == 3 && img != null)
                    {
                        sap.Image = img;
                        sap.ImageScale = -1;
                        sap.Layer2Text = "";
                    }
                    MakeSignature.SignDetached(sap, new X509Certificate2Signature(cert, "SHA-256"),
                        new[] { DotNetUtilities.FromX509Certificate(cert) }, null, null, null, 0, CryptoStandard.Cms);
                }
                return true;
            }
            catch (Exception)
            {
                if (created) File.Delete(outPath);
                return false;
            }
            finally
            {
                if (reader != null) reader.Close();
            }
        }

        // A font with Vietnamese letters for the box text (Arial on Windows, DejaVu Sans on Linux);
        // null leaves iTextSharp's Helvetica.
        static iTextSharp.text.Font UnicodeFont()
        {
            foreach (string f in new[] { Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Fonts), "arial.ttf"),
                                         "/usr/share/fonts/truetype/dejavu/DejaVuSans.ttf" })
                if (File.Exists(f)) return new iTextSharp.text.Font(BaseFont.CreateFont(f, BaseFont.IDENTITY_H, BaseFont.EMBEDDED));
            return null;
        }
    }
}
