using System;
using System.IO;
using GALRIRIX.ReportLib;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;
using Xunit;

namespace ReportLib.Tests
{
	public class SumElement : Element
	{
		public SumElement() : base("SUM", ElementKind.USER, "Сумма") { }
		protected override void _Eval(object context) { _value = "100"; }
	}

	/// <summary>A 035 document generated from its metadata (meta-inf.xml with an XInclude) into a file.</summary>
	public class GenerationTests : IDisposable
	{
		private readonly string _dir = Path.Combine(Path.GetTempPath(), "reportlib-" + Guid.NewGuid().ToString("N"));

		public GenerationTests()
		{
			Directory.CreateDirectory(_dir);
			Config.TheInstance.TplDir = _dir;
			Config.TheInstance.TmpDir = _dir;
			Config.TheInstance.AppPrefix = "APP";
			Config.TheInstance.SilenceMode = true;
			ElementFactory.TheInstance.Register("sum", typeof(SumElement));
			File.WriteAllText(Path.Combine(_dir, "meta-inf.xml"),
				"<documents xmlns:xi='http://www.w3.org/2001/XInclude'><xi:include href='docs.xml'/></documents>");
			File.WriteAllText(Path.Combine(_dir, "docs.xml"), "<list>"
				+ "<document id='act' name='Акт'><form>act.html</form><blank>act.doc</blank><engine>WORD_DOC</engine></document>"
				+ "<document id='book' name='Книга'><form>book.html</form><blank>book.xls</blank><engine>EXCEL_XLS</engine></document></list>");
			File.WriteAllText(Path.Combine(_dir, "act.xml"), "<elements><element id='sum'/></elements>");
			File.WriteAllText(Path.Combine(_dir, "book.xml"), "<elements><element id='sum'/></elements>");
			File.WriteAllText(Path.Combine(_dir, "act.html"), "<html><body><p>Текст формы</p></body></html>");
			File.WriteAllText(Path.Combine(_dir, "act.doc"), "<html><body><p>Сумма: "
				+ "<!--[if supportFields]><span style='mso-element:field-begin'></span> MERGEFIELD APP.SUM \\* MERGEFORMAT <span style='mso-element:field-separator'></span><![endif]-->"
				+ "«SUM»<!--[if supportFields]><span style='mso-element:field-end'></span><![endif]--></p><a name=\"BODY\"></a></body></html>");
			HSSFWorkbook book = new HSSFWorkbook();
			book.CreateSheet("Лист1").CreateRow(1).CreateCell(1).SetCellValue("?");
			IName name = book.CreateName();
			name.NameName = "APP.SUM";
			name.RefersToFormula = "'Лист1'!$B$2";
			using (FileStream s = File.Create(Path.Combine(_dir, "book.xls"))) book.Write(s);
			DocumentFactory.TheInstance.Reset();
			DocumentFactory.TheInstance.LoadDocumentMetainfo();
		}

		public void Dispose() { Directory.Delete(_dir, true); }

		[Fact]
		public void WordDocumentGetsItsFieldsFilledAndItsFormInserted()
		{
			string dst = Path.Combine(_dir, "out.doc");
			IDocument doc = DocumentFactory.TheInstance.Produce("act", null);
			bool interrupted = new GenerationController(doc, false, dst, false).Generate();
			string text = File.ReadAllText(dst);
			Assert.False(interrupted);
			Assert.Contains("Сумма: 100", text);
			Assert.Contains("Текст формы", text);
			Assert.DoesNotContain("MERGEFIELD", text);
		}

		[Fact]
		public void ExcelDocumentGetsItsNamedCellsFilled()
		{
			string dst = Path.Combine(_dir, "out.xls");
			new GenerationController(DocumentFactory.TheInstance.Produce("book", null), false, dst, false).Generate();
			using (FileStream s = File.OpenRead(dst))
				Assert.Equal("100", new HSSFWorkbook(s).GetSheet("Лист1").GetRow(1).GetCell(1).StringCellValue);
		}

		[Fact]
		public void DocumentOfUnknownEngineIsRefused()
		{
			File.WriteAllText(Path.Combine(_dir, "docs.xml"), "<list><document id='x' name='X'><form>act.html</form><engine>PDF</engine></document></list>");
			DocumentFactory.TheInstance.Reset();
			DocumentFactory.TheInstance.LoadDocumentMetainfo();
			Assert.Throws<ApplicationException>(() => new GenerationController(DocumentFactory.TheInstance.Produce("x", null), false));
		}

		[Fact]
		public void DocumentWithoutAFormLeavesTheOthersLoaded()
		{
			File.WriteAllText(Path.Combine(_dir, "docs.xml"), "<list><document id='bare' name='Без формы'><engine>WORD_DOC</engine></document>"
				+ "<document id='act' name='Акт'><form>act.html</form><blank>act.doc</blank><engine>WORD_DOC</engine></document></list>");
			DocumentFactory.TheInstance.Reset();
			DocumentFactory.TheInstance.LoadDocumentMetainfo();
			Assert.Single(DocumentFactory.TheInstance.Produce("act", null).GetElements());
		}
	}
}
