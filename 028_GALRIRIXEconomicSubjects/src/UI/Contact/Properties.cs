/*
 * Modal dialog for editing one contact entry: a type picked from a drop-down of IContactType
 * names, a text, and a free note. The caller fills the list with StartNewContactInfo for a new
 * entry or DataLoad for an existing one, shows the dialog, and on OK calls DataSave or
 * GetContactType. Both map the selected name back to a type object. A validation context marks the
 * type and text as required and is rerun on every change of either field. OK closes with
 * DialogResult.OK only when that check passes.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using GALRIRIX.Economic.Subjects;
using Xceed.Grid;

namespace GALRIRIX.Economic.Subjects.UI.Contact
{
	/// <summary>
	/// Summary description for ContactProperties.
	/// </summary>
	public class Properties : System.Windows.Forms.Form
	{
		private System.Windows.Forms.ComboBox cmbType;
		private System.Windows.Forms.TextBox txtText;
		private System.Windows.Forms.TextBox txtNote;
		private System.Windows.Forms.Button btnOk;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Label lNote;
        private System.Windows.Forms.Label lText;
        private System.Windows.Forms.Label lType;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		
		/// <summary>
		/// Keeps the required-field state across edits; btnOk_Click reads its Validated flag.
		/// </summary>
		protected GALRIRIX.Common.ValidationContext m_Validator = new GALRIRIX.Common.ValidationContext();
		public Properties()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
			// Initialized before any change handler is attached and before the first Validate call
			// below.
			m_Validator.Initialize();
			cmbType.TextChanged+=new EventHandler(delegate(Object sender,EventArgs e){  Validate(); });
			cmbType.SelectedIndexChanged+=new EventHandler(delegate(Object sender,EventArgs e){  Validate(); });
			txtText.TextChanged+=new EventHandler(delegate(Object sender,EventArgs e){  Validate(); });
			// Runs once at construction so the fields start out checked even before the user
			// types.
			Validate();
		}
		/// <summary>
		/// Each pass restarts validation and then checks only the type and the text; the note is
		/// never required.
		/// </summary>
		private void Validate(){
			m_Validator.StartValidation();
			m_Validator.ValidateRequired(cmbType);
			m_Validator.ValidateRequired(txtText);
		}

		private void OnValidate(object sender, EventArgs e){
			Validate();
		}
		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}
		/// <summary>
		/// Adds the names without selecting one, so the required check on the type keeps failing
		/// until the user picks an item.
		/// </summary>
		public void StartNewContactInfo(System.Collections.IEnumerable types){
			
			foreach(IContactType ct in types){
				string typeName = ct.Name;
				cmbType.Items.Add(typeName);
			}
			
		}
		public void DataLoad(IContactInfo ci, System.Collections.IEnumerable types)
		{
			txtText.Text = ci.text;
			txtNote.Text = ci.Note;
			foreach(IContactType ct in types){
				string typeName = ct.Name;
				cmbType.Items.Add(typeName);
				// The == on interface references compares identity, so the loaded type is
				// preselected only if that same object is in types.
				if (ci.ContactType== ct){
					cmbType.SelectedItem = typeName;
				}
			}
			
		}

		public void DataSave(IContactInfo ci, System.Collections.IEnumerable types){
			ci.text = txtText.Text;
			ci.Note = txtNote.Text;
			// The type is resolved by name through GetContactType, so with nothing selected
			// ContactType is set to null.
			ci.ContactType = GetContactType(types);
		}



		#region Windows Form Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.cmbType = new System.Windows.Forms.ComboBox();
			this.lNote = new System.Windows.Forms.Label();
			this.txtText = new System.Windows.Forms.TextBox();
			this.lText = new System.Windows.Forms.Label();
			this.lType = new System.Windows.Forms.Label();
			this.txtNote = new System.Windows.Forms.TextBox();
			this.btnOk = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// cmbType
			// 
			this.cmbType.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.cmbType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbType.Location = new System.Drawing.Point(88, 8);
			this.cmbType.MaxDropDownItems = 11;
			this.cmbType.Name = "cmbType";
			this.cmbType.Size = new System.Drawing.Size(380, 21);
			this.cmbType.TabIndex = 13;
			// 
			// lNote
			// 
			this.lNote.Location = new System.Drawing.Point(8, 64);
			this.lNote.Name = "lNote";
			this.lNote.Size = new System.Drawing.Size(80, 21);
			this.lNote.TabIndex = 12;
			this.lNote.Text = "Заметки:";
			this.lNote.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// txtText
			// 
			this.txtText.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.txtText.Location = new System.Drawing.Point(88, 36);
			this.txtText.MaxLength = 50;
			this.txtText.Name = "txtText";
			this.txtText.Size = new System.Drawing.Size(380, 20);
			this.txtText.TabIndex = 14;
			this.txtText.Text = "";
			// 
			// lText
			// 
			this.lText.Location = new System.Drawing.Point(8, 36);
			this.lText.Name = "lText";
			this.lText.Size = new System.Drawing.Size(80, 21);
			this.lText.TabIndex = 11;
			this.lText.Text = "Текст:";
			this.lText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lType
			// 
			this.lType.Location = new System.Drawing.Point(8, 8);
			this.lType.Name = "lType";
			this.lType.Size = new System.Drawing.Size(80, 21);
			this.lType.TabIndex = 10;
			this.lType.Text = "Тип контакта:";
			this.lType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// txtNote
			// 
			this.txtNote.AcceptsReturn = true;
			this.txtNote.AcceptsTab = true;
			this.txtNote.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.txtNote.Location = new System.Drawing.Point(88, 64);
			this.txtNote.Multiline = true;
			this.txtNote.Name = "txtNote";
			this.txtNote.ScrollBars = System.Windows.Forms.ScrollBars.Both;
			this.txtNote.Size = new System.Drawing.Size(380, 72);
			this.txtNote.TabIndex = 15;
			this.txtNote.Text = "";
			// 
			// btnOk
			// 
			this.btnOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnOk.Location = new System.Drawing.Point(312, 144);
			this.btnOk.Name = "btnOk";
			this.btnOk.TabIndex = 16;
			this.btnOk.Text = "Ok";
			this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(393, 144);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 17;
			this.btnCancel.Text = "Отмена";
			// 
			// Properties
			// 
			this.AcceptButton = this.btnOk;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(474, 176);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOk);
			this.Controls.Add(this.cmbType);
			this.Controls.Add(this.lNote);
			this.Controls.Add(this.txtText);
			this.Controls.Add(this.txtNote);
			this.Controls.Add(this.lText);
			this.Controls.Add(this.lType);
			this.MinimumSize = new System.Drawing.Size(200, 170);
			this.Name = "Properties";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Контактная информация:";
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Returns the first type whose Name equals the selected text, so with duplicate names the
		/// earliest wins; with no match it returns null.
		/// </summary>
		public IContactType GetContactType(System.Collections.IEnumerable types){
			foreach(IContactType ct in types){
				string typeName = ct.Name;
				if (typeName == (string)cmbType.SelectedItem){
					return ct;
				}
			}
			return null;
		}

		private void btnOk_Click(object sender, System.EventArgs e)
		{
			// btnOk has no DialogResult of its own, so on failure the dialog stays open after the
			// warning.
			if(m_Validator.Validated==false)
			{
				Common.Alert.Warning(this,"Некоторые поля содержат некорректные значения.");
			}
			else
			{
				DialogResult = DialogResult.OK;
				Close();
			}
		}

	}
}
