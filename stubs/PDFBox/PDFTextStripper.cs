// Stand-in for PDFBox for .NET (not served): org.apache.pdfbox.util.PDFTextStripper, the text
// of a PDF in reading order, a line break after each line and each page, handing on to PdfPig's
// content-order extractor. Caller: 007 PdfParser.ParsePdf.
using System.Text;
using org.apache.pdfbox.pdmodel;
using UglyToad.PdfPig.Content;
using UglyToad.PdfPig.DocumentLayoutAnalysis.TextExtractor;

namespace org.apache.pdfbox.util
{
    public class PDFTextStripper
    {
        public string getText(PDDocument document)
        {
            StringBuilder text = new StringBuilder();
            foreach (Page page in document.Document.GetPages())
                text.Append(ContentOrderTextExtractor.GetText(page)).Append('\n');
            return text.ToString();
        }
    }
}
