/*
 * Holds a fixture that opens the shared DBCommon connection to a local PostgreSQL database, and
 * parser tests that use it. MakeRulingPdf writes a one-page PDF of text lines with PdfPig. The
 * tests pass such a file to PdfParser.ParsePdf, which fills a ProcedureInfo and returns whether it
 * succeeded. They also check the meeting date parser under the Russian culture, and that a missing
 * file is reported as not parsed.
 */
using System;
using System.Data;
using System.IO;
using GALRIRIX.GARTARO.Data;
using GALRIRIX.GARTARO.Data.BO;
using GALRIRIX.GARTARO.WebForms.Model;
using Npgsql;
using UglyToad.PdfPig.Core;
using UglyToad.PdfPig.Writer;
using Xunit;

namespace WebForms.Tests
{
    /// <summary>Opens g_Connection on the local test database that scripts/db.sh prepares.</summary>
    public class DatabaseFixture
    {
        public DatabaseFixture()
        {
            // A connection is opened only when none is set or the current one is not open, so the
            // fixtures made for several test classes share one connection.
            if (DBCommon.g_Connection == null || DBCommon.g_Connection.State != ConnectionState.Open)
            {
                var conn = new NpgsqlConnection("Host=localhost;Port=5432;Database=gartaro;Username=gartaro;Password=gartaro");
                conn.Open();
                DBCommon.g_Connection = conn;
            }
        }
    }

    public class PdfParserTests : IClassFixture<DatabaseFixture>
    {
        /// <summary>
        /// Lines are set in 9-point text on a 595 by 842 point page, which is the A4 size. They
        /// start at y 800, near the top since PDF y grows upward, and each line goes 14 points
        /// lower.
        /// </summary>
        private static string MakeRulingPdf(params string[] lines)
        {
            var builder = new PdfDocumentBuilder();
            // The font is read from a fixed path, so it must exist on the machine. It carries
            // Cyrillic glyphs, which lets the Russian lines be written and read back.
            var font = builder.AddTrueTypeFont(File.ReadAllBytes("/usr/share/fonts/truetype/dejavu/DejaVuSans.ttf"));
            var page = builder.AddPage(595, 842);
            double y = 800;
            foreach (var line in lines)
            {
                page.AddText(line, 9, new PdfPoint(30, y), font);
                y -= 14;
            }
            // A GUID in the name keeps files from separate runs apart. The file is left in the
            // temp folder.
            string path = Path.Combine(Path.GetTempPath(), "ruling_" + Guid.NewGuid().ToString("N") + ".pdf");
            File.WriteAllBytes(path, builder.Build());
            return path;
        }

        [Fact]
        public void RulingFillsTheProcedureAndFindsTheCourt()
        {
            // The court contact, made once in the test database.
            var contacts = ContactBO.ExistsByName("Арбитражный суд города Москвы");
            if (contacts.Contact.Count == 0)
                contacts.Contact.AddContactRow(ContactBO.NewContactRow(contacts));
                contacts.Contact[contacts.Contact.Count - 1].lastname = "Арбитражный суд города Москвы";
            // When the lookup found nothing, the one new Added row is saved and its id is used.
            // Otherwise the first found contact's id is used, so later runs reuse the same court.
            Guid courtId = contacts.Contact.Count == 1 && contacts.Contact[0].RowState == DataRowState.Added
                ? ContactBO.Create(contacts) : contacts.Contact[0].contact_id;

            // The lines give the parser a court header, a case number after the number sign and a
            // phrase introducing a procedure, which the assertions below expect it to pick out.
            string path = MakeRulingPdf(
                "АРБИТРАЖНЫЙ СУД ГОРОДА МОСКВЫ",
                "ОПРЕДЕЛЕНИЕ",
                "г. Москва 12 марта 2024 г. Дело № А40-12345/2024",
                "Арбитражный суд города Москвы в составе судьи Петрова П.П.",
                "определил: ввести в отношении должника процедуру наблюдения.");
            var info = new ProcedureInfo();

            bool parsed = GALRIRIX.GARTARO.WebForms.PdfParser.PdfParser.ParsePdf(path, info);

            Assert.True(parsed);
            Assert.Equal("А40-12345/2024", info.OrderNumber);
            Assert.Equal(new Guid("00000005-0000-0000-0000-000000000000"), info.ProcedureType);
            Assert.Equal("Арбитражный суд города Москвы", info.Judge);
            // JudgeId must equal the contact made or found above, so the court name taken from the
            // text must be matched to that stored contact.
            Assert.Equal(courtId, info.JudgeId);
        }

        [Fact]
        public void SessionInAugustGivesItsDate()
        {
            var culture = System.Threading.Thread.CurrentThread.CurrentCulture;
            // The date is parsed under the Russian culture, and the finally block puts the earlier
            // culture back for later tests on this thread.
            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("ru-RU");
            try
            {
                Assert.Equal("15.08.2024", GALRIRIX.GARTARO.WebForms.PdfParser.PdfParser.ParseMeetingDate(
                    "судебное заседание по рассмотрению отчета назначить на 15 августа 2024 года на 10 часов 00 минут в помещении суда"));
            }
            finally
            {
                System.Threading.Thread.CurrentThread.CurrentCulture = culture;
            }
        }

        [Fact]
        public void MissingFileIsNotParsed()
        {
            // A path that does not exist must give false rather than throw.
            Assert.False(GALRIRIX.GARTARO.WebForms.PdfParser.PdfParser.ParsePdf("/nonexistent/ruling.pdf", new ProcedureInfo()));
        }
    }
}
