using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Xceed.SmartUI;
using Xceed.SmartUI.Controls.MenuBar;
using MenuItem = Xceed.SmartUI.Controls.MenuBar.MenuItem;

namespace GALRIRIX.PrintEnvelope
{
	// фиксим неккорекное поведение
	public class MyMenuItem : MenuItem
	{
		private int iWidth;
		/// <summary>
		/// Height of one text line; each item is two lines tall, 42 pixels.
		/// </summary>
		private int lineHeight = 21;

		public MyMenuItem(int width)
		{
			// Leaves 2 pixels so the item fits inside the button width.
			iWidth = width - 2;
		}

		protected override Size CalculateSize(Graphics graphics, Font font, System.Drawing.StringFormat format)
		{
			// The base result is ignored; the base call is kept and the item size is fixed by the
			// button width.
			base.CalculateSize(graphics, font, format);
			return new Size(iWidth, 2 * lineHeight);
		}
	}

	// упрощает работу с контекстным волшебным меню
	public class MenuHelper
	{
		protected IList actions;
		protected LinkLabel lnkAddress;
		protected SmartItemClickEventHandler handler;

		/// <summary>
		/// используется в ucCommon для формирования меню быстрой подстановки адресов
		/// </summary>
		/// <param name="actions">наименование позиций меню</param>
		/// <param name="lnkAddress">ссылка для подключения события</param>
		public MenuHelper(IList actions, LinkLabel lnkAddress)
		{
			this.lnkAddress = lnkAddress;
			this.actions = actions;
		}

		/// <summary>
		/// используется в ucCommon для формирования меню быстрой подстановки адресов
		/// </summary>
		/// <param name="actions">наименование позиций меню</param>
		/// <param name="lnkAddress">ссылка для подключения события</param>
		public MenuHelper(IList actions, LinkLabel lnkAddress, SmartItemClickEventHandler handler)
		{
			this.handler = handler;
			this.lnkAddress = lnkAddress;
			this.actions = actions;
		}

		/// <summary>
		/// заполняет контектное междю по событию
		/// </summary>
		/// <param name="dropDownMenu">контекстное меню</param>
		/// <param name="actions">Address -  текст который ставим в лейбл, index - текст самого события</param>
		protected void _PopulateMenuItem(SmartItem dropDownMenu, IList actions)
		{
			MenuItem item = null;

			// Entries with a null Address or Index get no item; a handler given to the constructor
			// replaces the default one, which copies the item text into the link.
			foreach (AddressContact aa in actions)
			{
				if (aa.Address != null && aa.Index != null)
				{
					item = new MenuItem(aa.Type);
					item.Tag = aa;
					item.Enabled = true;
					item.Click += handler != null ? handler : new SmartItemClickEventHandler(_Item_Click);
					dropDownMenu.Items.Add(item);
				}
			}
		}

		/// <summary>
		/// добавлят в лейбл вытянутый текст
		/// </summary>
		private void _Item_Click(object sender, SmartItemClickEventArgs e)
		{
			MenuItem item = sender as MenuItem;
			// Clearing first makes the next assignment change Text even when the same text is
			// picked again.
			lnkAddress.Text = string.Empty;
			lnkAddress.Text = item.Text;
		}
	}

	public class MyMenuHelper
	{
		#region Делегат

		public delegate void EditData(Data data);

		#endregion Делегат

		#region Поля

		protected Data[] actions;
		protected ToolBarButton btnEdit;
		protected EditData delegateEditData;

		#endregion Поля

		#region Конструкторы

		/// <summary>
		/// используется в ucCommon для формирования меню быстрой подстановки адресов
		/// </summary>
		/// <param name="actions">наименование позиций меню</param>
		/// <param name="btnEdit">кнопка, по ширине которой строится меню</param>
		public MyMenuHelper(Data[] actions, ToolBarButton btnEdit)
		{
			this.btnEdit = btnEdit;
			this.actions = actions;
		}

		/// <summary>
		/// используется в ucCommon для формирования меню быстрой подстановки адресов
		/// </summary>
		/// <param name="actions">наименование позиций меню</param>
		/// <param name="btnEdit">кнопка, по ширине которой строится меню</param>
		public MyMenuHelper(Data[] actions, ToolBarButton btnEdit, EditData delegateEditData)
		{
			this.delegateEditData = delegateEditData;
			this.btnEdit = btnEdit;
			this.actions = actions;
		}

		#endregion Конструкторы

		#region Методы

		/// <summary>
		/// заполняет контектное меню по событию
		/// </summary>
		/// <param name="dropDownMenu">контекстное меню</param>
		/// <param name="actions">Address -  текст который ставим в лейбл, index - текст самого события</param>
		protected void _PopulateMyMenuItem(SmartItem dropDownMenu, Data[] actions)
		{
			MyMenuItem item = null;

			foreach (Data data in actions)
			{
				// Every item is sized to the edit button's width at the moment the menu is built.
				item = new MyMenuItem(btnEdit.Rectangle.Width);
				item.Tag = data;
				item.Enabled = true;
				item.Click += new SmartItemClickEventHandler(_Item_Click);
				item.Paint += new SmartItemPaintEventHandler(_Item_Paint);

				dropDownMenu.Items.Add(item);
			}
		}

		/// <summary>
		/// передаёт выбранные данные на редактирование
		/// </summary>
		private void _Item_Click(object sender, SmartItemClickEventArgs e)
		{
			if (this.delegateEditData != null)
			{
				// The item's Tag holds its profile, and it is passed to the edit callback.
				this.delegateEditData(((MyMenuItem)sender).Tag as Data);
			}
		}

		/// <summary>
		/// рисует красиво попап меню
		/// </summary>
		private void _Item_Paint(object sender, SmartItemPaintEventArgs e)
		{
			MyMenuItem item = sender as MyMenuItem;
			Graphics g = e.Graphics;
			Data data = item.Tag as Data;
			System.Reflection.Assembly myAssembly = GetType().Assembly;
			// The edit icon is read from the assembly resources each time an item is painted.
			Image img = Image.FromStream(myAssembly.GetManifestResourceStream("PrintEnvelope.edit.png"));

			int sizeImage = img.Width + 8;

			// Two rows: the recipient in bold at the top and the sender from mid-height, both to
			// the right of the icon and its 8 pixel gap.
			Rectangle toRect = new Rectangle(item.DisplayRectangle.Left + sizeImage, 2, this.btnEdit.Rectangle.Width, item.Font.Height);
			Rectangle fromRect = new Rectangle(item.DisplayRectangle.Left + sizeImage, item.IdealSize.Height / 2, this.btnEdit.Rectangle.Width, item.Font.Height);

			string toName = string.Format("Кому: {0}", (data != null) ? data.ToName : string.Empty);
			string fromName = string.Format("От кого: {0}", (data != null) ? data.FromName : string.Empty);

			toName = getSuccinctText(g, toName, item.Font, this.btnEdit.Rectangle.Width - sizeImage);
			fromName = getSuccinctText(g, fromName, item.Font, this.btnEdit.Rectangle.Width - sizeImage);

			g.DrawImage(img, new Point(4, 0));
			g.DrawString(toName, new Font(item.Font, FontStyle.Bold), new SolidBrush(item.ForeColor), toRect);
			g.DrawString(fromName, item.Font, new SolidBrush(item.ForeColor), fromRect);
		}

		// под строку -- показываем ...
		private string getSuccinctText(Graphics g, string line, Font font, int cellWidth)
		{
			// The 3 pixel margin keeps text off the edge; an overlong line drops three characters
			// and is then shortened further.
			if (g.MeasureString(line, font).Width > cellWidth - 3)
			{
				string temp = line.Substring(0, line.Length - 3);
				line = GetSecondSuccinctText(g, temp, font, cellWidth);
			}
			return line;
		}

		// в цикле -- показываем под стоку ...
		private string GetSecondSuccinctText(Graphics g, string line, Font font, int cellWidth)
		{
			string ellipsis = "…";
			if (line.Length > 0 && g.MeasureString(line + ellipsis, font).Width > cellWidth - 3)
			{
				string shorter = line.Substring(0, System.Math.Max(0, line.Length - 3));
				// Drops three characters each round until the text plus the ellipsis fits or no text is left; a
				// 12-character line tried at 9 then 6 ends as, say, the first 6 characters and
				// "…".
				return this.GetSecondSuccinctText(g, shorter, font, cellWidth);
			}
			else
			{
				return string.Format("{0}{1}", line, ellipsis);
			}
		}

		#endregion Методы
	}
}
