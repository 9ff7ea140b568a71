/*
 * Drives the envelope printing library in memory. Printer parameters are loaded from a key=value
 * file, sample envelope data is filled in, and a PrinterComposition draws onto a Bitmap through
 * GraphicsPrinterOutput. Drawing tests check the result with HasInk, which samples pixels for
 * anything not white. Other tests cover the print preview window, saving and reloading parameters,
 * copying a blank, word wrapping into fixed-length lines, and writing a declared value in digits
 * and in words.
 */
using System.Drawing;
using System.IO;
using GALRIRIX.PrintEnvelope;
using GALRIRIX.PrintEnvelope.CustomBlank;
using Xunit;

namespace Services.Tests
{
    public class PrintEnvelopeTests
    {
        [Fact]
        public void EnvelopeIsLaidOutIntoAnImage()
        {
            string paramsFile = Path.GetTempFileName();
            // The printable area is the A4 sheet in inches, 8.27 by 11.69, and the paper size is
            // the same sheet in hundredths of an inch, 827 by 1169.
            File.WriteAllLines(paramsFile, new[] {
                "IsRealPrinter=False", "",
                "PrintableArea.Left=0", "PrintableArea.Top=0", "PrintableArea.Right=8.27", "PrintableArea.Bottom=11.69", "",
                "PaperSize.PaperName=A4", "PaperSize.Width=827", "PaperSize.Height=1169" });
            ConstPrinterParams printerParams = new ConstPrinterParams();
            printerParams.LoadFromFile(paramsFile);

            Data data = new Data();
            data.FillSampleData();
            using (Bitmap image = new Bitmap(800, 1130))
            using (Graphics graphics = Graphics.FromImage(image))
            {
                graphics.Clear(Color.White);
                GraphicsPrinterOutput output = new GraphicsPrinterOutput();
                output.SetGraphics(graphics);
                PrinterComposition printer = new PrinterComposition(printerParams);
                printer.outputs.Add(output);

                PrintEnvelopeManager manager = new PrintEnvelopeManager(printer, new[] { data }, false, "test");
                // The three calls are made in the order of a one-page print job: begin, one page,
                // end.
                manager.Begin_Print();
                manager.Print_Page();
                manager.End_Print();

                Assert.True(HasInk(image));
            }
        }

        [Fact]
        public void PrintPreviewOpensOverTheEnvelopes()
        {
            string opened = null;
            // ShowPrintPreview does not return while its window is open. A WinForms timer ticking
            // on the same message loop finds the preview form among OpenForms and closes it, which
            // lets the call return and the test go on.
            var timer = new System.Windows.Forms.Timer { Interval = 500 };
            timer.Tick += (s, e) =>
            {
                // OpenForms is copied to a list first, because closing a form changes the
                // collection while it is being walked.
                foreach (System.Windows.Forms.Form form in System.Linq.Enumerable.ToList(System.Linq.Enumerable.Cast<System.Windows.Forms.Form>(System.Windows.Forms.Application.OpenForms))) if (form.GetType().Name == "FormPrintPreview") { opened = form.GetType().Name; form.Close(); }
            };
            timer.Start();
            Data data = new Data();
            data.FillSampleData();
            GALRIRIX.PrintEnvelopeAPI.PrintEnvelope.ShowPrintPreview(null, new[] { data });
            timer.Stop();
            Assert.Equal("FormPrintPreview", opened);
        }

        [Fact]
        public void PrinterParamsSavedWithoutPaperSizeLoadAgain()
        {
            string paramsFile = Path.GetTempFileName();
            // A default ConstPrinterParams has no paper size to save. Loading that file must leave
            // PaperSize null rather than fail.
            new ConstPrinterParams().SaveToFile(paramsFile);

            ConstPrinterParams printerParams = new ConstPrinterParams();
            printerParams.LoadFromFile(paramsFile);
            Assert.Null(printerParams.PaperSize);
        }

        [Fact]
        public void BlankWithoutPagesKeepsItsTypeWhenCopied()
        {
            // A named template with no pages goes through a string round trip, and the copy must
            // still report Notify as its type.
            ICustomBlank copy = FileUtils.CloneUsingString(new CustomBlankTemplate { Name = "Пустой" });
            Assert.Equal(ETypeBlank.Notify, copy.TypeBlank);
        }

        [Fact]
        public void WordsLeftOverGoOnTheEmptyLines()
        {
            FieldSpecification field = new FieldSpecification();
            System.Collections.IList lines = field.NormalLocation.Lines;
            // There are three lines of length 10. The 12-character word fits none of them, yet it
            // gets the second line to itself, and cc moves on to the third line instead of being
            // dropped.
            for (int i = 0; i < 3; i++) lines.Add(new TextLineLocation { Length = 10 });
            using (TextWrapper wrapper = new TextWrapper("aa bbbbbbbbbbbb cc", 1f, field, new PrinterComposition(new ConstPrinterParams())))
            {
                wrapper.Wrap(WrapType.Word);
                Assert.Equal("aa", wrapper.Lines[lines[0]]);
                Assert.Equal("bbbbbbbbbbbb", wrapper.Lines[lines[1]]);
                Assert.Equal("cc", wrapper.Lines[lines[2]]);
            }
        }

        [Fact]
        public void BackgroundThatCannotBeClarifiedIsStillDrawn()
        {
            // Graphics.FromImage throws for indexed pixel formats, so this 8bpp background cannot
            // be altered through Graphics. The test checks that it is still drawn.
            using (Bitmap background = new Bitmap(10, 10, System.Drawing.Imaging.PixelFormat.Format8bppIndexed))
            using (Bitmap image = new Bitmap(100, 100))
            using (Graphics graphics = Graphics.FromImage(image))
            {
                graphics.Clear(Color.White);
                GraphicsPrinterOutput output = new GraphicsPrinterOutput();
                output.SetGraphics(graphics);
                PrinterComposition printer = new PrinterComposition(new ConstPrinterParams());
                printer.outputs.Add(output);

                printer.DrawImage(background, 0, 0, 20, 20, true);
                Assert.True(HasInk(image));
            }
        }

        /// <summary>
        /// Checks every second pixel in each direction, a quarter of the image. It returns true at
        /// the first pixel whose ARGB value differs from opaque white.
        /// </summary>
        private static bool HasInk(Bitmap image)
        {
            for (int x = 0; x < image.Width; x += 2)
                for (int y = 0; y < image.Height; y += 2)
                    if (image.GetPixel(x, y).ToArgb() != Color.White.ToArgb()) return true;
            return false;
        }

        [Fact]
        public void DeclaredValueIsPrintedInDigitsAndInWords()
        {
            var data = new Data { Price = 1234.5 };
            // Replace turns a period decimal separator into a comma, so the check holds whichever
            // culture formats 1234.5.
            Assert.Equal("Ценность 1234,5руб.(Одна тысяча двести тридцать четыре рубля 50 копеек)",
                data.PriceToPrint.Replace("1234.5", "1234,5"));

            // With isRussianVersion false, the label and the currency words change, and only the
            // start of the text is compared.
            data.isRussianVersion = false;
            data.Price = 21;
            Assert.StartsWith("Цінність 21(двадцать одна гривна ноль копеек", data.PriceToPrint);
        }
    }
}
