// Stand-in for the outside library PDFTech (PDFTech.PDFDocument), which can't be had here: a
// working replacement with only the members frmEsign calls. A new document for a path starts
// with one blank page; LoadPdf appends the pages of a PDF; Save writes all pages to the path as
// a rewritten PDF through iTextSharp.LGPLv2.Core's PdfCopy and lets the sources go. License is
// kept and not checked.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using iTextSharp.text;
using iTextSharp.text.pdf;

namespace PDFTech
{
    public class PDFDocument
    {
        public static string License;

        string path;
        // One entry per page: the reader and page number it comes from, or null for a blank page.
        List<KeyValuePair<PdfReader, int>> list = new List<KeyValuePair<PdfReader, int>>();
        List<PdfReader> readers = new List<PdfReader>();

        public PDFPages Pages;
        /// <summary>Number (from 1) of the current page.</summary>
        public int CurrentPage = 1;
        public string Error = "";

        public PDFDocument(string path)
        {
            this.path = path;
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
            try
            {
                using (FileStream fs = new FileStream(path, FileMode.Create))
                {
                    Document d = new Document();
                    PdfCopy copy = new PdfCopy(d, fs);
                    d.Open();
                    foreach (KeyValuePair<PdfReader, int> p in list)
                        if (p.Key == null) copy.AddPage(PageSize.A4, 0);
                        else copy.AddPage(copy.GetImportedPage(p.Key, p.Value));
                    d.Close();
                }
                return true;
            }
            catch (Exception ex)
            {
                Error = ex.Message;
                return false;
            }
            finally
            {
                // The source files are let go once written.
                foreach (PdfReader r in readers) r.Close();
            }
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
