using System;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using GALRIRIX.Common.UI.Dialogs;
using GALRIRIX.Economic.Import;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;

namespace Economic.Tests
{
	/// <summary>
	/// Drives an import wizard form as the user does: shows it and presses its buttons.
	/// </summary>
	public class Wizard : IDisposable
	{
		public readonly Form Form;
		public readonly WizardBase Steps;

		public Wizard(Form form)
		{
			Form = form;
			Form.Show();
			Steps = Find<WizardBase>(Form);
			Pump();
		}

		public static T Find<T>(Control parent, string name = null) where T : Control
		{
			foreach (Control c in parent.Controls)
			{
				if (c is T && (name == null || c.Name == name)) return (T)c;
				T found = Find<T>(c, name);
				if (found != null) return found;
			}
			return null;
		}

		public static void Pump()
		{
			for (int i = 0; i < 20; i++) { Application.DoEvents(); Thread.Sleep(5); }
		}

		/// <summary>Presses Next and returns the step shown after it.</summary>
		public StepAssemblyBase.Step Next()
		{
			Steps.m_ButtonNext.PerformClick();
			Pump();
			return (StepAssemblyBase.Step)Steps.CurrentStep;
		}

		/// <summary>
		/// Presses "import all" on the parse step, which accepts every row and starts the import;
		/// returns the step shown once the import of the file has ended.
		/// </summary>
		public StepAssemblyBase.Step ImportAll()
		{
			Find<Button>(Steps, "btnOkAll").PerformClick();
			// When the import ends the Next button becomes "Завершить" (finish).
			for (int i = 0; i < 1000 && Steps.m_ButtonNext.Text != "Завершить"; i++) Pump();
			return (StepAssemblyBase.Step)Steps.CurrentStep;
		}

		public void Dispose()
		{
			Form.Dispose();
		}

		/// <summary>
		/// Runs the work while a timer hands each window that opens over the wizard (a question,
		/// an error) to answer.
		/// </summary>
		public static void Answering(Action<Form> answer, Action work)
		{
			using (System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 200 })
			{
				timer.Tick += delegate { foreach (Form f in Application.OpenForms.Cast<Form>().ToList()) answer(f); };
				timer.Start();
				work();
			}
		}

		/// <summary>Says yes to a question box (Mono's MessageBoxForm).</summary>
		public static void SayYes(Form f)
		{
			if (f.GetType().Name == "MessageBoxForm")
				f.Controls.OfType<Button>().First(b => b.Text == "Yes" || b.Text == "&Yes" || b.Text == "Да").PerformClick();
		}

		/// <summary>Says no to a question box (Mono's MessageBoxForm).</summary>
		public static void SayNo(Form f)
		{
			if (f.GetType().Name == "MessageBoxForm")
				f.Controls.OfType<Button>().First(b => b.Text == "No" || b.Text == "&No" || b.Text == "Нет").PerformClick();
		}

		/// <summary>A new empty folder for the file and the wizard's saved settings.</summary>
		public static string NewFolder()
		{
			string dir = Path.Combine(Path.GetTempPath(), "economic-import-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(dir);
			return dir;
		}

		/// <summary>
		/// The estate wizards read Excel only, so the CSV lines are put into the first sheet of an
		/// .xls file.
		/// </summary>
		public static string XlsFromCsv(string csvFile)
		{
			string xls = Path.ChangeExtension(csvFile, ".xls");
			HSSFWorkbook book = new HSSFWorkbook();
			ISheet sheet = book.CreateSheet("Лист1");
			string[] lines = File.ReadAllLines(csvFile);
			for (int r = 0; r < lines.Length; r++)
			{
				IRow row = sheet.CreateRow(r);
				string[] cells = lines[r].Split(';');
				for (int c = 0; c < cells.Length; c++) row.CreateCell(c).SetCellValue(cells[c]);
			}
			using (FileStream stream = File.Create(xls)) book.Write(stream);
			return xls;
		}
	}
}
