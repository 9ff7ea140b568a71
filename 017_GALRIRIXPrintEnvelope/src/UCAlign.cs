/*
 * Lets the user pick horizontal and vertical alignment from two drop-down lists and exposes the
 * choice as AlignMode values. The list texts link the two sides: AlignX and AlignY map the
 * selected text back to a mode, and the setters select the text that TextX and TextY produce. Any
 * change of selection in either list is passed on through the parameterless ChangeEvent, so
 * subscribers read AlignX and AlignY themselves.
 */
using GALRIRIX.Commons;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace GALRIRIX.PrintEnvelope
{
	public class UCAlign : UserControl
	{
		public delegate void ChangeHandler();

		private const string ALGN_X_LEFT = "Влево";

		private const string ALGN_X_MIDDLE = "По центру";

		private const string ALGN_X_RIGHT = "Вправо";

		private const string ALGN_Y_LEFT = "По верху";

		private const string ALGN_Y_MIDDLE = "По центру";

		private const string ALGN_Y_RIGHT = "По низу";

		private const string ALGN_X_NONE = "Без выравнивания";

		private ComboBox cboxAlignX;

		private Label lAlignX;

		private Label lAlignY;

		private Label lAlign;

		private ComboBox cboxAlignY;

		private Container components;

		private ChangeHandler changeEvent;

		/// <summary>
		/// Returns None when nothing is selected or the text matches none of the three horizontal
		/// entries; the no-alignment entry added by UseNone falls into that case.
		/// </summary>
		public AlignMode AlignX
		{
			get
			{
				object selectedItem = this.cboxAlignX.SelectedItem;
				if (selectedItem != null)
				{
					string text = selectedItem.ToString();
					if (text != null)
					{
						if (text == "Влево")
						{
							return AlignMode.Left;
						}
						if (text == "По центру")
						{
							return AlignMode.Middle;
						}
						if (text == "Вправо")
						{
							return AlignMode.Right;
						}
					}
				}
				return AlignMode.None;
			}
			set
			{
				string value2 = UCAlign.TextX(value);
				this.cboxAlignX.SelectedItem = value2;
			}
		}

		/// <summary>
		/// The vertical texts reuse the same enum, with top mapped to Left and bottom to Right; for
		/// example, selecting "По низу" yields AlignMode.Right.
		/// </summary>
		public AlignMode AlignY
		{
			get
			{
				object selectedItem = this.cboxAlignY.SelectedItem;
				if (selectedItem != null)
				{
					string text = selectedItem.ToString();
					if (text != null)
					{
						if (text == "По верху")
						{
							return AlignMode.Left;
						}
						if (text == "По центру")
						{
							return AlignMode.Middle;
						}
						if (text == "По низу")
						{
							return AlignMode.Right;
						}
					}
				}
				return AlignMode.None;
			}
			set
			{
				string value2 = UCAlign.TextY(value);
				this.cboxAlignY.SelectedItem = value2;
			}
		}

		/// <summary>
		/// Set-only, and it changes just the two lists, leaving the labels as they are.
		/// </summary>
		public bool Enabled
		{
			set
			{
				this.cboxAlignX.Enabled = value;
				this.cboxAlignY.Enabled = value;
			}
		}

		/// <summary>
		/// Any value other than Left, Middle or Right gets the no-alignment text, which the list
		/// holds only after UseNone has run.
		/// </summary>
		public static string TextX(AlignMode mode)
		{
			AlignMode alignMode = mode;
			switch (alignMode)
			{
			case AlignMode.Left:
				return "Влево";
			case AlignMode.Middle:
				return "По центру";
			case AlignMode.Right:
				return "Вправо";
			default:
				return "Без выравнивания";
			}
		}

		public static string TextY(AlignMode mode)
		{
			AlignMode alignMode = mode;
			switch (alignMode)
			{
			case AlignMode.Left:
				return "По верху";
			case AlignMode.Middle:
				return "По центру";
			case AlignMode.Right:
				return "По низу";
			default:
				return "Без выравнивания";
			}
		}

		public event ChangeHandler ChangeEvent
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add
			{
				this.changeEvent += value;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove
			{
				this.changeEvent -= value;
			}
		}

		public UCAlign()
		{
			this.InitializeComponent();
			// The designer code has already filled both lists, and clearing them first keeps each
			// entry from appearing twice.
			this.cboxAlignX.Items.Clear();
			this.cboxAlignX.Items.Add("Влево");
			this.cboxAlignX.Items.Add("По центру");
			this.cboxAlignX.Items.Add("Вправо");
			this.cboxAlignY.Items.Clear();
			this.cboxAlignY.Items.Add("По верху");
			this.cboxAlignY.Items.Add("По центру");
			this.cboxAlignY.Items.Add("По низу");
		}

		/// <summary>
		/// Appends the no-alignment entry to the end of each list; calling it more than once adds
		/// duplicates.
		/// </summary>
		public void UseNone()
		{
			this.cboxAlignX.Items.Add("Без выравнивания");
			this.cboxAlignY.Items.Add("Без выравнивания");
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && this.components != null)
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.cboxAlignX = new ComboBox();
			this.lAlignX = new Label();
			this.lAlignY = new Label();
			this.lAlign = new Label();
			this.cboxAlignY = new ComboBox();
			this.SuspendLayout();
			this.cboxAlignX.Anchor = (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
			this.cboxAlignX.DropDownStyle = ComboBoxStyle.DropDownList;
			this.cboxAlignX.Items.AddRange(new object[]
			{
				"Влево",
				"По центру",
				"Вправо"
			});
			this.cboxAlignX.Location = new Point(108, 32);
			this.cboxAlignX.Name = "cboxAlignX";
			this.cboxAlignX.Size = new Size(80, 21);
			this.cboxAlignX.TabIndex = 17;
			this.cboxAlignX.SelectedValueChanged += new EventHandler(this.cboxAlignX_SelectedValueChanged);
			this.lAlignY.Location = new Point(12, 60);
			this.lAlignY.Name = "lAlignY";
			this.lAlignY.Size = new Size(92, 21);
			this.lAlignY.TabIndex = 16;
			this.lAlignY.Text = "По вертикали:";
			this.lAlignY.TextAlign = ContentAlignment.MiddleLeft;
			this.lAlignX.Location = new Point(12, 32);
			this.lAlignX.Name = "lAlignX";
			this.lAlignX.Size = new Size(92, 21);
			this.lAlignX.TabIndex = 15;
			this.lAlignX.Text = "По горизонтали:";
			this.lAlignX.TextAlign = ContentAlignment.MiddleLeft;
			this.lAlign.Font = new Font("Tahoma", 8.25f, FontStyle.Bold, GraphicsUnit.Point, 204);
			this.lAlign.Location = new Point(4, 4);
			this.lAlign.Name = "lAlign";
			this.lAlign.Size = new Size(184, 23);
			this.lAlign.TabIndex = 14;
			this.lAlign.Text = "Выровнять:";
			this.lAlign.TextAlign = ContentAlignment.MiddleLeft;
			this.cboxAlignY.Anchor = (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
			this.cboxAlignY.DropDownStyle = ComboBoxStyle.DropDownList;
			this.cboxAlignY.Items.AddRange(new object[]
			{
				"По верху",
				"По центру",
				"По низу"
			});
			this.cboxAlignY.Location = new Point(108, 60);
			this.cboxAlignY.Name = "cboxAlignY";
			this.cboxAlignY.Size = new Size(80, 21);
			this.cboxAlignY.TabIndex = 18;
			this.cboxAlignY.SelectedValueChanged += new EventHandler(this.cboxAlignY_SelectedValueChanged);
			base.Controls.Add(this.cboxAlignY);
			base.Controls.Add(this.cboxAlignX);
			base.Controls.Add(this.lAlignY);
			base.Controls.Add(this.lAlignX);
			base.Controls.Add(this.lAlign);
			base.Name = "UCAlign";
			base.Size = new Size(192, 88);
			this.ResumeLayout(false);
		}

		/// <summary>
		/// Does nothing when no handler is attached.
		/// </summary>
		private void OnChange()
		{
			if (this.changeEvent != null)
			{
				this.changeEvent();
			}
		}

		private void cboxAlignX_SelectedValueChanged(object sender, EventArgs e)
		{
			this.OnChange();
		}

		/// <summary>
		/// Public entry point that raises ChangeEvent just as a user change of the vertical list
		/// would.
		/// </summary>
		public void RevertAlignY(object sender, EventArgs e)
		{
			this.cboxAlignY_SelectedValueChanged(sender, e);
		}

		private void cboxAlignY_SelectedValueChanged(object sender, EventArgs e)
		{
			this.OnChange();
		}
	}
}
