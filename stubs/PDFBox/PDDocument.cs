// Stand-in for PDFBox for .NET (not served): org.apache.pdfbox.pdmodel.PDDocument, an open PDF
// file, handing on to PdfPig. Caller: 007 PdfParser.ParsePdf.
using UglyToad.PdfPig;

namespace org.apache.pdfbox.pdmodel
{
    public class PDDocument
    {
        internal PdfDocument Document { get; private set; }

        private PDDocument(PdfDocument document)
        {
            Document = document;
        }

        /// <summary>Opens the PDF file; a file that is no PDF throws.</summary>
        public static PDDocument load(string fileName)
        {
            return new PDDocument(PdfDocument.Open(fileName));
        }

        public void close()
        {
            Document.Dispose();
        }
    }
}
