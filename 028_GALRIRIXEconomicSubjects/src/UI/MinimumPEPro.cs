/*
 * Edits a counterparty: its type, sender and performer flags, a three-part name, default address,
 * e-mail, phone and note. The constructor wires labeledName to the three label/text pairs and
 * subscribes to simpleType's ChangeEvent. A type change then relabels the name fields, informs
 * OnChangedType and shows the performer box only for natural persons. DataLoad and DataSave probe
 * the subject with as-casts for optional interfaces (ISenderable, IPerformer, IFullAddressed,
 * IPhoned) and enable, fill or skip the matching controls. Focus goes to the first name box on
 * Load and on Enter.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects;
using GALRIRIX.Common;

namespace GALRIRIX.Economic.Subjects.UI
{
	public class MinimumPEPro : System.Windows.Forms.UserControl
	{
		//==============================================
		private System.Windows.Forms.Label lType;
		private System.Windows.Forms.Label lEmail;
		private System.Windows.Forms.Label lPhone;
		public System.Windows.Forms.CheckBox cbSender;
		private SimpleType simpleType;
		public DefaultAddresses2 ctlDefaultAddress;
		internal System.Windows.Forms.TextBox txtNote;
		private System.Windows.Forms.TextBox txtEmail;
		private System.Windows.Forms.TextBox txtPhone;
		private System.Windows.Forms.Label lNote;
		private System.Windows.Forms.Label lName1;
		private System.Windows.Forms.Label lName2;
		private System.Windows.Forms.Label lName3;
		private System.Windows.Forms.TextBox txtName1;
		private System.Windows.Forms.TextBox txtName2;
		private System.Windows.Forms.TextBox txtName3;
		private System.ComponentModel.Container components;
		private System.Windows.Forms.CheckBox cbPerformer;
		private System.Windows.Forms.Label lblChooseTypes;
		private LabeledNameControl labeledName = new LabeledNameControl();
		/// <summary>
		/// A public delegate field rather than an event; it is called after the name fields are
		/// relabelled, with simpleType's sender and arguments.
		/// </summary>
		public System.EventHandler OnChangedType = null;

		//==============================================
		public MinimumPEPro()
		{
			//---------------------
			InitializeComponent();
			//---------------------
			labeledName.Init(lName1, txtName1, lName2, txtName2, lName3, txtName3);
			// Subscribed after InitializeComponent, which sets simpleType.ChangeEvent to null; a
			// subscription made earlier would be wiped by that assignment.
			simpleType.ChangeEvent += new System.EventHandler(this.SimpleType_ChangeType);
		}
		//----------------------------------------
		public void InitMaxLengthForControlsByChecker(LengthFieldsChecker c)
		{
			this.ctlDefaultAddress.InitMaxLengthForControlsByChecker(c.address_checker);
			this.txtNote.MaxLength = c.MaxLength_Note;
			this.txtEmail.MaxLength = c.MaxLength_EMail;
			this.txtPhone.MaxLength = c.MaxLength_Phone;
			this.labeledName.InitMaxLengthForControlsByChecker(c);
		}
		//--- Действия при смене типа --------------------
		private void SimpleType_ChangeType(object sender, System.EventArgs e)
		{
			this.labeledName.SetModeForType(simpleType.CurrentType);
			if (this.OnChangedType != null)
				this.OnChangedType(sender, e);


					
			// Set after OnChangedType runs, so listeners still see the performer box in its old
			// visibility.
			this.cbPerformer.Visible=typeof(INaturalPerson).IsAssignableFrom(this.simpleType.CurrentType);
			
		}
		//---- Освобождение ресурсов ----------------------
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}

			base.Dispose( disposing );
		}
		//---- Возвращает выбранный тип субъекта хоз. деятельности -----
		public System.Type CurrentType { get { return simpleType.CurrentType; }}
		//---- Заполняет контролы значениями из экземпляра субъекта хоз. деятельности -----
		public void DataLoad(ISubject s)
		{
			ISenderable sbl = s as ISenderable;
			// The sender box is usable only for ISenderable subjects and ticked only when IsSender
			// is also true. Because this line resets Enabled, set ReadOnly after DataLoad, or the
			// sender box becomes editable again.
			cbSender.Enabled = (sbl != null);
			cbSender.Checked = (sbl != null) && (sbl.IsSender);

            

			IPerformer ip;
			if (typeof(INaturalPerson).IsAssignableFrom(s.Type))
			{
				this.cbPerformer.Visible = true;
				ip = s as IPerformer;
				// A natural person that is not IPerformer leaves the box's previous Checked value
				// in place.
				if (ip != null)
				{
					this.cbPerformer.Checked = ip.IsPerformer;
				}
			}
			else
			{
				this.cbPerformer.Visible = false;
			}
			this.simpleType.DataLoad(s);
			labeledName.DataLoad(s);
			IFullAddressed sad = s as IFullAddressed;
			// Subjects without IFullAddressed leave the address control as it was.
			if (sad != null)
				ctlDefaultAddress.DataLoad(sad);
			this.txtNote.Text = s.Note;
			this.txtEmail.Text = s.Email;
			IPhoned sp = s as IPhoned;
			this.txtPhone.Enabled = sp != null;
			// Without IPhoned the phone box is emptied and disabled, which also stops DataSave
			// from writing it.
			this.txtPhone.Text = (sp == null) ? "" : sp.Phone;
		}
		//---- Сохраняет данные контрола в экземпляр субъекта хоз. деятельности ------
		public void DataSave(ISubject s)
		{
			IPerformer iP = s as IPerformer;
			// The performer flag is written for any IPerformer, whether or not the box is visible.
			if (iP != null)
			{
				iP.IsPerformer = this.cbPerformer.Checked;
			}

			ISenderable sbl = s as ISenderable;
			// The sender flag is written only while the box is enabled, so once the ReadOnly
			// setter has disabled the box, IsSender is left unchanged.
			if ((sbl != null) && (cbSender.Enabled))
				sbl.IsSender = cbSender.Checked;

			labeledName.DataSave(s);
			IFullAddressed sad = s as IFullAddressed;
			if (sad != null)
				ctlDefaultAddress.DataSave(sad);
			s.Note = txtNote.Text;
			s.Email = txtEmail.Text;
			IPhoned sp = s as IPhoned;
			if ((sp != null) && (txtPhone.Enabled))
				sp.Phone = txtPhone.Text;
		}
		//---- Initialize some controls -----------------------------
		private void InitializeComponent()
		{
			this.cbSender = new System.Windows.Forms.CheckBox();
			this.lEmail = new System.Windows.Forms.Label();
			this.lType = new System.Windows.Forms.Label();
			this.txtNote = new System.Windows.Forms.TextBox();
			this.txtEmail = new System.Windows.Forms.TextBox();
			this.lPhone = new System.Windows.Forms.Label();
			this.txtPhone = new System.Windows.Forms.TextBox();
			this.lNote = new System.Windows.Forms.Label();
			this.lName1 = new System.Windows.Forms.Label();
			this.lName2 = new System.Windows.Forms.Label();
			this.lName3 = new System.Windows.Forms.Label();
			this.txtName1 = new System.Windows.Forms.TextBox();
			this.txtName2 = new System.Windows.Forms.TextBox();
			this.txtName3 = new System.Windows.Forms.TextBox();
			this.cbPerformer = new System.Windows.Forms.CheckBox();
			this.lblChooseTypes = new System.Windows.Forms.Label();
			this.ctlDefaultAddress = new GALRIRIX.Economic.Subjects.UI.DefaultAddresses2();
			this.simpleType = new GALRIRIX.Economic.Subjects.UI.SimpleType();
			this.SuspendLayout();
			// 
			// cbSender
			// 
			this.cbSender.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.cbSender.Location = new System.Drawing.Point(139, 28);
			this.cbSender.Name = "cbSender";
			this.cbSender.Size = new System.Drawing.Size(207, 24);
			this.cbSender.TabIndex = 1;
			this.cbSender.Text = "Отправителем";
			this.cbSender.CheckedChanged += new System.EventHandler(this.cbSender_CheckedChangeEvent);
			// 
			// lEmail
			// 
			this.lEmail.AutoSize = true;
			this.lEmail.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lEmail.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.lEmail.Location = new System.Drawing.Point(8, 277);
			this.lEmail.Name = "lEmail";
			this.lEmail.Size = new System.Drawing.Size(113, 13);
			this.lEmail.TabIndex = 46;
			this.lEmail.Text = "Электронный адрес:";
			this.lEmail.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lType
			// 
			this.lType.AutoSize = true;
			this.lType.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lType.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.lType.Location = new System.Drawing.Point(8, 8);
			this.lType.Name = "lType";
			this.lType.Size = new System.Drawing.Size(97, 13);
			this.lType.TabIndex = 48;
			this.lType.Text = "Тип контрагента:";
			// 
			// txtNote
			// 
			this.txtNote.AcceptsReturn = true;
			this.txtNote.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right;
			this.txtNote.Location = new System.Drawing.Point(8, 347);
			this.txtNote.MaxLength = 32000;
			this.txtNote.Multiline = true;
			this.txtNote.Name = "txtNote";
			this.txtNote.ScrollBars = System.Windows.Forms.ScrollBars.Both;
			this.txtNote.Size = new System.Drawing.Size(377, 79);
			this.txtNote.TabIndex = 8;
			this.txtNote.WordWrap = false;
			// 
			// txtEmail
			// 
			this.txtEmail.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right);
			this.txtEmail.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.txtEmail.Location = new System.Drawing.Point(124, 277);
			this.txtEmail.MaxLength = 100;
			this.txtEmail.Name = "txtEmail";
			this.txtEmail.Size = new System.Drawing.Size(261, 21);
			this.txtEmail.TabIndex = 6;
			// 
			// lPhone
			// 
			this.lPhone.AutoSize = true;
			this.lPhone.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lPhone.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.lPhone.Location = new System.Drawing.Point(8, 303);
			this.lPhone.Name = "lPhone";
			this.lPhone.Size = new System.Drawing.Size(95, 13);
			this.lPhone.TabIndex = 53;
			this.lPhone.Text = "Номер телефона:";
			this.lPhone.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// txtPhone
			// 
			this.txtPhone.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right);
			this.txtPhone.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.txtPhone.Location = new System.Drawing.Point(124, 303);
			this.txtPhone.MaxLength = 100;
			this.txtPhone.Name = "txtPhone";
			this.txtPhone.Size = new System.Drawing.Size(261, 21);
			this.txtPhone.TabIndex = 7;
			// 
			// lNote
			// 
			this.lNote.AutoSize = true;
			this.lNote.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lNote.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.lNote.Location = new System.Drawing.Point(8, 329);
			this.lNote.Name = "lNote";
			this.lNote.Size = new System.Drawing.Size(72, 13);
			this.lNote.TabIndex = 54;
			this.lNote.Text = "Примечания:";
			this.lNote.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lName1
			// 
			this.lName1.AutoSize = true;
			this.lName1.Location = new System.Drawing.Point(8, 59);
			this.lName1.Name = "lName1";
			this.lName1.Size = new System.Drawing.Size(59, 13);
			this.lName1.TabIndex = 55;
			this.lName1.Text = "Фамилия:";
			// 
			// lName2
			// 
			this.lName2.AutoSize = true;
			this.lName2.Location = new System.Drawing.Point(8, 82);
			this.lName2.Name = "lName2";
			this.lName2.Size = new System.Drawing.Size(32, 13);
			this.lName2.TabIndex = 56;
			this.lName2.Text = "Имя:";
			// 
			// lName3
			// 
			this.lName3.AutoSize = true;
			this.lName3.Location = new System.Drawing.Point(8, 106);
			this.lName3.Name = "lName3";
			this.lName3.Size = new System.Drawing.Size(54, 13);
			this.lName3.TabIndex = 57;
			this.lName3.Text = "Отчество";
			// 
			// txtName1
			// 
			this.txtName1.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right);
			this.txtName1.Location = new System.Drawing.Point(124, 59);
			this.txtName1.Name = "txtName1";
			this.txtName1.Size = new System.Drawing.Size(261, 20);
			this.txtName1.TabIndex = 2;
			// 
			// txtName2
			// 
			this.txtName2.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right);
			this.txtName2.Location = new System.Drawing.Point(124, 82);
			this.txtName2.Name = "txtName2";
			this.txtName2.Size = new System.Drawing.Size(261, 20);
			this.txtName2.TabIndex = 3;
			// 
			// txtName3
			// 
			this.txtName3.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right);
			this.txtName3.Location = new System.Drawing.Point(124, 106);
			this.txtName3.Name = "txtName3";
			this.txtName3.Size = new System.Drawing.Size(261, 20);
			this.txtName3.TabIndex = 4;
			// 
			// cbPerformer
			// 
			this.cbPerformer.AutoSize = true;
			this.cbPerformer.Location = new System.Drawing.Point(256, 32);
			this.cbPerformer.Name = "cbPerformer";
			this.cbPerformer.Size = new System.Drawing.Size(101, 17);
			this.cbPerformer.TabIndex = 58;
			this.cbPerformer.Text = "Исполнителем";
			this.cbPerformer.UseVisualStyleBackColor = true;
			// 
			// lblChooseTypes
			// 
			this.lblChooseTypes.AutoSize = true;
			this.lblChooseTypes.Location = new System.Drawing.Point(8, 34);
			this.lblChooseTypes.Name = "lblChooseTypes";
			this.lblChooseTypes.Size = new System.Drawing.Size(118, 13);
			this.lblChooseTypes.TabIndex = 59;
			this.lblChooseTypes.Text = "Контрагент является:";
			// 
			// ctlDefaultAddress
			// 
			this.ctlDefaultAddress.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right);
			this.ctlDefaultAddress.Location = new System.Drawing.Point(8, 140);
			this.ctlDefaultAddress.Name = "ctlDefaultAddress";
			this.ctlDefaultAddress.Size = new System.Drawing.Size(377, 122);
			this.ctlDefaultAddress.TabIndex = 5;
			// 
			// simpleType
			// 
			this.simpleType.ChangeEvent = null;
			this.simpleType.CurrentType = typeof(INaturalPerson);
			this.simpleType.Location = new System.Drawing.Point(120, 5);
			this.simpleType.Name = "simpleType";
			this.simpleType.Size = new System.Drawing.Size(268, 24);
			this.simpleType.TabIndex = 0;
			// 
			// MinimumPEPro
			// 
			this.AutoScroll = true;
			this.AutoScrollMinSize = new System.Drawing.Size(390, 434);
			this.Controls.Add(this.lblChooseTypes);
			this.Controls.Add(this.cbPerformer);
			this.Controls.Add(this.txtName3);
			this.Controls.Add(this.txtName2);
			this.Controls.Add(this.txtName1);
			this.Controls.Add(this.lName3);
			this.Controls.Add(this.lName2);
			this.Controls.Add(this.lName1);
			this.Controls.Add(this.lNote);
			this.Controls.Add(this.lPhone);
			this.Controls.Add(this.txtPhone);
			this.Controls.Add(this.ctlDefaultAddress);
			this.Controls.Add(this.simpleType);
			this.Controls.Add(this.cbSender);
			this.Controls.Add(this.lEmail);
			this.Controls.Add(this.lType);
			this.Controls.Add(this.txtNote);
			this.Controls.Add(this.txtEmail);
			this.Name = "MinimumPEPro";
			this.Size = new System.Drawing.Size(390, 434);
			this.Load += new System.EventHandler(this.MinimumPEPro_Load);
			this.Enter += new System.EventHandler(this.MinimumPEPro_Enter);
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		//--- Включает и отключает доступность контролов на запись ------------------
		public bool ReadOnly
		{
			set
			{
				simpleType.ReadOnly = value;
				labeledName.ReadOnly = value;
				ctlDefaultAddress.ReadOnly = value;
				txtNote.ReadOnly = value;
				txtEmail.ReadOnly = value;
				txtPhone.ReadOnly = value;
				// Check boxes have no ReadOnly property, so they are disabled instead.
				cbPerformer.Enabled = !value;
				cbSender.Enabled = !value;
			}
		}
		// вызывает валидацию для всех расширяемых элементов данного контрола --------
		public void ValidateControls(ValidationContext validator)
		{
			// Only the address control takes part in validation; the other boxes are not checked
			// here.
			this.ctlDefaultAddress.ValidateControls(validator);
		}
		// инициализирует валидацию для всех расширяемых элементов данного контрола ---
		public void InitializeValidation(System.EventHandler handler)
		{
			this.ctlDefaultAddress.InitializeValidation(handler);
		}
		//--- Событие ----
		public event System.EventHandler cbSenderCheckedChangeEvent=null;

		//--- Получение состояния отправителя.
		public bool IsSender()
		{
			// Reads the tick even when the box is disabled.
			return this.cbSender.Checked;
		}
		//--------------
		private void cbSender_CheckedChangeEvent(object sender, System.EventArgs e)
		{
			// Subscribers receive the check box itself as the sender.
			if (this.cbSenderCheckedChangeEvent != null)
				this.cbSenderCheckedChangeEvent(sender, e);
		}
		//--------------
		public void SetFocusOnName1()
		{
			this.txtName1.Focus();
			this.txtName1.Select();
		}
		//------------
		private bool m_Entering;
		private void MinimumPEPro_Enter(object sender, System.EventArgs e)
		{
			// Under Mono selecting the surname box raises Enter of this control again before the
			// first Select returns; that nested Enter is skipped.
			if (m_Entering) return;
			m_Entering = true;
			// The finally clears the flag even if focusing throws, so later Enter events are not
			// ignored.
			try { this.SetFocusOnName1(); }
			finally { m_Entering = false; }
		}
		//------------
		private void MinimumPEPro_Load(object sender, System.EventArgs e)
		{
			this.SetFocusOnName1();
		}





	}
}
