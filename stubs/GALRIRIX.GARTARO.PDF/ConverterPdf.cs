// Stand-in for the PDF utility library (not in the parts): GALRIRIX.GARTARO.PDF.Utils.Converter.ConverterPdf,
// a PDF file shown as HTML, one paragraph per text line, handing on to PdfPig's content-order extractor.
// Caller: 010 CourtDocumentsForm.GetHtmlFileFromPDF.
using System.Text;
using System.Web;
using UglyToad.PdfPig;
using UglyToad.PdfPig.Content;
using UglyToad.PdfPig.DocumentLayoutAnalysis.TextExtractor;

namespace GALRIRIX.GARTARO.PDF.Utils.Converter
{
    public static class ConverterPdf
    {
        /// <summary>The HTML body text of the PDF file; a file that is no PDF throws.</summary>
        public static string OpenHtmlFile(string fileName)
        {
            StringBuilder html = new StringBuilder();
            using (PdfDocument document = PdfDocument.Open(fileName))
                foreach (Page page in document.GetPages())
                {
                    html.Append("<div class=\"page\">");
                    foreach (string line in ContentOrderTextExtractor.GetText(page).Split('\n'))
                        html.Append("<p>").Append(HttpUtility.HtmlEncode(line.TrimEnd('\r'))).Append("</p>");
                    html.Append("</div>");
                }
            return html.ToString();
        }
    }
}
