/*
 * Settings dialog that loads each tab's control on construction, saves them all on OK or Apply,
 * and shows or hides tabs and check boxes to fit the chosen envelope type. The constructor hands
 * the printer's paper sizes to the common tab and lets the logo tab read the current envelope size
 * from it. Apply saves, disables itself and raises ChangeEvent for outside listeners; closing with
 * any result other than OK saves nothing.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using GALRIRIX.PrintEnvelope.CustomBlank;

namespace GALRIRIX.PrintEnvelope
{
	public partial class FormSettings : Form
	{
		#region Конструктор

		public FormSettings(System.Drawing.Printing.PrintDocument doc)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			ucCommons.m_PaperSizes = doc.PrinterSettings.PaperSizes;
			ucLogoPlacement.GetSizeDelegate = ucCommons.GetCurrentEnvelopeSize;
			DataLoad();

			btnApply.Enabled = false;

			// Subscribed after DataLoad and after Apply is disabled, so changes raised while
			// loading do not enable Apply.
			ucCommons.ChangeEvent += OnCommonsChangeEvent;
			ucLogoPlacement.ChangeEvent += OnLogoPlacementChangeEvent;
			ucPrintSomeEnv.ChangeEvent += OnPrintSomeEnvChanged;
		}

		private void DataLoad()
		{
			ucCommons.DataLoad();
			ucLogoPlacement.DataLoad();
			ucEnvelopeText.DataLoad();
			ucPrintSomeEnv.DataLoad();

			OnChangeEnvelopeSize();
		}

		private void DataSave()
		{
			ucLogoPlacement.DataSave();
			ucCommons.DataSave();
			ucEnvelopeText.DataSave();
			ucPrintSomeEnv.DataSave();

			Settings aSettings = Settings.GetInstance();
			// Run again after the controls save, so the tabs follow the stored values before the
			// settings are written out.
			OnChangeEnvelopeSize();

			aSettings.SaveSettings();
		}

		#endregion Конструктор

		#region Event

		private void FormSettings_Closing(object sender, CancelEventArgs e)
		{
			// Проверяем не закрывают ли форму по нажатию кнопки Ok
			if (this.DialogResult == DialogResult.OK)
			{
				DataSave();
			}
		}

		private void OnCommonsChangeEvent()
		{
			btnApply.Enabled = true;
			// A change on the common tab may change the envelope size, so the logo tab and the
			// visible tabs are refreshed as well.
			ucLogoPlacement.OnChangeEnvelopeSize();
			OnChangeEnvelopeSize();
		}

		private void OnLogoPlacementChangeEvent()
		{
			btnApply.Enabled = true;
		}

		private void OnEnvelopeTextChanged()
		{
			btnApply.Enabled = true;
		}

		private void OnPrintSomeEnvChanged()
		{
			btnApply.Enabled = true;
		}

		#region ChangeEvent

		public delegate void ChangeHandler();

		public event ChangeHandler ChangeEvent;

		private void OnChangeEvent()
		{
			if (ChangeEvent != null)
			{
				ChangeEvent();
			}
		}

		#endregion ChangeEvent

		private void btnApply_Click(object sender, EventArgs e)
		{
			DataSave();
			btnApply.Enabled = false;
			OnChangeEvent();
		}

		private void FormSettings_Load(object sender, EventArgs e)
		{
			// Places the dialog 20 below the owner's top with its right edge 40 left of the
			// owner's right edge; with Owner.Left 100, Owner.Width 800 and Width 512, Left is 348.
			// Needs an Owner.
			Top = Owner.Top + 20;
			Left = Owner.Left + Owner.Width - 40 - Width;
		}

		private void OnControlChanged(object sender, EventArgs e)
		{
			btnApply.Enabled = true;
		}

		private void OnControlValueChanged(object sender, EventArgs e)
		{
			btnApply.Enabled = true;
		}

		#endregion Event

		#region Метод

		/// <summary>
		/// изменить размер конверта для данной формы
		/// </summary>
		private void OnChangeEnvelopeSize()
		{
			// The tiled printing tab is present only while the common tab's PrintSomeEnv is set.
			if (!ucCommons.PrintSomeEnv)
			{
				tabControl.TabPages.Remove(tabPagePrintSomeEnv);
			}
			else
			{
				if (!tabControl.Controls.Contains(tabPagePrintSomeEnv))
				{
					tabControl.TabPages.Add(tabPagePrintSomeEnv);
				}
			}

			// исключаем кнопку для форм 119 и nonE, добавляем для спец бланков
			switch (ucCommons.GetCurrentEnvelopeSize())
			{
				// стандартные бланки (добавлять не требуется)
				case EnvelopeSize.Form119:
				case EnvelopeSize.Form119_new:
				case EnvelopeSize.Form119_ua:
				case EnvelopeSize.Form119_Kamch:
				case EnvelopeSize.Form119_Irkutsk:
				{
					if (tabControl.Controls.Contains(tabPageLogo))
					{
						tabControl.TabPages.Remove(tabPageLogo);
					}
					ucCommons.checkShowFieldsArea.Visible = true;
					ucCommons.checkDrawLogo.Visible = false;
					break;
				}

				// простой бланк. позволяем добавить рамку, логотип и т.п.
				case EnvelopeSize.CustomBlank:
				{
					ucCommons.checkShowFieldsArea.Visible = true;

					// A custom blank that is a notification gets no logo tab and no draw-logo box;
					// otherwise the logo tab is left as it is.
					if (FormEnvelopeData.isNotify == true)
					{
						// для уведомления закладку логотипа не показываем
						if (tabControl.Controls.Contains(tabPageLogo))
						{
							tabControl.TabPages.Remove(tabPageLogo);
						}
					}

					ucCommons.checkDrawLogo.Visible = FormEnvelopeData.isNotify == false;

					break;
				}

				// кастомные бланки -- показываем галку
				default:
				{
					// For other sizes the logo tab follows the draw-logo check box, and the
					// fields-area box is hidden.
					if (ucCommons.checkDrawLogo.Checked == false)
					{
						tabControl.Controls.Remove(tabPageLogo);
					}
					else
					{
						if (!tabControl.Controls.Contains(tabPageLogo))
						{
							tabControl.TabPages.Add(tabPageLogo);
						}
					}
					ucCommons.checkShowFieldsArea.Visible = false;
					ucCommons.checkDrawLogo.Visible = true;
					break;
				}
			}
		}

		#endregion Метод
	}
}
