// Stand-in for Microsoft.Office.Interop.Excel (the Excel host program through COM), which
// can't be had here: only the members clsConvertOffice03To07 calls. Open remembers the source
// path; SaveAs has LibreOffice write the .xlsx (the only format the caller asks for).
namespace Microsoft.Office.Interop.Excel
{
    public enum XlFileFormat { xlOpenXMLWorkbook = 51 }
    public enum XlSaveAsAccessMode { xlExclusive = 3 }
    public enum XlSaveConflictResolution { xlUserResolution = 1 }

    public class Application
    {
        private readonly Workbooks workbooks = new Workbooks();
        public bool IgnoreRemoteRequests { get; set; }
        public bool AlwaysUseClearType { get; set; }
        // The conversion runs synchronously in SaveAs, so the application is always ready.
        public bool Ready { get { return true; } }
        public Workbooks Workbooks { get { return workbooks; } }
        public void Quit() { }
    }

    public class ApplicationClass : Application { }

    public class Workbooks
    {
        public Workbook Open(object path, object updateLinks, object readOnly, object format, object password,
            object writeResPassword, object ignoreReadOnlyRecommended, object origin, object delimiter,
            object editable, object notify, object converter, object addToMru, object local, object corruptLoad)
        {
            return new Workbook((string)path);
        }
    }

    public class Workbook
    {
        private readonly string path;
        public Workbook(string path) { this.path = path; }

        public void SaveAs(object fileName, object fileFormat, object password, object writeResPassword,
            object readOnlyRecommended, object createBackup, object accessMode, object conflictResolution,
            object addToMru, object textCodepage, object textVisualLayout, object local)
        {
            OfficeStandIn.LibreOffice.Convert(path, (string)fileName, "xlsx");
        }
    }
}
