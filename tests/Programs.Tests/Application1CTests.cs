using System;
using System.Collections.Generic;
using System.IO;
using GALRIRIX.Interop.Application1C.Interfaces;
using GALRIRIX.Interop.Application1C.Objects;
using Xunit;

namespace Programs.Tests
{
    public class Application1CTests : IDisposable
    {
        private const string InfoBaseXml = @"<?xml version=""1.0"" encoding=""utf-8""?>
<ИнформационнаяБаза>
  <Перечисление.ЮрФизЛицо><Имя>ЮрЛицо</Имя></Перечисление.ЮрФизЛицо>
  <Перечисление.ЮрФизЛицо><Имя>ФизЛицо</Имя></Перечисление.ЮрФизЛицо>
  <Перечисление.ТипыКонтактнойИнформации><Имя>Адрес</Имя></Перечисление.ТипыКонтактнойИнформации>
  <Справочник.РасчетныеСчета><Код>1</Код><Номер>40702810900000000001</Номер></Справочник.РасчетныеСчета>
  <Справочник.Контрагенты><Код>1</Код><Наименование>Поставщики</Наименование><ЭтоГруппа>1</ЭтоГруппа><ОсновнойСчет /><ВидКонтрагента /></Справочник.Контрагенты>
  <Справочник.Контрагенты><Код>2</Код><Наименование>Петров Иван</Наименование><ЭтоГруппа>0</ЭтоГруппа><ОсновнойСчет>Справочник.РасчетныеСчета:1</ОсновнойСчет><ВидКонтрагента>Перечисление.ЮрФизЛицо:ФизЛицо</ВидКонтрагента></Справочник.Контрагенты>
</ИнформационнаяБаза>";

        private readonly string folder = Path.Combine(Path.GetTempPath(), "infobase-" + Guid.NewGuid().ToString("N"));

        public Application1CTests()
        {
            Directory.CreateDirectory(folder);
            File.WriteAllText(Path.Combine(folder, "infobase.xml"), InfoBaseXml);
        }

        public void Dispose()
        {
            Directory.Delete(folder, true);
        }

        [Fact]
        public void Platform77_reads_catalog_items_with_their_account_and_kind()
        {
            IServer1C server = new Server1C();
            Assert.True(server.Initialize(false, true, "/d\"" + folder + "\" "));
            IReference contractors = server.CreateReference("Справочник.Контрагенты");
            var read = new List<string>();

            contractors.SelectItems(false);
            while (contractors.GetItem(true))
            {
                if (contractors.IsGroup()) continue;
                IReference account = new Reference(server);
                ((IUpdate)account).Update(contractors.GetAttrib("ОсновнойСчет"));
                IEnum kind = new GALRIRIX.Interop.Application1C.Objects.Enum(server);
                ((IUpdate)kind).Update(contractors.GetAttrib("ВидКонтрагента"));
                read.Add(contractors.Code + " " + contractors.Description + " " + account.Selected() + " " + account.GetAttrib("Номер") + " " + kind.Number());
            }
            server.Dispose();

            Assert.Equal(new[] { "2 Петров Иван 1 40702810900000000001 1" }, read);
        }

        [Fact]
        public void Queried_reference_falls_back_to_the_plain_selection_when_the_query_cannot_run()
        {
            var server = new Server1C_8();
            Assert.True(server.Initialize("File=\"" + folder + "\";Usr=\"\";"));
            var contractors = (QueriedReference)server.CreateReference("Контрагенты", true);
            var names = new List<object>();

            contractors.SelectItems(false);
            while (contractors.GetItem(true)) names.Add(contractors.GetAttrib("Наименование"));
            server.Dispose();

            Assert.True(contractors.m_IsManualTypeReference);
            Assert.Equal(new object[] { "Поставщики", "Петров Иван" }, names);
        }

        [Fact]
        public void Connection_settings_keep_slashes_and_semicolons_inside_quoted_values()
        {
            var cp = new GALRIRIX.Interop.Application1C.ConnectionParams();
            Assert.True(cp.SetConnectionSettings(GALRIRIX.Interop.Application1C.Version.r1C77, "/n\"Ivan\" /d\"C:/Bases/Trade\" "));
            Assert.Equal("C:/Bases/Trade", cp.LocalFile1C);

            Assert.True(cp.SetConnectionSettings(GALRIRIX.Interop.Application1C.Version.r1С80, "Usr=\"Ivan\";Pwd=\"a;b\";File=\"C:\\Base\";"));
            Assert.Equal("C:\\Base", cp.LocalFile1C);
        }

        public class PlatformOperation
        {
            private int entry;
            public double GetEntryByNumber(object number) { entry = Convert.ToInt32(number); return entry <= 2 ? 1.0 : 0.0; }
            public double Sum { get { return entry * 100.0; } }
        }

        public class PlatformDocument
        {
            public object Operation { get; } = new PlatformOperation();
        }

        [Fact]
        public void Entry_by_number_reads_that_entry_of_the_operation()
        {
            var document = new GALRIRIX.Interop.Application1C.Objects.Document(null);
            document.Update(new PlatformDocument());

            Assert.Equal(200.0, document.Operation.Entry(2).Sum);
            Assert.Null(document.Operation.Entry(3));
        }
    }
}
