/*
 * Turns a 16x16 picture into a button that edits the date shown by the control just to its left. A
 * click finds that control and, if it is editable, opens a calendar popup below it. The popup
 * starts on the date parsed from the control's text. When the popup closes with OK, the control is
 * found again and its text becomes the chosen short date. _popup is the shared state: it is
 * non-null only while a popup is open, and it is cleared in popup_Closed.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace GALRIRIX.Common.Controls
{
	/// <summary>
	/// Small calendar button that edits the date of the control placed to its left.
	/// </summary>
	public class DatePicker : System.Windows.Forms.UserControl
	{
		protected FormCalendarPopup _popup;
		private System.Windows.Forms.PictureBox pictureBox1;
		private System.ComponentModel.Container components = null;

		public DatePicker()
		{
			InitializeComponent();

			SetStyle(ControlStyles.FixedHeight, true);
			SetStyle(ControlStyles.FixedWidth, true);
			SetStyle(ControlStyles.Selectable, false);
		}

		protected override void Dispose(bool disposing)
		{
			if(disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Component Designer generated code
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(DatePicker));
			this.pictureBox1 = new System.Windows.Forms.PictureBox();
			this.SuspendLayout();
			// 
			// pictureBox1
			// 
			this.pictureBox1.Image = ((System.Drawing.Image)(resources.GetObject("PictureBox1.Image")));
			this.pictureBox1.Name = "PictureBox1";
			this.pictureBox1.Size = new System.Drawing.Size(16, 16);
			this.pictureBox1.TabIndex = 0;
			this.pictureBox1.TabStop = false;
			this.pictureBox1.Click += new System.EventHandler(this.pictureBox1_Click);
			// 
			// DatePicker
			// 
			this.Controls.AddRange(new System.Windows.Forms.Control[] { this.pictureBox1 });
			this.Name = "DatePicker1";
			this.Size = new System.Drawing.Size(16, 16);
			this.ResumeLayout(false);
		}
		#endregion

		private Control GetTargetControl()
		{
			// The probe point is 16 pixels left of this control's left edge, at half its height:
			// with Height 16 it is (-16, 8) in client coordinates, converted to screen and then
			// into the container's coordinates.
			Point pt = PointToScreen(new Point(-16, Height / 2));
			if(Parent == null)
			{
				return ParentForm.GetChildAtPoint(ParentForm.PointToClient(pt));
			}
			return Parent.GetChildAtPoint(Parent.PointToClient(pt));
		}

		private bool IsReadOnly(Control ctl)
		{
			if(ctl is TextBox)
			{
				// A TextBox counts as read-only when ReadOnly is set or it is disabled; any other
				// control only when it is disabled.
				return ((TextBox)ctl).ReadOnly || !ctl.Enabled;
			}
			return !ctl.Enabled;
		}

		private void pictureBox1_Click(object sender, EventArgs e)
		{
			Control target = GetTargetControl();
			if(target == null || IsReadOnly(target))
			{
				return;
			}

			// The click toggles: it opens a popup when none is open and closes the open one
			// otherwise.
			if(_popup == null)
			{
				_popup = new FormCalendarPopup();
				// Places the popup at the target's bottom-left corner, in screen coordinates.
				_popup.DesktopLocation = target.PointToScreen(new Point(0, target.DisplayRectangle.Height));
				_popup.Visible = true;
				_popup.Font = new Font(target.Font, FontStyle.Regular);
				try
				{
					// Parse follows the current culture; empty or unparsable text makes it throw,
					// which falls back to today.
					_popup.Value = DateTime.Parse(target.Text);
				}
				catch
				{
					_popup.Value = DateTime.Now;
				}
				_popup.Activate();
				_popup.Closed += new EventHandler(popup_Closed);
			}
			else
			{
				_popup.Close();
			}
		}

		private void popup_Closed(object sender, EventArgs e)
		{
			if(_popup != null && _popup.DialogResult == DialogResult.OK)
			{
				// The target is looked up again at close time, so whatever control then sits to
				// the left receives the date.
				Control target = GetTargetControl();
				if(target != null && !IsReadOnly(target))
				{
					try
					{
						target.Text = _popup.Value.ToShortDateString();
					}
					catch
					{
						target.Text = string.Empty;
					}
					target.Focus();
				}
			}
			// Cleared on every close, OK or not, so the next click opens a fresh popup.
			_popup = null;
		}

		/// <summary>
		/// A form that is sized to its calendar and closes on losing focus, on a date click, or on
		/// Escape or Return. Only a date click and Return set DialogResult to OK.
		/// </summary>
		protected class FormCalendarPopup : System.Windows.Forms.Form
		{
			private System.Windows.Forms.MonthCalendar calendar;

			protected override void Dispose(bool disposing)
			{
				base.Dispose(false);
			}

			public FormCalendarPopup()
			{
				calendar = new MonthCalendar();
				calendar.SizeChanged += new EventHandler(calendar_SizeChanged);
				calendar.DateSelected += new DateRangeEventHandler(calendar_DateSelected);
				calendar.KeyDown += new KeyEventHandler(calendar_KeyDown);
				// Limits the selection to one day, so Value maps to a single date.
				calendar.MaxSelectionCount = 1;

				ShowInTaskbar = false;
				StartPosition = FormStartPosition.Manual;
				FormBorderStyle = FormBorderStyle.FixedSingle;
				ControlBox = false;

				Controls.Add(calendar);
				Width = calendar.Width;
				Height = calendar.Height;
			}

			protected override void OnDeactivate(EventArgs e)
			{
				Close();
			}

			private void calendar_SizeChanged(object sender, EventArgs e)
			{
				Width = calendar.Width;
				Height = calendar.Height;
			}

			private void calendar_DateSelected(object sender, DateRangeEventArgs e)
			{
				DialogResult = DialogResult.OK;
				Close();
			}

			private void calendar_KeyDown(object sender, KeyEventArgs e)
			{
				switch(e.KeyCode)
				{
					case Keys.Escape:
						Close();
						break;
					case Keys.Return:
						DialogResult = DialogResult.OK;
						Close();
						break;
				}
			}

			public DateTime Value
			{
				get
				{
					// Date drops the time part.
					return calendar.SelectionStart.Date;
				}
				set
				{
					calendar.SelectionStart = value;
					calendar.SelectionEnd = value;
				}
			}
		}
	}
}
