/*
 * A user control that edits a postal address as an index, a region, a settlement and a street
 * line, and copies it to and from address objects. Two region editors sit in the same spot: a
 * drop-down list filled with province objects and a free text box. The DataLoad overloads choose
 * which one is shown and store that choice in mode, which DataSave for a custom province and
 * ValidateControls later branch on. Fixed-province addresses always use the list and save a
 * selected IProvince; custom-province addresses save a region name taken from the editor that mode
 * names. Callers hook change events with InitializeValidation and check the fields with
 * ValidateControls.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using GALRIRIX.Common.USettings;

namespace GALRIRIX.Common.Controls
{
	/// <summary>
	/// Выбиралка адреса
	/// </summary>
	public class AddressPicker : System.Windows.Forms.UserControl,GALRIRIX.Common.IValidateable
	{

		public System.Windows.Forms.Label label9;
		public System.Windows.Forms.Label label11;
		public System.Windows.Forms.Label label12;
		public System.Windows.Forms.TextBox txtIndex;
		public System.Windows.Forms.TextBox txtAddr;
		public System.Windows.Forms.Label label1;
		public System.Windows.Forms.TextBox txtCity;
		public System.Windows.Forms.ComboBox cmbRegion;
		public System.Windows.Forms.TextBox textBoxRegion;
		/// <summary>
		/// Read by ValidateControls: when true, the region, settlement and street fields are all
		/// checked as required; when false, the region list is checked only if another field is
		/// filled.
		/// </summary>
		private bool required;
		/// <summary>
		/// Set only by the DataLoad overloads; DataSave for a custom province and ValidateControls
		/// branch on it.
		/// </summary>
		private AddressPickerMode mode;

		/// <summary>
		/// Выбиральщик
		/// </summary>
		public AddressPicker()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		private IContainer components;

		/// <summary>
		/// Чистильщик
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components!=null)
			{
                components.Dispose();
			}
			base.Dispose(disposing);
		}


		private void InitializeComponent()
		{
			this.label9 = new System.Windows.Forms.Label();
			this.txtIndex = new System.Windows.Forms.TextBox();
			this.label11 = new System.Windows.Forms.Label();
			this.label12 = new System.Windows.Forms.Label();
			this.txtAddr = new System.Windows.Forms.TextBox();
			this.label1 = new System.Windows.Forms.Label();
			this.txtCity = new System.Windows.Forms.TextBox();
			this.cmbRegion = new System.Windows.Forms.ComboBox();
			this.textBoxRegion = new System.Windows.Forms.TextBox();
			this.SuspendLayout();
			// 
			// label9
			// 
			this.label9.AutoSize = true;
			this.label9.Location = new System.Drawing.Point(0, 56);
			this.label9.Name = "label9";
			this.label9.Size = new System.Drawing.Size(51, 17);
			this.label9.TabIndex = 10;
			this.label9.Text = "Адрес:";
			this.label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// txtIndex
			// 
			this.txtIndex.Location = new System.Drawing.Point(55, 0);
			this.txtIndex.MaxLength = 6;
			this.txtIndex.Name = "txtIndex";
			this.txtIndex.Size = new System.Drawing.Size(50, 24);
			this.txtIndex.TabIndex = 0;
			this.txtIndex.Tag = "Индекс";
			// 
			// label11
			// 
			this.label11.AutoSize = true;
			this.label11.Location = new System.Drawing.Point(0, 0);
			this.label11.Name = "label11";
			this.label11.Size = new System.Drawing.Size(59, 17);
			this.label11.TabIndex = 6;
			this.label11.Text = "Индекс:";
			this.label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// label12
			// 
			this.label12.AutoSize = true;
			this.label12.Location = new System.Drawing.Point(104, 0);
			this.label12.Name = "label12";
			this.label12.Size = new System.Drawing.Size(58, 17);
			this.label12.TabIndex = 8;
			this.label12.Text = "Регион:";
			this.label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// txtAddr
			// 
			this.txtAddr.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.txtAddr.Location = new System.Drawing.Point(57, 56);
			this.txtAddr.MaxLength = 250;
			this.txtAddr.Name = "txtAddr";
			this.txtAddr.Size = new System.Drawing.Size(155, 24);
			this.txtAddr.TabIndex = 3;
			this.txtAddr.Tag = "Адрес";
			// 
			// label1
			// 
			this.label1.AutoSize = true;
			this.label1.Location = new System.Drawing.Point(0, 32);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(135, 17);
			this.label1.TabIndex = 12;
			this.label1.Text = "Населенный пункт:";
			// 
			// txtCity
			// 
			this.txtCity.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.txtCity.Location = new System.Drawing.Point(141, 28);
			this.txtCity.MaxLength = 60;
			this.txtCity.Name = "txtCity";
			this.txtCity.Size = new System.Drawing.Size(71, 24);
			this.txtCity.TabIndex = 2;
			this.txtCity.Tag = "Населенный пункт";
			// 
			// cmbRegion
			// 
			this.cmbRegion.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.cmbRegion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbRegion.Location = new System.Drawing.Point(160, 0);
			this.cmbRegion.Name = "cmbRegion";
			this.cmbRegion.Size = new System.Drawing.Size(52, 25);
			this.cmbRegion.TabIndex = 1;
			this.cmbRegion.Tag = "Регион";
			// 
			// textBoxRegion
			// 
			this.textBoxRegion.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.textBoxRegion.Location = new System.Drawing.Point(160, 0);
			this.textBoxRegion.Name = "textBoxRegion";
			this.textBoxRegion.Size = new System.Drawing.Size(52, 24);
			this.textBoxRegion.TabIndex = 1;
			this.textBoxRegion.Tag = "Регион";
			// 
			// AddressPicker
			// 
			this.AutoScroll = true;
			this.AutoScrollMinSize = new System.Drawing.Size(212, 80);
			this.Controls.Add(this.txtAddr);
			this.Controls.Add(this.txtCity);
			this.Controls.Add(this.textBoxRegion);
			this.Controls.Add(this.txtIndex);
			this.Controls.Add(this.cmbRegion);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.label9);
			this.Controls.Add(this.label11);
			this.Controls.Add(this.label12);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.Name = "AddressPicker";
			this.Size = new System.Drawing.Size(212, 80);
			this.ResumeLayout(false);
			this.PerformLayout();

		}

		/// <summary>
		/// Тег обязательного заполнения поля ActionItem.Validation рассмаривает этот тег при Validate()
		/// </summary>
		public bool IsRequired
		{
			get { return required; }
			set { required = value; }
		}

		/// <summary>
		/// Загрузка адреса
		/// </summary>
		public void DataLoad(IAddressWithFixedProvince address, IList provinces)
		{
			// Fixed-province addresses always use the drop-down list, so the text box is hidden
			// and disabled.
			textBoxRegion.Visible = textBoxRegion.Enabled = false;
			cmbRegion.Visible = cmbRegion.Enabled = true;
			IProvince province = null;
			if (address != null)
			{
				this.txtIndex.Text = address.ZipCode;
				this.txtCity.Text = address.City;
				this.txtAddr.Text = address.AddressLine;
				province = address.ProvinceForEdit;
			}
			// With a null list the combo keeps its earlier items and no province is selected in
			// it.
			if (provinces != null)
				FillProvinceCombo(province == null ? "" : province.Name, provinces);
			mode = AddressPickerMode.ComboBoxMode;
		}

		/// <summary>
		/// Сохранения адреса
		/// </summary>
		public void DataSave(IAddressWithFixedProvince address)
		{
			// Returns before writing any field when the list holds no IProvince selection, such as
			// the blank first entry, so the address keeps all its old values.
			if (GetProvince() == null)
				return;
			address.ZipCode = this.txtIndex.Text;
			address.ProvinceForEdit = GetProvince();
			address.City = this.txtCity.Text;
			address.AddressLine = this.txtAddr.Text;
		}

		/// <summary>
		/// Загрузка адреса
		/// </summary>
		public void DataLoad(IAddressWithCustomProvince address)
		{
			// Text-box mode with no province list, so the region is shown as free text.
			DataLoad(address, AddressPickerMode.TextBoxMode, null);
		}

		/// <summary>
		/// Загрузка адреса
		/// </summary>
		public void DataLoad(IAddressWithCustomProvince address, AddressPickerMode mode, IList provinces)
		{
			textBoxRegion.Visible = textBoxRegion.Enabled = mode == AddressPickerMode.TextBoxMode;
			cmbRegion.Visible = cmbRegion.Enabled = mode == AddressPickerMode.ComboBoxMode;
			if (address != null)
			{
				this.txtIndex.Text = address.ZipCode;
				this.txtCity.Text = address.City;
				this.txtAddr.Text = address.AddressLine;
				// This reads the mode parameter. The field is updated only further below.
				switch (mode)
				{
					case AddressPickerMode.TextBoxMode:
						textBoxRegion.Text = address.Province;
						break;
					case AddressPickerMode.ComboBoxMode:
						cmbRegion.Text = address.Province;
						break;
					default:
						break;
				}
			}
			// Stored after the controls are filled; FillProvinceCombo then replaces the list and
			// applies the province name again, which selects the matching item.
			this.mode = mode;
			if (provinces != null && this.mode == AddressPickerMode.ComboBoxMode)
				FillProvinceCombo(address != null ? address.Province : "", provinces);
		}

		/// <summary>
		/// Копирование адреса
		/// </summary>
		public void DataCopyFrom(AddressPicker picker)
		{
			this.txtIndex.Text = picker.txtIndex.Text;
			this.txtCity.Text = picker.txtCity.Text;
			this.txtAddr.Text = picker.txtAddr.Text;
			// Which region editor receives the copy depends on this picker's text box visibility,
			// as set by DataLoad.
			if (textBoxRegion.Visible)
				textBoxRegion.Text = picker.textBoxRegion.Text;
			else
			{
				// In list mode the name comes from the source's selected IProvince, or is empty
				// when it has none.
				IProvince province = picker.GetProvince();
				cmbRegion.Text = province == null ? "" : province.Name;
			}
		}

        /// <summary>
        /// Сохранения адреса
        /// </summary>
        public void DataSave(IAddressWithCustomProvince address)
        {
            address.ZipCode = this.txtIndex.Text;
            address.City = this.txtCity.Text;
            address.AddressLine = this.txtAddr.Text;
            string provinceName = string.Empty;
            // The province comes from the editor that mode names; for any other mode value it is
            // saved as an empty string.
            switch (this.mode)
            {
                case AddressPickerMode.TextBoxMode:
                    provinceName = textBoxRegion.Text;
                    break;
                case AddressPickerMode.ComboBoxMode:
                    provinceName = cmbRegion.Text;
                    break;
            }
            address.Province = provinceName;
        }
		/// <summary>
		/// Очистка
		/// </summary>
		public void Clear()
		{
			this.txtIndex.Text = string.Empty;
			this.txtCity.Text = string.Empty;
			this.txtAddr.Text = string.Empty;
			// Dropping the DataSource empties the list; the region text box and mode are left
			// unchanged.
			this.cmbRegion.DataSource = null;
		}

		/// <summary>
		/// Получить адрес целиком
		/// </summary>
		/// <returns></returns>
		public string GetAddressString()
		{
			// Items are index, list region text, settlement and street; index 1 is replaced by a
			// shortened region form below.
			ArrayList lst = GetAddressFormatString();
			// i is the first space in the region text, moved to the second space when there is
			// one.
			int i = lst[1].ToString().IndexOf(' ');
			if (i > 0 && lst[1].ToString().IndexOf(' ', i + 1) > 0)
				i = lst[1].ToString().IndexOf(' ', i + 1);
			// When a space follows position 0, the region is cut at i and followed by its next
			// letter in lowercase: 'Aa Bb Cc' gives i = 5 and 'Aa Bb c', and 'Abc Def' gives 'Abc
			// d'. Otherwise the whole list text is used, falling back to the text box when the
			// list text is empty.
			string add = i > 0 ? lst[1].ToString().Remove(i,
				lst[1].ToString().Length - i) + ' ' + lst[1].ToString().ToLower()[i + 1] :
				cmbRegion.Text == string.Empty ? textBoxRegion.Text : cmbRegion.Text;
			System.Text.StringBuilder result = new System.Text.StringBuilder();
			int count = lst.Count;
			for (int cnt = 0; cnt < count; cnt++)
			{
				// Empty parts other than the region are skipped; the region is appended even when
				// it is empty.
				if (cnt != 1)
				{
					if (lst[cnt].ToString() != "")
						result.Append(", ").Append(lst[cnt].ToString());
				}
				else
				{
					result.Append(", ").Append(add);
				}
			}
			// Уберем ", " символы с начала строки
			return result.ToString().TrimStart(new char[]{',', ' '});
		}


		/// <summary>
		/// Получить массив составляющих адреса
		/// </summary>
		/// <returns></returns>
		public ArrayList GetAddressFormatString()
		{
			// Only the list's region text is included, not the region text box.
			ArrayList lst = new ArrayList();
			lst.Add(this.txtIndex.Text);
			lst.Add(this.cmbRegion.Text);
			lst.Add(this.txtCity.Text);
			lst.Add(this.txtAddr.Text);
			return lst;
		}
		/// <summary>
		/// Загрузка массива составляющих адреса
		/// </summary>
		/// <param name="lst"></param>
		public void SetAddressControlText(ArrayList lst)
		{
			// Expects at least four items in GetAddressFormatString order; the region goes to the
			// list's Text.
			this.txtIndex.Text = lst[0].ToString();
			this.cmbRegion.Text = lst[1].ToString();
			this.txtCity.Text = lst[2].ToString();
			this.txtAddr.Text = lst[3].ToString();
		}

		/// <summary>
		/// Получить область
		/// </summary>
		/// <returns></returns>
		public IProvince GetProvince()
		{
			// Null when nothing is selected or when the blank first entry is chosen, because that
			// entry is a string.
			return cmbRegion.SelectedItem as IProvince;
		}

		/// <summary>
		/// Для возможности подгрузки
		/// </summary>
		/// <param name="provinces"></param>
		protected virtual void FillProvinceCombo(string provinceName, IList provinces)
		{
			// A leading empty string lets the user choose no province.
			ArrayList provs = new ArrayList();
			provs.Add(string.Empty);
			provs.AddRange(provinces);
			cmbRegion.DataSource = provs;
			// Set after DataSource so that the item whose displayed text matches provinceName
			// becomes selected.
			cmbRegion.Text = provinceName;
		}

		/// <summary>
		/// ТолькоДляЧтения
		/// </summary>
		public bool ReadOnly
		{
			set
			{
				txtIndex.ReadOnly = value;
				txtAddr.ReadOnly = value;
				txtCity.ReadOnly = value;
				// The list is disabled instead, because a ComboBox has no ReadOnly.
				cmbRegion.Enabled = !value;
				textBoxRegion.ReadOnly = value;
			}
		}

		/// <summary>
		/// Вешалка проколов на всех
		/// </summary>
		/// <param name="handler"></param>
		public void InitializeValidation(EventHandler handler)
		{
			// One handler serves all six events; each call adds another subscription.
			txtIndex.TextChanged += handler;
			txtCity.TextChanged += handler;
			txtAddr.TextChanged += handler;
			cmbRegion.TextChanged += handler;
			cmbRegion.SelectedIndexChanged += handler;
			textBoxRegion.TextChanged += handler;
		}

		/// <summary>
		/// Проверка валидности адреса, покомпонентная, обязательнозависимая
		/// </summary>
		/// <param name="m_Validator"></param>
		public void ValidateControls(ValidationContext m_Validator)
		{
			// Called in every case, whether or not the address is required.
			m_Validator.ValidatePostIndex(txtIndex);
			if (required)
			{
				// Both region editors are passed, whatever mode is.
				m_Validator.ValidateRequired(cmbRegion);
				m_Validator.ValidateRequired(textBoxRegion);
				m_Validator.ValidateRequired(txtCity);
				m_Validator.ValidateRequired(txtAddr);
			}
			else
			{
				// A partly filled optional address needs a region, and this is checked only in
				// list mode.
				bool anyRequired =
					txtIndex.Text != string.Empty ||
					txtCity.Text != string.Empty ||
					txtAddr.Text != string.Empty;
				if (anyRequired && mode == AddressPickerMode.ComboBoxMode)
				{
					m_Validator.ValidateRequired(cmbRegion);
					return;
				}
			}
		}


	}
}
