/*
 * Lays out and fills three side-by-side name text boxes of a parent control. InitHandlers first
 * equalises the three widths and records spacing constants in setwidths. It then hooks the
 * parent's Resize event so FIO_Parent_Resize can stretch the boxes using the same constants.
 * DataLoad copies a person's name parts into the boxes, or a legal entity's names for any other
 * subject, and DataSave writes the boxes back.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects;

using GALRIRIX.Common;

namespace GALRIRIX.Economic.Subjects.UI
{
	public class FIOPickerTools : ControlBindings
	{
		//--- контролы -----------
		public System.Windows.Forms.TextBox MiddleName;
		public System.Windows.Forms.TextBox LastName;
		public System.Windows.Forms.TextBox FirstName;
		// вспомогательные константы ----
		private int leftindent;
		/// <summary>
		/// rightcoordinate is the right edge of the middle-name box and rightwidthindent is the
		/// parent width, both as measured in setwidths; leftindent is the gap between neighbouring
		/// boxes.
		/// </summary>
		private int rightcoordinate;
		private int rightwidthindent;

		//--- инициализация обработчиков контрола ------
		public override void InitHandlers()
		{
			base.InitHandlers();
			//----------------------------
			setwidths();
			// хэндлеры событий контрола
			FirstName.Enter += new System.EventHandler(this.FirstName_Enter);
			LastName.Enter += new System.EventHandler(this.LastName_Enter);
			MiddleName.Enter += new System.EventHandler(this.MiddleName_Enter);
			// Needs the text boxes to have a parent already, and must come after setwidths,
			// because the handler reads the constants that setwidths computes.
			MiddleName.Parent.Resize += new System.EventHandler(this.FIO_Parent_Resize);
		}
		//--------------------------------------------
		public void DataLoad(INaturalPersonName np)
		{
			FirstName.Text = np.FirstName;
			MiddleName.Text = np.MiddleName;
			LastName.Text = np.LastName;
		}
		//--------------------------------------------
		public void DataLoad(ISubject em)
		{
			if (typeof (INaturalPerson).IsAssignableFrom(em.Type) == true)
			{
				INaturalPerson e = em as INaturalPerson;
				FirstName.Text = e.FirstName;
				MiddleName.Text = e.MiddleName;
				LastName.Text = e.LastName;
			}
			else
			{
				// Any subject whose type is not a natural person is read as ILegalPerson: its
				// short name goes to the first-name box, its full name to the last-name box, and
				// the middle box is cleared.
				ILegalPerson le = em as ILegalPerson;
				FirstName.Text = le.ShortName;
				LastName.Text = le.Name;
				MiddleName.Text = "";
			}
		}
		//--------------------------------------------
		public void DataSave(INaturalPersonName np)
		{
			np.FirstName = FirstName.Text;
			np.MiddleName = MiddleName.Text;
			np.LastName = LastName.Text;
		}
		//--- обработчик Enter контрола FirstName ----
		private void FirstName_Enter(object sender, System.EventArgs e)
		{
			Form frm = FirstName.FindForm();
		}

		//------ обработчик Enter контрола LastName --------
		private void LastName_Enter(object sender, System.EventArgs e)
		{
			LastName.Focus();
		}

		//------ обработчик Enter контрола MiddleName -------
		private void MiddleName_Enter(object sender, System.EventArgs e)
		{
			MiddleName.Focus();
		}
		//-------------------------------------
		// определение колличества изменения координат --------------
		private void setwidths()
		{
			int x0, width, y;
			x0 = MiddleName.Location.X + MiddleName.Width;
			// средняя ширина
			width = (FirstName.Width + LastName.Width + MiddleName.Width) / 3;
			// устанавливаем  ширину контролов (просто скопированный из свойств код - не идеально)
			FirstName.Width = width;
			LastName.Width = width;
			MiddleName.Width = width;
			y = LastName.Location.Y;
			// устанавливаем расположение контролов (просто скопированный из свойств код - не идеально)
			MiddleName.Location = new Point(x0 - width, y);
			// With the designer layout (boxes at X 0, 76 and 152, each 72 wide), x0 is 224 and
			// width is 72, so the boxes stay at 152 and 76, and leftindent comes out as 4.
			FirstName.Location = new Point((LastName.Location.X + x0 - width) / 2, y);
			// вычисление константы для изменения пропорций при изменении размеров контрола -------
			leftindent = FirstName.Location.X - LastName.Location.X - width;
			rightcoordinate = x0;
			rightwidthindent = LastName.Parent.Size.Width;
		}
		//---------------------------
		// при изменении размеров контрола
		private void FIO_Parent_Resize(object sender, System.EventArgs e)
		{
			int widthall, width, rightcoordinate2;
			widthall = LastName.Parent.Size.Width;
			// определение расстояния изменения правого края контрола
			rightcoordinate2 = widthall - rightwidthindent + rightcoordinate;
			// определение изменения ширины контрола
			width = (rightcoordinate2 - LastName.Location.X - leftindent * 2) / 3;
			FirstName.Width = width;
			LastName.Width = width;
			MiddleName.Width = width;
			// определение изменения расположения контролов
			MiddleName.Location = new System.Drawing.Point(rightcoordinate2 - width, MiddleName.Location.Y);
			// Example: the parent grows from 228 to 328, so rightcoordinate2 is 324 and width is
			// (324 - 0 - 8) / 3 = 105; the middle box moves to 219 and the first box to (0 + 324 -
			// 105) / 2 = 109.
			FirstName.Location = new System.Drawing.Point((LastName.Location.X + rightcoordinate2 - width) / 2, FirstName.Location.Y);
		}

	}
}
