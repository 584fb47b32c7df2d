// Stand-in for the outside library PDFTech (PDFTech.PDFDocument), which can't be had here: only
// the members frmEsign calls. A new document for a path starts with one blank page; LoadPdf reads
// a PDF through iTextSharp.LGPLv2.Core and appends its pages. The real library checks License
// before it writes; this stand-in holds no valid key and refuses every key, so Save writes
// nothing and answers false with the licence error.
using System;
using System.Collections.Generic;
using System.Text;
using iTextSharp.text;
using iTextSharp.text.pdf;

namespace PDFTech
{
    public class PDFDocument
    {
        public static string License;

        // One entry per page: the reader and page number it comes from, or null for a blank page.
        List<KeyValuePair<PdfReader, int>> list = new List<KeyValuePair<PdfReader, int>>();
        List<PdfReader> readers = new List<PdfReader>();

        public PDFPages Pages;
        /// <summary>Number (from 1) of the current page.</summary>
        public int CurrentPage = 1;
        public string Error = "";

        public PDFDocument(string path)
        {
            list.Add(new KeyValuePair<PdfReader, int>(null, 0));
            Pages = new PDFPages(list);
        }

        public void LoadPdf(string file, string password)
        {
            PdfReader reader = string.IsNullOrEmpty(password) ? new PdfReader(file) : new PdfReader(file, Encoding.UTF8.GetBytes(password));
            readers.Add(reader);
            for (int i = 1; i <= reader.NumberOfPages; i++) list.Add(new KeyValuePair<PdfReader, int>(reader, i));
            CurrentPage = list.Count;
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
            list.Clear();
        }
    }

    public class PDFPages
    {
        List<KeyValuePair<PdfReader, int>> list;

        internal PDFPages(List<KeyValuePair<PdfReader, int>> list)
        {
            this.list = list;
        }

        /// <summary>Removes page number <paramref name="page"/> (from 1).</summary>
        public void Delete(int page)
        {
            list.RemoveAt(page - 1);
        }
    }
}
