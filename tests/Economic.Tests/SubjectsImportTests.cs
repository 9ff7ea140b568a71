/*
 * Tests of the persons import wizard, the merge of an imported subject into an existing one, the
 * person editor and the passport parser. Wizard tests write a ';'-separated UTF-8 file into a new
 * folder and save settings beside it, inline or through SaveCsvSettings. The wizard picks these up
 * as an earlier run's choices: column 1 parsed as a full name, column 2 as an INN. The resume
 * tests rely on the saved row in those settings, and Wizard.Answering answers the dialogs shown
 * while its action runs. Persons are read back from the Home's EconomicItems in file order.
 */
using System.IO;
using System.Linq;
using System.Text;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Import.CSVTools;
using GALRIRIX.Economic.Subjects;
using GALRIRIX.Economic.Subjects.Merger;
using Xunit;
using Subjects = GALRIRIX.Economic.Subjects.Import;

namespace Economic.Tests
{
	public class SubjectsImportTests
	{
		[Fact]
		public void SubjectsWizardImportsPersonsFromCsv()
		{
			string dir = Wizard.NewFolder();
			string csv = Path.Combine(dir, "контрагенты.csv");
			File.WriteAllLines(csv, new[] {
				"Иванов Иван Иванович;771234567890",
				"Петрова Анна Сергеевна;500100732259" }, Encoding.UTF8);

			// The columns chosen on an earlier run are kept in the wizard's settings folder.
			Subjects.Settings saved = new Subjects.Settings { file_name = csv, type = SourceType.CSV_AO };
			saved.CsvProperty = new CSVProperties { Delimiter = ';', Encoding = "utf-8", WithDelimiter = true };
			saved.columns.Add(new Subjects.ColumnFormat { Name = "1", ParsersAsString = "T" });
			saved.columns.Add(new Subjects.ColumnFormat { Name = "2", ParsersAsString = "i" });
			saved.Save(Path.Combine(dir, "контрагенты.import.settings.xml"));

			GALRIRIX.Economic.Subjects.Mock.Home home = new GALRIRIX.Economic.Subjects.Mock.Home();
			ImportSettings settings = new ImportSettings { Home = home, PathToDirectoryWithRecentSettings = dir, SourceFile = csv };
			using (Wizard wizard = new Wizard(new Subjects.WizardForm(settings)))
			{
				Assert.Equal(StepAssemblyBase.Step.ChooseSource, wizard.Next());
				Assert.Equal(StepAssemblyBase.Step.ChooseFormatForColumns, wizard.Next());
				Assert.Equal(StepAssemblyBase.Step.ParseRows, wizard.Next());
				Assert.Equal(StepAssemblyBase.Step.ImportProces, wizard.ImportAll());
				Assert.Equal(StepAssemblyBase.Step.Close, wizard.Next());
			}

			// The first word of each full name must become LastName and the third MiddleName; the
			// INN is read through IRussianTaxInfo.
			INaturalPerson[] persons = home.EconomicItems.Cast<INaturalPerson>().ToArray();
			Assert.Equal(2, persons.Length);
			Assert.Equal("Иванов", persons[0].LastName);
			Assert.Equal("Сергеевна", persons[1].MiddleName);
			Assert.Equal("771234567890", ((IRussianTaxInfo)persons[0]).INN);
		}

		// A file saved with a byte-order mark (as Notepad saves UTF-8): the source step's preview
		// shows the first value as written, without the mark (CSVReader).
		[Fact]
		public void PreviewOfAFileWithAByteOrderMarkShowsTheFirstValueAsWritten()
		{
			string dir = Wizard.NewFolder();
			string csv = Path.Combine(dir, "контрагенты.csv");
			// Encoding.UTF8 writes a byte-order mark at the start of the file, which is the case
			// this test needs.
			File.WriteAllLines(csv, new[] { "Иванов Иван Иванович;771234567890" }, Encoding.UTF8);
			SaveCsvSettings(dir, csv, 0);

			ImportSettings settings = new ImportSettings { Home = new GALRIRIX.Economic.Subjects.Mock.Home(), PathToDirectoryWithRecentSettings = dir, SourceFile = csv };
			using (Wizard wizard = new Wizard(new Subjects.WizardForm(settings)))
			{
				Assert.Equal(StepAssemblyBase.Step.ChooseSource, wizard.Next());
				// Wizard.Find looks the preview grid up by its control name among the steps.
				Xceed.Grid.GridControl preview = Wizard.Find<Xceed.Grid.GridControl>(wizard.Steps, "gridData");
				Assert.Equal("Иванов Иван Иванович", (string)preview.DataRows[0].Cells[0].Value);
			}
		}

		// A file whose first line ends in an empty value (a person without an INN, as Excel saves
		// it): the INN column of the lines below is shown and imported (CSVReader).
		[Fact]
		public void FileWhoseFirstLineEndsEmptyKeepsTheColumnsOfTheLinesBelow()
		{
			string dir = Wizard.NewFolder();
			string csv = Path.Combine(dir, "контрагенты.csv");
			// Worked case: the first line ends with ';' and so has one filled value, while the
			// second has two. The preview's second row must still show its INN in the second
			// column.
			File.WriteAllLines(csv, new[] {
				"Иванов Иван Иванович;",
				"Петрова Анна Сергеевна;500100732259" }, Encoding.UTF8);
			SaveCsvSettings(dir, csv, 0);

			GALRIRIX.Economic.Subjects.Mock.Home home = new GALRIRIX.Economic.Subjects.Mock.Home();
			using (Wizard wizard = new Wizard(new Subjects.WizardForm(new ImportSettings { Home = home, PathToDirectoryWithRecentSettings = dir, SourceFile = csv })))
			{
				Assert.Equal(StepAssemblyBase.Step.ChooseSource, wizard.Next());
				Xceed.Grid.GridControl preview = Wizard.Find<Xceed.Grid.GridControl>(wizard.Steps, "gridData");
				Assert.Equal("500100732259", (string)preview.DataRows[1].Cells[1].Value);
				Assert.Equal(StepAssemblyBase.Step.ChooseFormatForColumns, wizard.Next());
				Assert.Equal(StepAssemblyBase.Step.ParseRows, wizard.Next());
				Assert.Equal(StepAssemblyBase.Step.ImportProces, wizard.ImportAll());
				Assert.Equal(StepAssemblyBase.Step.Close, wizard.Next());
			}

			INaturalPerson[] persons = home.EconomicItems.Cast<INaturalPerson>().ToArray();
			Assert.Equal(2, persons.Length);
			Assert.Equal("500100732259", ((IRussianTaxInfo)persons[1]).INN);
		}

		// The wizard closed after the import of its first block of rows, then reopened and the
		// session resumed: it goes on with the rows after that block, none is imported twice
		// (StepAssemblyBase.ucImportProcess_m_StopEvent).
		[Fact]
		public void SessionClosedBetweenBlocksResumesAfterTheImportedBlock()
		{
			string dir = Wizard.NewFolder();
			string csv = Path.Combine(dir, "контрагенты.csv");
			// Writes RowsPerBlock + 1 lines, one past a full block. Line i gets the letter 'а' + i
			// after the last name and i as the INN's last two digits, so i = 0 gives an INN ending
			// in 00.
			File.WriteAllLines(csv, Enumerable.Range(0, StepAssemblyBase.RowsPerBlock + 1).Select(
				i => string.Format("Иванов{0} Иван Иванович;7712345678{1:00}", (char)('а' + i), i)), Encoding.UTF8);
			SaveCsvSettings(dir, csv, 0);

			GALRIRIX.Economic.Subjects.Mock.Home home = new GALRIRIX.Economic.Subjects.Mock.Home();
			using (Wizard wizard = new Wizard(new Subjects.WizardForm(new ImportSettings { Home = home, PathToDirectoryWithRecentSettings = dir, SourceFile = csv })))
			{
				Assert.Equal(StepAssemblyBase.Step.ChooseSource, wizard.Next());
				Assert.Equal(StepAssemblyBase.Step.ChooseFormatForColumns, wizard.Next());
				Assert.Equal(StepAssemblyBase.Step.ParseRows, wizard.Next());
				// "Импорт" imports the block's rows, accepted as they were recognised.
				wizard.Steps.m_ButtonNext.PerformClick();
				// Pumps the message loop, at most 1000 times, until exactly one block is imported
				// and Next is enabled again. The wizard is then disposed mid-session.
				for (int i = 0; i < 1000 && !(home.EconomicItems.Count == StepAssemblyBase.RowsPerBlock && wizard.Steps.m_ButtonNext.Enabled); i++) Wizard.Pump();
				Assert.Equal(StepAssemblyBase.Step.ImportProces, (StepAssemblyBase.Step)wizard.Steps.CurrentStep);
			}

			// A second wizard on the same Home and folder, as when the user reopens it.
			using (Wizard wizard = new Wizard(new Subjects.WizardForm(new ImportSettings { Home = home, PathToDirectoryWithRecentSettings = dir, SourceFile = csv })))
			{
				StepAssemblyBase.Step step = StepAssemblyBase.Step.Start;
				// Answering yes to resuming is expected to skip the source and column steps and
				// land on ParseRows.
				Wizard.Answering(Wizard.SayYes, () => step = wizard.Next());
				Assert.Equal(StepAssemblyBase.Step.ParseRows, step);
				Assert.Equal(StepAssemblyBase.Step.ImportProces, wizard.ImportAll());
				Assert.Equal(StepAssemblyBase.Step.Close, wizard.Next());
			}

			INaturalPerson[] persons = home.EconomicItems.Cast<INaturalPerson>().ToArray();
			// One block plus one row, with none imported twice. The name expected at index
			// RowsPerBlock ends in 'ю', which is 'а' + 30, so it matches only when RowsPerBlock is
			// 30.
			Assert.Equal(StepAssemblyBase.RowsPerBlock + 1, persons.Length);
			Assert.Equal("Ивановю", persons[StepAssemblyBase.RowsPerBlock].LastName);
		}

		// An unfinished session resumed after its file was replaced by a shorter one: the rows to
		// go on with can't be loaded, and the wizard says so and goes back to the choice of source
		// instead of showing an empty parse step; started over, it shows the file's rows
		// (Step_ParseRowsBase.DataLoad).
		[Fact]
		public void ResumedSessionWhoseRowsCantBeLoadedIsReported()
		{
			string dir = Wizard.NewFolder();
			string csv = Path.Combine(dir, "контрагенты.csv");
			File.WriteAllLines(csv, new[] {
				"Иванов Иван Иванович;771234567890",
				"Петрова Анна Сергеевна;500100732259" }, Encoding.UTF8);
			// The saved row is RowsPerBlock while the file has just two rows, so the resume
			// position lies past the file's end.
			SaveCsvSettings(dir, csv, StepAssemblyBase.RowsPerBlock);

			ImportSettings settings = new ImportSettings { Home = new GALRIRIX.Economic.Subjects.Mock.Home(), PathToDirectoryWithRecentSettings = dir, SourceFile = csv };
			using (Wizard wizard = new Wizard(new Subjects.WizardForm(settings)))
			{
				bool told = false;
				StepAssemblyBase.Step step = StepAssemblyBase.Step.Start;
				// Answers yes to the resume question, then records and closes the error form so
				// the step can go on.
				Wizard.Answering(f =>
				{
					Wizard.SayYes(f);
					if (f.GetType().Name == "FormError") { told = true; f.Close(); }
				}, () => step = wizard.Next());
				Assert.True(told);
				// After the error the wizard is expected at ChooseType, not at ParseRows.
				Assert.Equal(StepAssemblyBase.Step.ChooseType, step);

				// The user starts over from the first row: the file's rows are shown.
				Wizard.Answering(f =>
				{
					Wizard.SayNo(f);
					if (f.GetType().Name == "FormError") f.Close();
				}, () =>
				{
					Assert.Equal(StepAssemblyBase.Step.ChooseSource, wizard.Next());
					Assert.Equal(StepAssemblyBase.Step.ChooseFormatForColumns, wizard.Next());
					Assert.Equal(StepAssemblyBase.Step.ParseRows, wizard.Next());
				});
				// The grid inside the parse step's pnlGrid must hold both rows of the file.
				Assert.Equal(2, Wizard.Find<Xceed.Grid.GridControl>(Wizard.Find<System.Windows.Forms.Panel>(wizard.Steps, "pnlGrid")).DataRows.Count);
			}
		}

		/// <summary>
		/// The settings an earlier run of the wizard left for the file: ';'-separated UTF-8, the
		/// first column a full name, the second an INN, and the row the session stopped at.
		/// </summary>
		private static void SaveCsvSettings(string dir, string csv, int savedLine)
		{
			// The tests pass 0 for a session with no rows imported yet.
			Subjects.Settings saved = new Subjects.Settings { file_name = csv, type = SourceType.CSV_AO, saved_line = savedLine };
			saved.CsvProperty = new CSVProperties { Delimiter = ';', Encoding = "utf-8", WithDelimiter = true };
			saved.columns.Add(new Subjects.ColumnFormat { Name = "1", ParsersAsString = "T" });
			saved.columns.Add(new Subjects.ColumnFormat { Name = "2", ParsersAsString = "i" });
			// Names the settings after the data file, so контрагенты.csv gives
			// контрагенты.import.settings.xml, the same name the inline saves above use.
			saved.Save(Path.Combine(dir, Path.GetFileNameWithoutExtension(csv) + ".import.settings.xml"));
		}

		[Fact]
		public void XlsTestHarnessWritesTheParsedPersons()
		{
			string dir = Wizard.NewFolder();
			string csv = Path.Combine(dir, "контрагенты.csv");
			File.WriteAllLines(csv, new[] {
				"Иванов Иван Иванович;771234567890",
				"Петрова Анна Сергеевна;500100732259" }, Encoding.UTF8);
			string xls = Wizard.XlsFromCsv(csv);
			// The XLS settings carry no CsvProperty and no first_line.
			Subjects.Settings saved = new Subjects.Settings { file_name = xls, type = SourceType.XLS };
			saved.columns.Add(new Subjects.ColumnFormat { Name = "1", ParsersAsString = "T" });
			saved.columns.Add(new Subjects.ColumnFormat { Name = "2", ParsersAsString = "i" });
			string settings = Path.Combine(dir, "settings.xml");
			saved.Save(settings);
			string result = Path.Combine(dir, "result.xml");

			// Building the harness runs the import and writes the parsed persons to result, which
			// is then searched for a last name, a middle name and an INN.
			new Subjects.TestImportXLS(xls, settings, result, new GALRIRIX.Common.SimpleTimeProvider());

			string xml = File.ReadAllText(result, Encoding.Default);
			Assert.Contains("Иванов", xml);
			Assert.Contains("Сергеевна", xml);
			Assert.Contains("500100732259", xml);
		}

		[Fact]
		public void MergeKeepsTheFieldsChosenForTheMergedSubject()
		{
			GALRIRIX.Economic.Subjects.Mock.Home home = new GALRIRIX.Economic.Subjects.Mock.Home();
			INaturalPerson old = home.AddNaturalPerson(null);
			old.LastName = "Иванов";
			GALRIRIX.Economic.Subjects.Mock.NaturalPerson imported = new GALRIRIX.Economic.Subjects.Mock.NaturalPerson();
			imported.LastName = "Иванова";
			// The note records the source row; after the merge, "Импортировано" is expected to
			// become "Обновлено" with the row reference kept.
			imported.Note = "Импортировано из 2-й строки";

			// The user merges the two and corrects the last name of the merged subject.
			Conflict conflict = new Conflict(old, imported, StandardFieldSpecifiers.Get(old));
			((INaturalPerson)conflict.Merged).LastName = "Петров";
			// TakeThis applies the Merged subject, including its corrected last name, onto the
			// existing person in the Home.
			conflict.Decision = GALRIRIX.Merger.ConflictDecision.TakeThis;
			Conflict.Apply(home, new[] { conflict });

			Assert.Equal("Петров", old.LastName);
			Assert.Equal("Обновлено из 2-й строки", old.Note);
		}

		[Fact]
		public void DatesLeftEmptyInThePersonEditorStayEmpty()
		{
			GALRIRIX.Economic.Subjects.Mock.Home home = new GALRIRIX.Economic.Subjects.Mock.Home();
			INaturalPerson person = home.AddNaturalPerson(null);
			using (GALRIRIX.Economic.Subjects.UI.MinimumEditorPePro editor = new GALRIRIX.Economic.Subjects.UI.MinimumEditorPePro())
			{
				editor.DataLoad(person, home);
				// A passport number is typed and the birth date box is left empty; the passport's
				// issue date is never filled.
				Wizard.Find<System.Windows.Forms.TextBox>(editor, "txtPspNo").Text = "123456";
				Wizard.Find<System.Windows.Forms.TextBox>(editor, "txtBrDate").Text = "";
				editor.DataSave(person);
			}
			IAdditionalDataNaturalPerson saved = (IAdditionalDataNaturalPerson)person;
			Assert.Equal("123456", saved.Passport.Number);
			// Empty boxes must save as null dates.
			Assert.Null(saved.Passport.DateOfIssuance);
			Assert.Null(((IBorn)person).BirthDate);

			using (GALRIRIX.Economic.Subjects.UI.MinimumEditorPePro editor = new GALRIRIX.Economic.Subjects.UI.MinimumEditorPePro())
			{
				editor.DataLoad(person, home);
				// Reloading the same person must show both date boxes empty again.
				Assert.Equal("", Wizard.Find<System.Windows.Forms.TextBox>(editor, "txtPspDate").Text);
				Assert.Equal("", Wizard.Find<System.Windows.Forms.TextBox>(editor, "txtBrDate").Text);
			}
		}

		[Fact]
		public void PassportSeriesWrittenAsTwoPairsIsRead()
		{
			GALRIRIX.Economic.Subjects.Mock.NaturalPerson person = new GALRIRIX.Economic.Subjects.Mock.NaturalPerson();
			// Worked case: the series written as the two pairs 45 and 01 keeps its space, and the
			// six digits after it become the number.
			Subjects.PassportFullParser.Instance.ParseToItem("45 01 123456 выдан ОВД Тверского района", person);

			Assert.Equal("45 01", person.Passport.Series);
			Assert.Equal("123456", person.Passport.Number);
		}
	}
}
