// Stand-in for the outside library PDFTech (PDFTech.PDFDocument), which can't be had here: only
// the members frmEsign calls. LoadPdf reads a PDF through iTextSharp.LGPLv2.Core and holds it
// until Save or Abort. The real library checks License before it writes; this stand-in holds no
// valid key and refuses every key, so Save writes nothing and answers false with the licence
// error. With nothing ever written, no page list is kept.
using System.Collections.Generic;
using System.Text;
using iTextSharp.text.pdf;

namespace PDFTech
{
    public class PDFDocument
    {
        public static string License;

        List<PdfReader> readers = new List<PdfReader>();

        public PDFPages Pages = new PDFPages();
        /// <summary>Number (from 1) of the current page: a new document's one blank page.</summary>
        public int CurrentPage = 1;
        public string Error = "";

        public PDFDocument(string path)
        {
        }

        public void LoadPdf(string file, string password)
        {
            readers.Add(string.IsNullOrEmpty(password) ? new PdfReader(file) : new PdfReader(file, Encoding.UTF8.GetBytes(password)));
        }

        public bool Save()
        {
            // The source files are let go; nothing is written without a valid licence.
            foreach (PdfReader r in readers) r.Close();
            Error = "The PDFTech license key is not valid.";
            return false;
        }

        public void Abort()
        {
            foreach (PdfReader r in readers) r.Close();
            readers.Clear();
        }
    }

    public class PDFPages
    {
        /// <summary>Page number <paramref name="page"/> (from 1) would be left out of what Save writes; Save writes nothing.</summary>
        public void Delete(int page)
        {
        }
    }
}
