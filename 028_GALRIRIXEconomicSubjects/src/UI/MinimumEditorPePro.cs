/*
 * A dialog for creating or editing an economic subject, with tabs for common data, addresses,
 * additional data, custom fields, sender numbering and a blocker page. The constructor links the
 * default-address control on the common tab to the full address control through a switcher, and
 * points every child control's change notifications at one shared validation handler. DataLoad
 * pushes a subject into each child control by casting it to the interfaces that control handles,
 * and DataSave reads the values back in the same order. The sender and blocker tabs are added and
 * removed at run time, so only the first two tab indices are fixed.
 */
namespace GALRIRIX.Economic.Subjects.UI
{
	using System;
	using System.Drawing;
	using System.Collections;
	using System.ComponentModel;
	using System.Windows.Forms;
	using GALRIRIX.Common;
	using System.Reflection;

	/// <summary>
	/// Минимальная форма создания/редактирования экономического субъекта для ПЭРА
	/// </summary>
	public class MinimumEditorPePro : System.Windows.Forms.Form
	{
		private TabControl tabControl;
		private TabPage tabPageCommon;
		private TabPage tabPageAddresses;
		private MinimumPEPro minimumPEPro;
		private AddressesWithDefaults ctlAddresses;
		private Button btnCancel;
		private Button btnOk;
		/// <summary>
		/// Shared by all six child controls, which write their results into it during each
		/// validation pass.
		/// </summary>
		protected ValidationContext m_Validator;
		private TabPage tabSender;
		private NumberingSettingsPicker numberingSettingsPicker;
		private TabPage pageBlocker;
		private Blocker ucBlocker;
		private TabPage tabPageAdditionalData;
		private AdditionalDataNP additionalDataNP;
		private LegalPersonExtra additionalDataLP;
		private TabPage tabPageCustomFields;
		private UCCustomFields ucCustomFields;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// Set only by the two-argument DataLoad and passed on to the custom fields control, so it
		/// stays null if the one-argument overload is called directly.
		/// </summary>
		private IHome m_Home = null;

		
		/// <summary>
		/// Keeps the short address control on the common tab and the full address control on the
		/// addresses tab working on one set of addresses. The control that is active follows the
		/// selected tab.
		/// </summary>
		AddressControlsSwitcher m_AddressSwitcher = new AddressControlsSwitcher();


		public MinimumEditorPePro()
		{
			InitializeComponent();

			DefaultAddresses2 ctl = minimumPEPro.ctlDefaultAddress;
			m_AddressSwitcher.Bind(
					ctl,	//  оригинальный контрол
					ctlAddresses		//  текущий контрол
					);
			ctl.lnkChangeDefaultEvent += new EventHandler(lnkChangeDefault_Click);								// обработчик клика на гиперссылку "Изменить"		
			ctl.lnkChangeNotifyEvent  += new EventHandler(lnkChangeNotify_Click);
   
			// событие CheckChanged контрола TickBox кнопка Отправитель
			minimumPEPro.cbSenderCheckedChangeEvent += new System.EventHandler(SenderChecked_Changed);
			minimumPEPro.OnChangedType += new System.EventHandler(minimumPEPro_OnChangedType);

			// Something_Changed dereferences this validator, so it is created before any child
			// control gets the handler.
			m_Validator = new ValidationContext();
			m_Validator.Initialize();

			ctlAddresses.InitializeValidation (new EventHandler(Something_Changed));
			minimumPEPro.InitializeValidation (new EventHandler(Something_Changed));
			numberingSettingsPicker.InitializeValidation (new EventHandler(Something_Changed));
			additionalDataLP.InitializeValidation (new EventHandler(Something_Changed));
			additionalDataNP.InitializeValidation (new EventHandler(Something_Changed));
			ucCustomFields.InitializeValidation (new EventHandler(Something_Changed));
			// Applies the initial sender-tab and person-type state before any subject is loaded.
			minimumPEPro_SenderChanged();
			minimumPEPro_OnChangedType(null, null);
			// The blocker page exists only for the designer. At run time it comes back only
			// through DataLoad, for a blocked subject.
			if (!this.DesignMode)
			{
				tabControl.TabPages.Remove(pageBlocker);
			}
		}

		/// <summary>
		/// Примечание
		/// </summary>
		public TextBox txtNote
		{
			get
			{
				return minimumPEPro.txtNote;
			}
		}

		/// <summary>
		/// Инициализация ограничения на длины вводимых данных в полях ввода
		/// адресов контрагента
		/// </summary>
		/// <param name="c"></param>
		public void InitMaxLengthForControlsByChecker (LengthFieldsChecker c)
		{
			// The address control gets only the nested address checker, while the common control
			// gets the whole checker.
			ctlAddresses.InitMaxLengthForControlsByChecker (c.address_checker);
			minimumPEPro.InitMaxLengthForControlsByChecker (c);
		}

		/// <summary>
		/// Списки классификаторов.
		/// </summary>
		/// <param name="okfs_list">классификатор ОКФС.</param>
		/// <param name="okopf_list">классификатор ОКОПФ.</param>
		public void Init_OKFS_OKOPF_lists(System.Collections.IEnumerable okfs_list, System.Collections.IEnumerable okopf_list)
		{
			additionalDataLP.Init_OKFS_OKOPF_lists(okfs_list, okopf_list);
		}

		/// <summary>
		/// Освобождение ресурсов.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if( disposing )
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		public System.Type CurrentType
		{
			get
			{
				return minimumPEPro.CurrentType;
			}
		}


		public void DataLoad(ISubject s, IHome home)
		{
			// Stored before loading so that the custom fields control receives it in the same
			// call.
			m_Home = home;
			DataLoad(s);
		}


		
		

		public void DataLoad(ISubject s)
		{
			// With a null subject every step is skipped except the custom fields load, which then
			// gets a null cf.
			if (s != null)
			{
				minimumPEPro.DataLoad(s);

				IFullDefNotifyAddressed ctl = s as IFullDefNotifyAddressed;

				if (ctl != null)
				{
					m_AddressSwitcher.DataLoad(ctl);	//  загружаем адреса либо из объекта связывания, либо текущего контрола
				}
				// Any type that is not a natural person goes to the legal-person panel.
				if (typeof(INaturalPerson).IsAssignableFrom(s.Type))
				{
					additionalDataNP.DataLoad(s as IAdditionalDataNaturalPerson);	
				}
				else
				{
					additionalDataLP.DataLoad(s as IAdditionalDataLegalPerson);
				}
				IFullNumberingSettings ns = s as IFullNumberingSettings;
				if (ns != null) numberingSettingsPicker.DataLoad(ns);
				
				Type ct = s.Type;
				
				// A type that is neither kind keeps the default title, though the button still
				// reads "Сохранить".
				if (typeof(ILegalPerson).IsAssignableFrom(ct))
				{
					this.Text = "Юридическое лицо";
				}
				else if (typeof(INaturalPerson).IsAssignableFrom(ct))
				{
					this.Text = "Физическое лицо";
				}
				btnOk.Text = "Сохранить";

				IBlocked blocked = s as IBlocked;
				// A blocked subject adds the blocker page at the end of the tabs and locks the
				// common and address controls. The sender checkbox is set enabled again after the
				// common control's ReadOnly is applied.
				if (blocked != null  &&  !(string.IsNullOrEmpty (blocked.Blocker)))
				{
					tabControl.TabPages.Add(pageBlocker);
					ucBlocker.DataLoad(blocked);
					minimumPEPro.ReadOnly = true;
					ctlAddresses.ReadOnly = true;
					minimumPEPro.cbSender.Enabled = true;
				}
			}
			GALRIRIX.Economic.Import.ICustomFields cf = s as GALRIRIX.Economic.Import.ICustomFields;
			ucCustomFields.DataLoad(cf, m_Home);
		}

		/// <summary>
		/// s.Type is read directly, so s must not be null here, unlike in DataLoad.
		/// </summary>
		public void DataSave(ISubject s)
		{
			minimumPEPro.DataSave(s);
			
			IFullDefNotifyAddressed ctl = s as IFullDefNotifyAddressed;
			if (ctl != null)
			{
				m_AddressSwitcher.DataSave(ctl);
			}
			if (typeof(INaturalPerson).IsAssignableFrom(s.Type))
			{
				additionalDataNP.DataSave(s as IAdditionalDataNaturalPerson);	
			}
			else
			{
				additionalDataLP.DataSave(s as IAdditionalDataLegalPerson);
			}
			IFullNumberingSettings ns = s as IFullNumberingSettings;
			if (ns != null) numberingSettingsPicker.DataSave(ns);

			GALRIRIX.Economic.Import.ICustomFields cf = s as GALRIRIX.Economic.Import.ICustomFields;
			// Custom fields are saved only when the subject supports them.
			if (cf != null) ucCustomFields.DataSave(cf);
		}

		#region UI

		private void InitializeComponent()
		{
			this.tabControl = new TabControl();
			this.tabPageCommon = new TabPage();
			this.tabPageAddresses = new TabPage();
			this.tabPageAdditionalData = new TabPage();
			this.tabPageCustomFields = new TabPage();
			this.tabSender = new TabPage();
			this.pageBlocker = new TabPage();
			this.btnCancel = new Button();
			this.btnOk = new Button();
			this.minimumPEPro = new MinimumPEPro();
			this.ctlAddresses = new AddressesWithDefaults();
			this.additionalDataNP = new AdditionalDataNP();
			this.additionalDataLP = new LegalPersonExtra();
			this.ucCustomFields = new UCCustomFields();
			this.numberingSettingsPicker = new NumberingSettingsPicker();
			this.ucBlocker = new Blocker();

			this.tabControl.SuspendLayout();
			this.tabPageCommon.SuspendLayout();
			this.tabPageAddresses.SuspendLayout();
			this.tabPageAdditionalData.SuspendLayout();
			this.tabPageCustomFields.SuspendLayout();
			this.tabSender.SuspendLayout();
			this.pageBlocker.SuspendLayout();
			this.SuspendLayout();

			this.tabControl.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right);
			this.tabControl.Controls.Add(this.tabPageCommon);
			this.tabControl.Controls.Add(this.tabPageAddresses);
			this.tabControl.Controls.Add(this.tabPageAdditionalData);
			this.tabControl.Controls.Add(this.tabPageCustomFields);
			this.tabControl.Controls.Add(this.tabSender);
			this.tabControl.Controls.Add(this.pageBlocker);
			this.tabControl.Location = new System.Drawing.Point(12, 12);
			this.tabControl.Name = "tabControl";
			this.tabControl.SelectedIndex = 0;
			this.tabControl.Size = new System.Drawing.Size(492, 481);
			this.tabControl.TabIndex = 0;
			this.tabControl.SelectedIndexChanged += new EventHandler(tabControl_SelectedIndexChanged);

			this.tabPageCommon.Controls.Add(this.minimumPEPro);
			this.tabPageCommon.Location = new System.Drawing.Point(4, 22);
			this.tabPageCommon.Name = "tabPageCommon";
			this.tabPageCommon.Size = new System.Drawing.Size(484, 455);
			this.tabPageCommon.TabIndex = 0;
			this.tabPageCommon.Text = "Общие";

			this.tabPageAddresses.Controls.Add(this.ctlAddresses);
			this.tabPageAddresses.Location = new System.Drawing.Point(4, 22);
			this.tabPageAddresses.Name = "tabPageAddresses";
			this.tabPageAddresses.Size = new System.Drawing.Size(484, 455);
			this.tabPageAddresses.TabIndex = 1;
			this.tabPageAddresses.Text = "Адреса";

			this.tabPageAdditionalData.BackColor = System.Drawing.SystemColors.Control;
			this.tabPageAdditionalData.Controls.Add(this.additionalDataNP);
			this.tabPageAdditionalData.Controls.Add(this.additionalDataLP);
			this.tabPageAdditionalData.Location = new System.Drawing.Point(4, 22);
			this.tabPageAdditionalData.Name = "tabPageAdditionalData";
			this.tabPageAdditionalData.Padding = new System.Windows.Forms.Padding(3);
			this.tabPageAdditionalData.Size = new System.Drawing.Size(484, 455);
			this.tabPageAdditionalData.TabIndex = 4;
			this.tabPageAdditionalData.Text = "Дополнительные поля";

			this.tabPageCustomFields.Controls.Add(this.ucCustomFields);
			this.tabPageCustomFields.Location = new System.Drawing.Point(4, 22);
			this.tabPageCustomFields.Name = "tabPageCustomFields";
			this.tabPageCustomFields.Size = new System.Drawing.Size(484, 455);
			this.tabPageCustomFields.TabIndex = 5;
			this.tabPageCustomFields.Text = "Пользовательские поля";
			this.tabPageCustomFields.UseVisualStyleBackColor = true;

			this.tabSender.Controls.Add(this.numberingSettingsPicker);
			this.tabSender.Location = new System.Drawing.Point(4, 22);
			this.tabSender.Name = "tabSender";
			this.tabSender.Size = new System.Drawing.Size(484, 455);
			this.tabSender.TabIndex = 2;
			this.tabSender.Text = "Нумерация отправлений";

			this.pageBlocker.BackColor = System.Drawing.SystemColors.Control;
			this.pageBlocker.Controls.Add(this.ucBlocker);
			this.pageBlocker.Location = new System.Drawing.Point(4, 22);
			this.pageBlocker.Name = "pageBlocker";
			this.pageBlocker.Padding = new System.Windows.Forms.Padding(3);
			this.pageBlocker.Size = new System.Drawing.Size(484, 455);
			this.pageBlocker.TabIndex = 3;
			this.pageBlocker.Text = "Блокировка";

			this.btnCancel.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(425, 499);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(79, 23);
			this.btnCancel.TabIndex = 2;
			this.btnCancel.Text = "Отмена";

			this.btnOk.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
			this.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOk.Location = new System.Drawing.Point(340, 499);
			this.btnOk.Name = "btnOk";
			this.btnOk.Size = new System.Drawing.Size(79, 23);
			this.btnOk.TabIndex = 1;
			this.btnOk.Text = "Добавить";

			this.minimumPEPro.Anchor = ((AnchorStyles)((((AnchorStyles.Top |AnchorStyles.Bottom) |AnchorStyles.Left) |AnchorStyles.Right)));
			this.minimumPEPro.AutoScroll = true;
			this.minimumPEPro.AutoScrollMinSize = new System.Drawing.Size(390, 434);
			this.minimumPEPro.Location = new System.Drawing.Point(0, 0);
			this.minimumPEPro.Name = "minimumPEPro";
			this.minimumPEPro.Size = new System.Drawing.Size(478, 455);
			this.minimumPEPro.TabIndex = 0;

			this.ctlAddresses.Anchor = ((AnchorStyles)((((AnchorStyles.Top |AnchorStyles.Bottom) |AnchorStyles.Left) |AnchorStyles.Right)));
			this.ctlAddresses.Location = new System.Drawing.Point(5, 6);
			this.ctlAddresses.Name = "ctlAddresses";
			this.ctlAddresses.Size = new System.Drawing.Size(476, 446);
			this.ctlAddresses.TabIndex = 0;

			this.additionalDataNP.AutoScroll = true;
			this.additionalDataNP.AutoScrollMinSize = new System.Drawing.Size(477, 434);
			this.additionalDataNP.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.additionalDataNP.Location = new System.Drawing.Point(3, 213);
			this.additionalDataNP.Name = "additionalDataNP";
			this.additionalDataNP.Size = new System.Drawing.Size(478, 239);
			this.additionalDataNP.TabIndex = 1;

			this.additionalDataLP.Location = new System.Drawing.Point(0, 0);
			this.additionalDataLP.MinimumSize = new System.Drawing.Size(432, 408);
			this.additionalDataLP.Name = "additionalDataLP";
			this.additionalDataLP.Size = new System.Drawing.Size(432, 432);
			this.additionalDataLP.TabIndex = 2;

			this.ucCustomFields.Dock = System.Windows.Forms.DockStyle.Fill;
			this.ucCustomFields.Location = new System.Drawing.Point(0, 0);
			this.ucCustomFields.Name = "UCcustomFields";
			this.ucCustomFields.Size = new System.Drawing.Size(484, 455);
			this.ucCustomFields.TabIndex = 0;

			this.numberingSettingsPicker.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right)));
			this.numberingSettingsPicker.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.numberingSettingsPicker.Location = new System.Drawing.Point(17, 21);
			this.numberingSettingsPicker.Name = "numberingSettingsPicker";
			this.numberingSettingsPicker.Size = new System.Drawing.Size(481, 382);
			this.numberingSettingsPicker.TabIndex = 0;

			this.ucBlocker.Anchor = ((AnchorStyles)((((AnchorStyles.Top |AnchorStyles.Bottom) |AnchorStyles.Left) |AnchorStyles.Right)));
			this.ucBlocker.Location = new System.Drawing.Point(3, 3);
			this.ucBlocker.Name = "uсBlocker";
			this.ucBlocker.Size = new System.Drawing.Size(478, 449);
			this.ucBlocker.TabIndex = 0;
			
			this.AcceptButton = this.btnOk;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(516, 535);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOk);
			this.Controls.Add(tabControl);
			this.MinimumSize = new System.Drawing.Size(532, 572);
			this.Name = "MinimumEditorPePro";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Добавить контрагента";
			this.Load += new System.EventHandler(MinimumEditorPePro_Load);

			this.tabControl.ResumeLayout(false);
			this.tabPageCommon.ResumeLayout(false);
			this.tabPageAddresses.ResumeLayout(false);
			this.tabPageAdditionalData.ResumeLayout(false);
			this.tabPageCustomFields.ResumeLayout(false);
			this.tabSender.ResumeLayout(false);
			this.pageBlocker.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		/// <summary>
		/// Был нажат линк "Изменить" для адреса по умолчанию.
		/// </summary>
		private void lnkChangeDefault_Click (object sender, EventArgs e)
		{
			// The addresses tab is always index 1, because the tabs added or removed at run time
			// sit after it.
			tabControl.SelectedIndex = 1;
			ctlAddresses.cboxAddressDefault.Focus();
		}

		/// <summary>
		/// Был нажат линк "Изменить" для адреса уведомлений.
		/// </summary>
		private void lnkChangeNotify_Click (object sender, EventArgs e)
		{
			tabControl.SelectedIndex = 1;
			ctlAddresses.cboxAddressNotify.Focus();
		}

		/// <summary>
		/// Изменить страницу
		/// </summary>
		private void tabControl_SelectedIndexChanged(object sender, EventArgs e)
		{
			DefaultAddresses2 ctl = minimumPEPro.ctlDefaultAddress;
			// The switch covers only the common tab (0) and the addresses tab (1). On any other
			// tab the switcher keeps whichever control was active last.
			switch (tabControl.SelectedIndex)
			{
				case 0:
					m_AddressSwitcher.ActiveControl = ctl;
					break;
				case 1:
					m_AddressSwitcher.ActiveControl = ctlAddresses;
					break;
				default:
					return;
			}
		}

		/// <summary>
		/// Форма только для чтения
		/// </summary>
		public bool ReadOnly
		{
			set 
			{
				// When read-only, Enter triggers Cancel, since the OK button is hidden.
				if (value)
				{
					btnOk.Visible = false;
					this.AcceptButton = this.btnCancel;
				}
				else
				{
					btnOk.Visible = true;
					this.AcceptButton = this.btnOk;
				}
				minimumPEPro.ReadOnly = value;
				ctlAddresses.ReadOnly = value;
				numberingSettingsPicker.ReadOnly = value;
				additionalDataLP.ReadOnly = value;
				additionalDataNP.ReadOnly = value;
			}
		}
		
		/// <summary>
		/// Affects only the numbering picker, so it can be locked while the rest of the form stays
		/// editable.
		/// </summary>
		public bool NumberingSettingsReadOnly
		{
			set
			{
				numberingSettingsPicker.ReadOnly = value;
			}
		}

		/// <summary>
		/// Проверка даных
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		protected void Something_Changed(object sender, EventArgs e)
		{
			// Resets the shared result. All six child controls then validate into it, and OK is
			// enabled only if the combined result passes.
			m_Validator.StartValidation();

			ctlAddresses.ValidateControls (m_Validator);
			minimumPEPro.ValidateControls (m_Validator);
			numberingSettingsPicker.ValidateControls (m_Validator);
			additionalDataLP.ValidateControls (m_Validator);
			additionalDataNP.ValidateControls (m_Validator);
			ucCustomFields.ValidateControls (m_Validator);
			btnOk.Enabled = m_Validator.Validated;
		}

		protected void SenderChecked_Changed(object sender, EventArgs e)
		{
			minimumPEPro_SenderChanged();
		}

		private void minimumPEPro_SenderChanged()
		{
			if (minimumPEPro.IsSender())
			{
				// Checked so that repeated checkbox toggles never add the page twice. The page
				// goes at the end of the tabs.
				if (!this.tabControl.Controls.Contains(this.tabSender))
				{
					this.tabControl.TabPages.Add(this.tabSender);
				}
				this.numberingSettingsPicker.Visible = true;
			}
			else
			{
				if (this.tabControl.Controls.Contains(this.tabSender))
				{
					this.tabControl.TabPages.Remove(this.tabSender);
				}
				// Moving to the first tab keeps the selection from resting on a page that was just
				// removed.
				tabControl.SelectedIndex = 0;
			}
		}
		/// <summary>
		/// после Load форма будет активной
		/// (фокус будет в поле name1 текущей страницы)
		/// </summary>
		private void MinimumEditorPePro_Load(object sender, System.EventArgs e)
		{
			minimumPEPro.SetFocusOnName1();
		}

		private void minimumPEPro_OnChangedType (object sender, System.EventArgs e)
		{
			// Exactly one of the two additional-data panels is visible, and that panel is docked
			// to fill the page. Every non-natural-person type, including none at all, gets the
			// legal-person panel.
			if (typeof(INaturalPerson).IsAssignableFrom(this.CurrentType))
			{
				additionalDataNP.Visible = true;
				additionalDataLP.Visible = false;
				additionalDataNP.Dock = DockStyle.Fill;
			} else 
			{
				additionalDataLP.Visible = true;
				additionalDataNP.Visible = false;
				additionalDataLP.Dock = DockStyle.Fill;
			}
		}

	

		#endregion

	}
}
