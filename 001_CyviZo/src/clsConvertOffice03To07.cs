/*
 * Converts legacy .xls and .doc files to their Open XML formats by driving Excel or Word through
 * COM automation, and offers message and error dialogs plus a viewer that opens files with their
 * registered program. ConvertOffice chooses the converter from the input extension. Each converter
 * starts its own hidden Office instance, opens the source, and saves it in the new format. It then
 * quits that instance, releases its COM references through NAR and forces a garbage collection.
 * The dialog helpers share the static myApp for fonts, and ViewFile reports its failures through
 * them rather than throwing.
 */
using System;
using Microsoft.Office.Interop.Excel;
using System.IO;
using Microsoft.Office.Interop.Word;
using System.Diagnostics;
using System.Runtime.InteropServices;
using EVTARO.Util;

namespace CyviZo
{
    public static class clsConvertOffice03To07
    {

        /// <summary>
        /// Anything other than an existing file whose extension is .xls or .doc, in any letter
        /// case, returns without writing anything. For example, report.XLS takes the Excel path,
        /// while report.pdf or a missing path does nothing.
        /// </summary>
        public static void ConvertOffice(string fileInPath, string fileOutPath)
        {
            System.IO.FileInfo file = new System.IO.FileInfo(fileInPath);
            if (file.Exists)
            {
                if (file.Extension.ToLower().Equals(".xls")){
                    ConvertXlsToXlsx(fileInPath, fileOutPath);
                }
                else if (file.Extension.ToLower().Equals(".doc"))
                {
                    ConvertDocToDocx(fileInPath, fileOutPath);
                }
            }
        }

        /// <summary>
        /// Convert file xls sang file xlsx
        /// </summary>
        /// <param name="fileInPath">File co phan mo rong .xls</param>
        /// <param name="fileOutPath">File kho phan mo rong .xlsx</param>
        public static void ConvertXlsToXlsx(string fileInPath, string fileOutPath)
        {
            try
            {
                // Each call creates its own Excel instance, so the finally block below must quit
                // it whether or not the conversion succeeded.
                Microsoft.Office.Interop.Excel.ApplicationClass excelApplication = new Microsoft.Office.Interop.Excel.ApplicationClass();
                Microsoft.Office.Interop.Excel.Workbook workbook = null;
                Workbooks workBooks = null;
                object path = fileInPath;
                try
                {
                    // This keeps other programs' DDE requests from reaching this instance while it
                    // converts. The setting is turned back off only after a successful save.
                    excelApplication.IgnoreRemoteRequests = true;
                    excelApplication.AlwaysUseClearType = true;
                    workBooks = excelApplication.Workbooks;
                    // The workbook is opened read-only without updating links, so the source file
                    // is left unchanged. The empty strings supply no password.
                    workbook = workBooks.Open(path, // path
                                                false, // updateLinks
                                                true, // readOnly
                                                Type.Missing, // format
                                                "", // password
                                                "", // writeResPassword
                                                Type.Missing, // ignoreReadOnlyRecommended
                                                Type.Missing, // origin
                                                Type.Missing, // delimiter
                                                false, // editable
                                                false, // notify
                                                Type.Missing, // converter
                                                true, // addToMru
                                                true, // local
                                                Type.Missing); // corruptLoad
                    WaitExcel(excelApplication);
                    object outPath = fileOutPath;
                    // xlOpenXMLWorkbook is the .xlsx format, and it is used whatever extension
                    // fileOutPath carries.
                    workbook.SaveAs(outPath,
                                XlFileFormat.xlOpenXMLWorkbook,
                                "",
                                "",
                                false,
                                false,
                                XlSaveAsAccessMode.xlExclusive,
                                XlSaveConflictResolution.xlUserResolution,
                                false,
                                "",
                                "",
                                false);
                    // This waits until Excel reports it is ready again, so the save has finished
                    // before the instance is released.
                    WaitExcel(excelApplication);
                    excelApplication.IgnoreRemoteRequests = false;
                }
                catch (Exception)
                {
                    throw;
                }
                finally
                {
                    // Quit runs before the releases. The workbook, the collection and the
                    // application are each released until their count reaches zero, and the GC
                    // calls then finalise any runtime wrappers still held.
                    try
                    {
                        if (excelApplication != null) excelApplication.Quit();

                        NAR(workbook);
                        NAR(workBooks);
                        NAR(excelApplication);
                        excelApplication = null;

                        GC.Collect();
                        GC.WaitForPendingFinalizers();
                    }
                    catch (Exception)
                    {
                        throw;
                    }
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Convert file doc sang file docx
        /// </summary>
        /// <param name="fileInPath">File co phan mo rong .doc</param>
        /// <param name="fileOutPath">File kho phan mo rong .docx</param>
        public static void ConvertDocToDocx(string fileInPath, object fileOutPath)
        {
            // Word starts hidden, and missingValue fills every optional COM parameter so that Word
            // applies its own defaults.
            Microsoft.Office.Interop.Word.ApplicationClass oWord = new Microsoft.Office.Interop.Word.ApplicationClass();
            object missingValue = System.Reflection.Missing.Value;
            object readOnly = false;
            Microsoft.Office.Interop.Word._Document oDoc = null;
            object path = fileInPath;
            object outPath = fileOutPath;
            // wdFormatDocumentDefault is Word's default .docx document format.
            object outFormat = WdSaveFormat.wdFormatDocumentDefault;
            try
            {
                oWord.Visible = false;

                oDoc = oWord.Documents.Open(ref path, ref missingValue, ref missingValue, ref missingValue, ref missingValue, ref missingValue,
                                            ref missingValue, ref missingValue, ref missingValue, ref missingValue, ref missingValue, ref missingValue,
                                            ref missingValue, ref missingValue, ref missingValue, ref missingValue);
                // Fixed half-second pauses after the open and after the save give Word time to
                // finish. Unlike the Excel path, there is no readiness poll.
                System.Threading.Thread.Sleep(500);
                oDoc.SaveAs(ref outPath, ref outFormat, ref missingValue, ref missingValue, ref missingValue,
                                                    ref missingValue, ref missingValue, ref missingValue, ref missingValue, ref missingValue,
                                                    ref missingValue, ref missingValue, ref missingValue, ref missingValue, ref missingValue,
                                                    ref missingValue);
                System.Threading.Thread.Sleep(500);
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                // oDoc is still null if Open threw. In that case Close is skipped, but Word is
                // still quit and released.
                if (oDoc != null)
                {
                    oDoc.Close(ref missingValue, ref missingValue, ref missingValue);
                }
                ((Microsoft.Office.Interop.Word._Application)oWord.Application).Quit(ref missingValue, ref missingValue, ref missingValue);
                NAR(oWord);
                NAR(oDoc);
                oWord = null;
                oDoc = null;

                GC.Collect();
                GC.WaitForPendingFinalizers();
            }
        }

        /// <summary>
        /// Wait for Excel Apllication to become ready
        /// </summary>
        private static void WaitExcel(Microsoft.Office.Interop.Excel.Application excelApp)
        {
            // Ready is polled every 500 ms. After 60 polls, about 30 seconds, a COMException is
            // thrown, and the caller's finally block still quits Excel.
            short loop = 0;
            while (!excelApp.Ready)
            {
                System.Threading.Thread.Sleep(500);
                loop++;
                if (loop >= 60)
                    throw new COMException("EXCEL application not ready - timeout expired");
            }
        }

        /// <summary>
        /// Checks if PIA for Office is installed
        /// </summary>
        /// <returns>True if available</returns>
        public static bool HasPIAOffice()
        {

            // With throwOnError set to true, this throws when the Excel ProgID is not registered.
            // Only Excel registration is tested, not Word.
            try
            {
                Type oXLApp = Type.GetTypeFromProgID("Excel.Application", true);
                return true;
            }
            catch (Exception)
            {

                return false;
            }
        }

        /// <summary>
        /// Release object ??? ph?t hi?n t?i m?t s? ???ng m?n Excel hay Word không th?t s? b? close th?t s?ng, 
        /// nguyên nhân là do trong code dùng qu?n nhi?u CLR c?nh tr?ng mà không cho nó phóng th?ch 1 cách ch?ng ch? đ?c vào, c?n release
        /// </summary>
        /// <param name="o">object c?n tr?ng giá</param>
        private static void NAR(object o)
        {
            // ReleaseComObject returns the remaining reference count, so the loop repeats until
            // that count is zero. A null or non-COM argument throws, and the empty catch ignores
            // it.
            try
            {
                while ((Marshal.ReleaseComObject(o) > 0))
                {
                }
            }
            catch { }
            finally
            {
                o = null;
            }

        }

        #region "Function"

        /// <summary>
        /// A new frmMsgBox is built on each call, given the shared myApp font, and shown modally.
        /// The call blocks until the user closes it.
        /// </summary>
        public static void MsgBox(string strMess)
        {
            frmMsgBox frmMsg = new frmMsgBox();
            myApp.checkFont();
            myApp.SetTitleFont(frmMsg, false);
            frmMsg.Message = strMess;
            frmMsg.TopMost = false;
            frmMsg.ShowDialog();
        }
        /// <summary>
        /// This follows the MsgBox pattern, and also passes both the exception and the message text
        /// to the form.
        /// </summary>
        public static void ErrorBox(Exception ex, string strMess)
        {
            frmErrHandle frmErr = new frmErrHandle();
            myApp.checkFont();
            myApp.SetTitleFont(frmErr, false);
            frmErr.msgError = strMess;
            frmErr.ex = ex;
            frmErr.ShowDialog();
        }
        /// <summary>
        /// An existing file is opened with the program associated with its extension, found by
        /// looking up that extension under HKEY_CLASSES_ROOT. Failures are shown through ErrorBox
        /// instead of being thrown, and a missing file only produces a message.
        /// </summary>
        public static void ViewFile(string filePath, string fileType)
        {
            try
            {
                if (File.Exists(filePath))
                {
                    // A fileType of "0" takes the PDF branch, which does nothing at all while
                    // MAIN.isFastView is true.
                    if (fileType == "0")
                    {
                        if (!MAIN.isFastView)
                        {
                            try
                            {
                                // A .pdf key under ClassesRoot is taken to mean a PDF reader is
                                // installed. Without that key, the user is told none is installed.
                                Microsoft.Win32.RegistryKey rk = Microsoft.Win32.Registry.ClassesRoot;
                                Microsoft.Win32.RegistryKey keyRootPdf = rk.OpenSubKey(".pdf");
                                if (keyRootPdf != null)
                                {
                                    Process proc1 = new Process();
                                    proc1.StartInfo.FileName = filePath;
                                    proc1.Start();
                                }
                                else
                                {
                                    MsgBox("Máy tính của bạn chưa cài đặt phần mềm đọc file pdf!");
                                }
                            }
                            catch (Exception ex)
                            {
                                ErrorBox(ex, "Lỗi mở file pdf");
                            }
                        }
                    }
                    else
                    {
                        try
                        {
                            FileInfo fileInfo = new FileInfo(filePath);
                            Microsoft.Win32.RegistryKey rk = Microsoft.Win32.Registry.ClassesRoot;
                            Microsoft.Win32.RegistryKey keyRoot = rk.OpenSubKey(fileInfo.Extension);
                            if (keyRoot != null)
                            {
                                // Starting a Process with only a file name opens the file in its
                                // associated application.
                                Process proc = new Process();
                                proc.StartInfo.FileName = filePath;
                                proc.Start();
                            }
                            else
                            {
                                // With no handler registered, .xlsx and .docx files show the
                                // Office install prompt form, while .xls and .doc files show a
                                // message that Office is missing. Any other extension gets no
                                // message at all.
                                if (fileInfo.Extension.Equals(".xlsx", StringComparison.OrdinalIgnoreCase)
                                    || fileInfo.Extension.Equals(".docx", StringComparison.OrdinalIgnoreCase))
                                {
                                    ETASIgn.frmThongBaoCaiDatExcel frm = new ETASIgn.frmThongBaoCaiDatExcel();
                                    frm.ShowDialog();
                                }
                                else if (fileInfo.Extension.Equals(".xls", StringComparison.OrdinalIgnoreCase)
                                    || fileInfo.Extension.Equals(".doc", StringComparison.OrdinalIgnoreCase))
                                {
                                    MsgBox("Máy tính của bạn chưa cài đặt phần mềm MS Office!");
                                }
                            }

                        }
                        catch (Exception ex)
                        {
                            ErrorBox(ex, "Lỗi mở file");
                        }
                    }


                }
                else
                {
                    MsgBox("File không tồn tại");
                }
            }
            catch (Exception ex)
            {
                ErrorBox(ex, "Loi xem file");
            }

        }

        /// <summary>
        /// MsgBox and ErrorBox both use this instance. It is created once, when the class is first
        /// used.
        /// </summary>
        public static EVTARO.Util.clsMyApp myApp = new clsMyApp();

        #endregion
    }
}
