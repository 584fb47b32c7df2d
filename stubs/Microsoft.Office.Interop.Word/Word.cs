// Stand-in for Microsoft.Office.Interop.Word (the Word host program through COM), which can't
// be had here: only the members clsConvertOffice03To07 calls. Documents.Open remembers the
// source path; SaveAs has LibreOffice write the .docx (the only format the caller asks for).
namespace Microsoft.Office.Interop.Word
{
    public enum WdSaveFormat { wdFormatDocumentDefault = 16 }

    public class _Application
    {
        public void Quit(ref object saveChanges, ref object originalFormat, ref object routeDocument) { }
    }

    public class ApplicationClass : _Application
    {
        private readonly Documents documents = new Documents();
        public bool Visible { get; set; }
        public Documents Documents { get { return documents; } }
        public _Application Application { get { return this; } }
    }

    public class Documents
    {
        public _Document Open(ref object fileName, ref object a2, ref object a3, ref object a4, ref object a5,
            ref object a6, ref object a7, ref object a8, ref object a9, ref object a10, ref object a11,
            ref object a12, ref object a13, ref object a14, ref object a15, ref object a16)
        {
            return new _Document((string)fileName);
        }
    }

    public class _Document
    {
        private readonly string path;
        public _Document(string path) { this.path = path; }

        public void SaveAs(ref object fileName, ref object fileFormat, ref object a3, ref object a4, ref object a5,
            ref object a6, ref object a7, ref object a8, ref object a9, ref object a10, ref object a11,
            ref object a12, ref object a13, ref object a14, ref object a15, ref object a16)
        {
            OfficeStandIn.LibreOffice.Convert(path, (string)fileName, "docx");
        }

        public void Close(ref object saveChanges, ref object originalFormat, ref object routeDocument) { }
    }
}
