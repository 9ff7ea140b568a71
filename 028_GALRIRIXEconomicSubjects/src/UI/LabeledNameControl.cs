/*
 * Drives three label and text box pairs that belong to a form and shows either company names or
 * person names in them. Init must run before ReadOnly, DataLoad or DataSave, because they index
 * the box array. The mode is kept in isLegal and applied again (titles, plus maximum lengths when
 * a checker is set) whenever the controls or the checker are supplied, so the two setup calls can
 * come in either order. DataLoad picks the mode from the subject's type; DataSave writes back
 * using the current mode.
 */
using System;
using System.Windows.Forms;

namespace GALRIRIX.Economic.Subjects.UI
{
	/// <summary>
	/// Three label and text box rows that show the names of a company (full name, short name,
	/// addressee) or of a person (last, first and middle name), switched by the subject's type.
	/// </summary>
	public class LabeledNameControl
	{
		private Label[] labels;
		private TextBox[] boxes;
		private bool isLegal = true;
		private LengthFieldsChecker checker;

		private static readonly string[] LegalTitles = { "Наименование", "Краткое наименование", "Кому" };
		private static readonly string[] NaturalTitles = { "Фамилия", "Имя", "Отчество" };

		public void Init(Label l1, TextBox t1, Label l2, TextBox t2, Label l3, TextBox t3)
		{
			labels = new Label[] { l1, l2, l3 };
			boxes = new TextBox[] { t1, t2, t3 };
			// Before Init, labels is null and SetMode only stores the mode.
			SetMode(isLegal);
		}

		public void InitMaxLengthForControlsByChecker(LengthFieldsChecker c)
		{
			checker = c;
			SetMode(isLegal);
		}

		public void SetModeForType(Type type)
		{
			// A null type, or any type that does not implement INaturalPerson, selects company
			// mode.
			SetMode(type == null || !typeof(INaturalPerson).IsAssignableFrom(type));
		}

		private void SetMode(bool legal)
		{
			isLegal = legal;
			if (labels == null) return;
			string[] titles = legal ? LegalTitles : NaturalTitles;
			for (int i = 0; i < 3; i++)
				labels[i].Text = titles[i];
			if (checker != null)
			{
				// Row mapping: row 0 is Name or LastName, row 1 ShortName or FirstName, row 2
				// NameTo or MiddleName, with limits from the matching sub-checker.
				boxes[0].MaxLength = legal ? checker.legal_checker.MaxLength_Name : checker.natural_checker.MaxLength_LastName;
				boxes[1].MaxLength = legal ? checker.legal_checker.MaxLength_ShortName : checker.natural_checker.MaxLength_FirstName;
				boxes[2].MaxLength = legal ? checker.legal_checker.MaxLength_NameTo : checker.natural_checker.MaxLength_MiddleName;
			}
		}

		public bool ReadOnly
		{
			set { foreach (TextBox t in boxes) t.ReadOnly = value; }
		}

		public void DataLoad(ISubject s)
		{
			SetModeForType(s.Type);
			ILegalPersonName lp = s as ILegalPersonName;
			INaturalPersonName np = s as INaturalPersonName;
			// If the mode is company but the object does not implement ILegalPersonName (or the
			// reverse), the boxes keep their previous text.
			if (isLegal && lp != null)
			{
				boxes[0].Text = lp.Name; boxes[1].Text = lp.ShortName; boxes[2].Text = lp.NameTo;
			}
			else if (!isLegal && np != null)
			{
				boxes[0].Text = np.LastName; boxes[1].Text = np.FirstName; boxes[2].Text = np.MiddleName;
			}
		}

		public void DataSave(ISubject s)
		{
			// The type is not checked again here; the mode comes from the last DataLoad or
			// SetModeForType call.
			ILegalPersonName lp = s as ILegalPersonName;
			INaturalPersonName np = s as INaturalPersonName;
			if (isLegal && lp != null)
			{
				lp.Name = boxes[0].Text; lp.ShortName = boxes[1].Text; lp.NameTo = boxes[2].Text;
			}
			else if (!isLegal && np != null)
			{
				np.LastName = boxes[0].Text; np.FirstName = boxes[1].Text; np.MiddleName = boxes[2].Text;
			}
		}
	}
}
