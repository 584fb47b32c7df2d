using iTextSharp.text.pdf;

namespace EVTAROUtilC
{
    public static class PDFUtil
    {
        /// <summary>
        /// True when the PDF has at least one signature field that holds a signature.
        /// </summary>
        public static bool IsSignedPdf(object path)
        {
            PdfReader reader = new PdfReader(path.ToString());
            try
            {
                return reader.AcroFields.GetSignatureNames().Count > 0;
            }
            finally
            {
                reader.Close();
            }
        }
    }
}
