// Shared by the Excel and Word stand-ins (stubs/Microsoft.Office.Interop.Excel and .Word),
// which stand in for the Office host programs: the conversion itself is handed to LibreOffice
// headless (Debian packages libreoffice-calc-nogui, libreoffice-writer-nogui).
using System;
using System.Diagnostics;
using System.IO;

namespace OfficeStandIn
{
    internal static class LibreOffice
    {
        // Converts source to the given format (xlsx, docx) and moves the result to target.
        // soffice runs with a private user profile, so it works as root and beside any other
        // instance; a non-zero exit or a missing result throws.
        public static void Convert(string source, string target, string format)
        {
            string work = Path.Combine(Path.GetTempPath(), "soffice-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(work);
            try
            {
                ProcessStartInfo psi = new ProcessStartInfo("soffice",
                    "\"-env:UserInstallation=" + new Uri(Path.Combine(work, "profile")).AbsoluteUri + "\"" +
                    " --headless --convert-to " + format + " --outdir \"" + work + "\" \"" + Path.GetFullPath(source) + "\"");
                psi.UseShellExecute = false;
                psi.RedirectStandardOutput = true;
                psi.RedirectStandardError = true;
                string output;
                int exitCode;
                using (Process p = Process.Start(psi))
                {
                    output = p.StandardOutput.ReadToEnd() + p.StandardError.ReadToEnd();
                    p.WaitForExit();
                    exitCode = p.ExitCode;
                }
                string result = Path.Combine(work, Path.GetFileNameWithoutExtension(source) + "." + format);
                if (exitCode != 0 || !File.Exists(result))
                    throw new IOException("Cannot convert " + source + " to " + format + " (soffice exit " + exitCode + "): " + output);
                if (File.Exists(target)) File.Delete(target);
                File.Move(result, target);
            }
            finally
            {
                Directory.Delete(work, true);
            }
        }
    }
}
