/*
 * Tests of importing economic objects: two drive the import wizard over a small file and check
 * what reaches the Home, and one round-trips an expense through its edit panel. Each wizard test
 * writes a CSV into a new folder and converts it with Wizard.XlsFromCsv. It then saves column
 * settings, named after the file plus .import.settings.xml, in the folder passed as
 * PathToDirectoryWithRecentSettings, so the wizard opens with those columns chosen. Next is
 * expected to pass ChooseSource, ChooseFormatForColumns and ParseRows; ImportAll should reach
 * ImportProces, and a last Next should reach Close.
 */
using System;
using System.IO;
using System.Linq;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects;
using Xunit;
using Massa = GALRIRIX.Economic.Objects.Import.Massa;
using Transactions = GALRIRIX.Economic.Objects.Import.AccountTransactions;

namespace Economic.Tests
{
	public class ObjectsImportTests
	{
		[Fact]
		public void AccountTransactionsWizardImportsIncomeFromFile()
		{
			string dir = Wizard.NewFolder();
			string csv = Path.Combine(dir, "выписка.csv");
			File.WriteAllLines(csv, new[] {
				"Дата;Сумма;Контрагент",
				"2020-02-03;1500,50;ООО Ромашка",
				"2020-02-04;200;ИП Петров" });
			string xls = Wizard.XlsFromCsv(csv);

			// The columns chosen on an earlier run are kept in the wizard's settings folder.
			Transactions.Settings saved = new Transactions.Settings { file_name = xls, type = SourceType.XLS, first_line = 1 };
			// Columns go by sheet letter; A, B and C must land on the date, amount and
			// counterparty that the assertions check.
			saved.columns.Add(new Transactions.ColumnFormat { Name = "A", ParsersAsString = "d" });
			saved.columns.Add(new Transactions.ColumnFormat { Name = "B", ParsersAsString = "i" });
			saved.columns.Add(new Transactions.ColumnFormat { Name = "C", ParsersAsString = "c" });
			saved.Save(Path.Combine(dir, "выписка.import.settings.xml"));

			GALRIRIX.Economic.Objects.Mock.Home home = new GALRIRIX.Economic.Objects.Mock.Home();
			ImportSettings settings = new ImportSettings { Home = home, PathToDirectoryWithRecentSettings = dir, SourceFile = xls };
			using (Wizard wizard = new Wizard(new Transactions.WizardForm(settings)))
			{
				Assert.Equal(StepAssemblyBase.Step.ChooseSource, wizard.Next());
				Assert.Equal(StepAssemblyBase.Step.ChooseFormatForColumns, wizard.Next());
				Assert.Equal(StepAssemblyBase.Step.ParseRows, wizard.Next());
				Assert.Equal(StepAssemblyBase.Step.ImportProces, wizard.ImportAll());
				Assert.Equal(StepAssemblyBase.Step.Close, wizard.Next());
			}

			IAccountTransaction[] items = home.Objects.Cast<IAccountTransaction>().ToArray();
			Assert.Equal(2, items.Length);
			// Items come in file order. The decimal comma of 1500,50 must read as 1500.50,
			// compared to two decimal places.
			Assert.Equal(1500.50, items[0].Amount, 2);
			Assert.Equal(new DateTime(2020, 2, 3), items[0].DateTransaction);
			Assert.Equal("ИП Петров", items[1].Contact);
		}
	
		[Fact]
		public void EstateWizardImportsPropertyFromFile()
		{
			string dir = Wizard.NewFolder();
			string csv = Path.Combine(dir, "имущество.csv");
			File.WriteAllLines(csv, new[] {
				"Наименование;Количество;Стоимость",
				"Автомобиль ГАЗ-3110;1;150000",
				"Станок токарный;3;42000" });
			string xls = Wizard.XlsFromCsv(csv);

			Massa.Settings saved = new Massa.Settings { file_name = xls, type = SourceType.XLS, first_line = 1 };
			saved.columns.Add(new Massa.ColumnFormat { Name = "A", ParsersAsString = "x" });
			saved.columns.Add(new Massa.ColumnFormat { Name = "B", ParsersAsString = "c" });
			saved.columns.Add(new Massa.ColumnFormat { Name = "C", ParsersAsString = "s" });
			saved.Save(Path.Combine(dir, "имущество.import.settings.xml"));

			GALRIRIX.Economic.Objects.Mock.Home home = new GALRIRIX.Economic.Objects.Mock.Home();
			// The Massa settings take the type of the objects to create from the rows.
			Massa.ImportSettingsMassa settings = new Massa.ImportSettingsMassa(typeof(GALRIRIX.Economic.Objects.Massa.MassaObject)) { Home = home, PathToDirectoryWithRecentSettings = dir, SourceFile = xls };
			using (Wizard wizard = new Wizard(new Massa.WizardForm(settings)))
			{
				Assert.Equal(StepAssemblyBase.Step.ChooseSource, wizard.Next());
				Assert.Equal(StepAssemblyBase.Step.ChooseFormatForColumns, wizard.Next());
				Assert.Equal(StepAssemblyBase.Step.ParseRows, wizard.Next());
				Assert.Equal(StepAssemblyBase.Step.ImportProces, wizard.ImportAll());
				Assert.Equal(StepAssemblyBase.Step.Close, wizard.Next());
			}

			IMassaObject[] items = home.Objects.Cast<IMassaObject>().ToArray();
			Assert.Equal(2, items.Length);
			Assert.Equal("Станок токарный", items[1].Name);
			// The second row's quantity 3 and the first row's price 150000 show that each column
			// landed on its own field.
			Assert.Equal(3, items[1].Quantity);
			Assert.Equal(150000, items[0].PriceBalance);
		}

		// An imported expense opened in the import's edit panel and saved without its account link.
		[Fact]
		public void EditedOutcomeKeepsItsDebtorAccount()
		{
			// A blank Outcome receives what the panel saves; the account loaded into the panel
			// must reach it unchanged.
			GALRIRIX.Economic.Objects.AccountTransactions.Outcome saved = new GALRIRIX.Economic.Objects.AccountTransactions.Outcome();
			using (GALRIRIX.Economic.Objects.AccountTransactions.UCOutcome panel = new GALRIRIX.Economic.Objects.AccountTransactions.UCOutcome())
			{
				panel.DataLoad(new GALRIRIX.Economic.Objects.AccountTransactions.Outcome { DeptorAccount = "40702810900000000001" });
				panel.DataSave(saved);
			}

			Assert.Equal("40702810900000000001", saved.DeptorAccount);
		}
}
}
