/*
 * Shows two NumberingSettings editors, one for incoming and one for outgoing correspondence, under
 * a panel that lists the template variables. The constructor gives both editors one shared current
 * time and sets their label mode. DataLoad later replaces that time with the stored one. DataLoad
 * and DataSave send IncomingNumberingSettings to the upper editor and OutcomingNumberingSettings
 * to the lower. ReadOnly, ValidateControls and InitializeValidation pass the call to both editors,
 * incoming first.
 */
#region Using directives

using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using GALRIRIX.Common;
using GALRIRIX.Common.UI;

#endregion

namespace GALRIRIX.Economic.Subjects.UI
{
	public class NumberingSettingsPicker : System.Windows.Forms.UserControl
	{
		private GALRIRIX.Economic.Subjects.UI.NumberingSettings numberSettingsIncoming;
		/// <summary>
		/// Edits the outgoing settings: it sits under the "Исходящая корреспонденция" heading and
		/// receives OutcomingNumberingSettings.
		/// </summary>
		private GALRIRIX.Economic.Subjects.UI.NumberingSettings numberSettingsOriginal;
		private System.Windows.Forms.Label lblIncoming;
		private System.Windows.Forms.Label lblOriginal;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Label lFormat1;
		private System.Windows.Forms.Label lFormat2;
		private System.Windows.Forms.Label lFormat3;
		private System.Windows.Forms.Label lFormat4;
		private System.Windows.Forms.Label lFormat5;
		private System.Windows.Forms.Label lFormat6;
		private System.Windows.Forms.Label lFormatTitle;
		/// <summary>
		/// Borderless read-only boxes hold the variable tokens; each sits beside the lFormat label
		/// with the same number, on the same row, so a token can be selected and copied.
		/// </summary>
		private System.Windows.Forms.TextBox txtFormat6;
		private System.Windows.Forms.TextBox txtFormat5;
		private System.Windows.Forms.TextBox txtFormat4;
		private System.Windows.Forms.TextBox txtFormat3;
		private System.Windows.Forms.TextBox txtFormat2;
		private System.Windows.Forms.TextBox txtFormat1;

		public NumberingSettingsPicker()
		{
			InitializeComponent();
			// DateTime.Now is read once so both editors show the same time; two reads could
			// differ.
			DateTime now = DateTime.Now;
			numberSettingsIncoming.SetCurrentDateTime( now );
			numberSettingsOriginal.SetCurrentDateTime( now );
			// true gives the incoming wording of the number label and false the outgoing wording.
			numberSettingsIncoming.IsInconimg = true;
			numberSettingsOriginal.IsInconimg = false;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}


		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.lblIncoming = new System.Windows.Forms.Label();
			this.lblOriginal = new System.Windows.Forms.Label();
			this.panel1 = new System.Windows.Forms.Panel();
			this.txtFormat6 = new System.Windows.Forms.TextBox();
			this.txtFormat5 = new System.Windows.Forms.TextBox();
			this.txtFormat4 = new System.Windows.Forms.TextBox();
			this.txtFormat3 = new System.Windows.Forms.TextBox();
			this.txtFormat2 = new System.Windows.Forms.TextBox();
			this.txtFormat1 = new System.Windows.Forms.TextBox();
			this.lFormatTitle = new System.Windows.Forms.Label();
			this.lFormat6 = new System.Windows.Forms.Label();
			this.lFormat5 = new System.Windows.Forms.Label();
			this.lFormat4 = new System.Windows.Forms.Label();
			this.lFormat3 = new System.Windows.Forms.Label();
			this.lFormat2 = new System.Windows.Forms.Label();
			this.lFormat1 = new System.Windows.Forms.Label();
			this.numberSettingsOriginal = new GALRIRIX.Economic.Subjects.UI.NumberingSettings();
			this.numberSettingsIncoming = new GALRIRIX.Economic.Subjects.UI.NumberingSettings();
			this.panel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// lblIncoming
			// 
			this.lblIncoming.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.lblIncoming.Location = new System.Drawing.Point(0, 146);
			this.lblIncoming.Name = "lblIncoming";
			this.lblIncoming.Size = new System.Drawing.Size(266, 16);
			this.lblIncoming.TabIndex = 0;
			this.lblIncoming.Text = "Входящая корреспонденция";
			// 
			// lblOriginal
			// 
			this.lblOriginal.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.lblOriginal.Location = new System.Drawing.Point(0, 269);
			this.lblOriginal.Name = "lblOriginal";
			this.lblOriginal.Size = new System.Drawing.Size(184, 16);
			this.lblOriginal.TabIndex = 2;
			this.lblOriginal.Text = "Исходящая корреспонденция";
			// 
			// panel1
			// 
			this.panel1.Controls.Add(this.txtFormat6);
			this.panel1.Controls.Add(this.txtFormat5);
			this.panel1.Controls.Add(this.txtFormat4);
			this.panel1.Controls.Add(this.txtFormat3);
			this.panel1.Controls.Add(this.txtFormat2);
			this.panel1.Controls.Add(this.txtFormat1);
			this.panel1.Controls.Add(this.lFormatTitle);
			this.panel1.Controls.Add(this.lFormat6);
			this.panel1.Controls.Add(this.lFormat5);
			this.panel1.Controls.Add(this.lFormat4);
			this.panel1.Controls.Add(this.lFormat3);
			this.panel1.Controls.Add(this.lFormat2);
			this.panel1.Controls.Add(this.lFormat1);
			this.panel1.Location = new System.Drawing.Point(0, 0);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(371, 143);
			this.panel1.TabIndex = 3;
			// 
			// txtFormat6
			// 
			this.txtFormat6.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.txtFormat6.Location = new System.Drawing.Point(27, 109);
			this.txtFormat6.Name = "txtFormat6";
			this.txtFormat6.ReadOnly = true;
			this.txtFormat6.Size = new System.Drawing.Size(37, 13);
			this.txtFormat6.TabIndex = 11;
			this.txtFormat6.Text = "%NN%";
			this.txtFormat6.Click += new System.EventHandler(this.txtFormat6_Click);
			this.txtFormat6.Enter += new System.EventHandler(this.txtFormat6_Enter);
			// 
			// txtFormat5
			// 
			this.txtFormat5.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.txtFormat5.Location = new System.Drawing.Point(27, 91);
			this.txtFormat5.Name = "txtFormat5";
			this.txtFormat5.ReadOnly = true;
			this.txtFormat5.Size = new System.Drawing.Size(37, 13);
			this.txtFormat5.TabIndex = 10;
			this.txtFormat5.Text = "%ny%";
			this.txtFormat5.Click += new System.EventHandler(this.txtFormat5_Click);
			this.txtFormat5.Enter += new System.EventHandler(this.txtFormat5_Enter);
			// 
			// txtFormat4
			// 
			this.txtFormat4.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.txtFormat4.Location = new System.Drawing.Point(27, 73);
			this.txtFormat4.Name = "txtFormat4";
			this.txtFormat4.ReadOnly = true;
			this.txtFormat4.Size = new System.Drawing.Size(37, 13);
			this.txtFormat4.TabIndex = 9;
			this.txtFormat4.Text = "%ng%";
			this.txtFormat4.Click += new System.EventHandler(this.txtFormat4_Click);
			this.txtFormat4.Enter += new System.EventHandler(this.txtFormat4_Enter);
			// 
			// txtFormat3
			// 
			this.txtFormat3.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.txtFormat3.Location = new System.Drawing.Point(27, 55);
			this.txtFormat3.Name = "txtFormat3";
			this.txtFormat3.ReadOnly = true;
			this.txtFormat3.Size = new System.Drawing.Size(37, 13);
			this.txtFormat3.TabIndex = 8;
			this.txtFormat3.Text = "%s%";
			this.txtFormat3.Click += new System.EventHandler(this.txtFormat3_Click);
			this.txtFormat3.Enter += new System.EventHandler(this.txtFormat3_Enter);
			// 
			// txtFormat2
			// 
			this.txtFormat2.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.txtFormat2.Location = new System.Drawing.Point(27, 37);
			this.txtFormat2.Name = "txtFormat2";
			this.txtFormat2.ReadOnly = true;
			this.txtFormat2.Size = new System.Drawing.Size(37, 13);
			this.txtFormat2.TabIndex = 7;
			this.txtFormat2.Text = "%Y%";
			this.txtFormat2.Click += new System.EventHandler(this.txtFormat2_Click);
			this.txtFormat2.Enter += new System.EventHandler(this.txtFormat2_Enter);
			// 
			// txtFormat1
			// 
			this.txtFormat1.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.txtFormat1.Location = new System.Drawing.Point(27, 19);
			this.txtFormat1.Name = "txtFormat1";
			this.txtFormat1.ReadOnly = true;
			this.txtFormat1.Size = new System.Drawing.Size(37, 13);
			this.txtFormat1.TabIndex = 4;
			this.txtFormat1.Text = "%y%";
			this.txtFormat1.Click += new System.EventHandler(this.txtFormat1_Click);
			this.txtFormat1.Enter += new System.EventHandler(this.txtFormat1_Enter);
			// 
			// lFormatTitle
			// 
			this.lFormatTitle.Location = new System.Drawing.Point(0, 0);
			this.lFormatTitle.Name = "lFormatTitle";
			this.lFormatTitle.Size = new System.Drawing.Size(339, 16);
			this.lFormatTitle.TabIndex = 6;
			this.lFormatTitle.Text = "Переменные для генерации номера:";
			// 
			// lFormat6
			// 
			this.lFormat6.Location = new System.Drawing.Point(64, 110);
			this.lFormat6.Name = "lFormat6";
			this.lFormat6.Size = new System.Drawing.Size(304, 33);
			this.lFormat6.TabIndex = 5;
			this.lFormat6.Text = "— номер записи в рамках всей программы. ";
			// 
			// lFormat5
			// 
			this.lFormat5.Location = new System.Drawing.Point(64, 92);
			this.lFormat5.Name = "lFormat5";
			this.lFormat5.Size = new System.Drawing.Size(316, 16);
			this.lFormat5.TabIndex = 4;
			this.lFormat5.Text = "— номер записи для данного отправителя с начала года; ";
			// 
			// lFormat4
			// 
			this.lFormat4.Location = new System.Drawing.Point(64, 74);
			this.lFormat4.Name = "lFormat4";
			this.lFormat4.Size = new System.Drawing.Size(359, 16);
			this.lFormat4.TabIndex = 3;
			this.lFormat4.Text = "— номер записи для данного отправителя;";
			// 
			// lFormat3
			// 
			this.lFormat3.Location = new System.Drawing.Point(64, 56);
			this.lFormat3.Name = "lFormat3";
			this.lFormat3.Size = new System.Drawing.Size(284, 16);
			this.lFormat3.TabIndex = 2;
			this.lFormat3.Text = "— способ отправления, факсом \"ФК\" или почтой \"К\"; ";
			// 
			// lFormat2
			// 
			this.lFormat2.Location = new System.Drawing.Point(64, 38);
			this.lFormat2.Name = "lFormat2";
			this.lFormat2.Size = new System.Drawing.Size(275, 16);
			this.lFormat2.TabIndex = 1;
			this.lFormat2.Text = "— год в формате \"2001\", \"2002\", ... \"2011\"; ";
			// 
			// lFormat1
			// 
			this.lFormat1.Location = new System.Drawing.Point(64, 20);
			this.lFormat1.Name = "lFormat1";
			this.lFormat1.Size = new System.Drawing.Size(275, 16);
			this.lFormat1.TabIndex = 0;
			this.lFormat1.Text = "— год в формате \"01\", \"02\", ... \"10\", \"11\", \"12\"; ";
			// 
			// numberSettingsOriginal
			// 
			this.numberSettingsOriginal.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.numberSettingsOriginal.Location = new System.Drawing.Point(21, 289);
			this.numberSettingsOriginal.Name = "numberSettingsOriginal";
			this.numberSettingsOriginal.Size = new System.Drawing.Size(327, 88);
			this.numberSettingsOriginal.TabIndex = 1;
			// 
			// numberSettingsIncoming
			// 
			this.numberSettingsIncoming.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.numberSettingsIncoming.Location = new System.Drawing.Point(21, 166);
			this.numberSettingsIncoming.Name = "numberSettingsIncoming";
			this.numberSettingsIncoming.Size = new System.Drawing.Size(327, 88);
			this.numberSettingsIncoming.TabIndex = 0;
			// 
			// NumberingSettingsPicker
			// 
			this.Controls.Add(this.panel1);
			this.Controls.Add(this.lblOriginal);
			this.Controls.Add(this.lblIncoming);
			this.Controls.Add(this.numberSettingsOriginal);
			this.Controls.Add(this.numberSettingsIncoming);
			this.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.Name = "NumberingSettingsPicker";
			this.Size = new System.Drawing.Size(372, 386);
			this.panel1.ResumeLayout(false);
			this.panel1.PerformLayout();
			this.ResumeLayout(false);

		}
		#endregion Component Designer generated code


		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Every token box selects all its text on both Enter and Click, the same pattern
		/// NumberingSettings uses.
		/// </summary>
		private void txtFormat6_Enter(object sender, EventArgs e)
		{
			txtFormat6.SelectAll();
		}

		private void txtFormat6_Click(object sender, EventArgs e)
		{
			txtFormat6.SelectAll();
		}

		private void txtFormat5_Click(object sender, EventArgs e)
		{
			txtFormat5.SelectAll();
		}

		private void txtFormat4_Click(object sender, EventArgs e)
		{
			txtFormat4.SelectAll();
		}

		private void txtFormat3_Click(object sender, EventArgs e)
		{
			txtFormat3.SelectAll();
		}

		private void txtFormat2_Click(object sender, EventArgs e)
		{
			txtFormat2.SelectAll();
		}

		private void txtFormat1_Click(object sender, EventArgs e)
		{
			txtFormat1.SelectAll();
		}

		private void txtFormat5_Enter(object sender, EventArgs e)
		{
			txtFormat5.SelectAll();
		}

		private void txtFormat4_Enter(object sender, EventArgs e)
		{
			txtFormat4.SelectAll();
		}

		private void txtFormat3_Enter(object sender, EventArgs e)
		{
			txtFormat3.SelectAll();
		}

		private void txtFormat2_Enter(object sender, EventArgs e)
		{
			txtFormat2.SelectAll();
		}

		private void txtFormat1_Enter(object sender, EventArgs e)
		{
			txtFormat1.SelectAll();
		}

		/// <summary>
		/// Overwrites the constructor's time with each stored LastGenerationTime; a MinValue there
		/// leaves the box empty.
		/// </summary>
		public void DataLoad( IFullNumberingSettings ns )
		{
			numberSettingsIncoming.DataLoad( ns.IncomingNumberingSettings );
			numberSettingsOriginal.DataLoad( ns.OutcomingNumberingSettings );
		}

		/// <summary>
		/// Each inner DataSave parses its number box without checks, so ValidateControls should
		/// pass for both editors first.
		/// </summary>
		public void DataSave( IFullNumberingSettings ns )
		{
			numberSettingsIncoming.DataSave( ns.IncomingNumberingSettings );
			numberSettingsOriginal.DataSave( ns.OutcomingNumberingSettings );
		}

		public bool ReadOnly
		{
			set
			{
				numberSettingsIncoming.ReadOnly = value;
				numberSettingsOriginal.ReadOnly = value;
			}
		}

		/// <summary>
		/// Both editors report into the same ValidationContext, so one failing field in either one
		/// affects the whole result.
		/// </summary>
		public void ValidateControls( ValidationContext validator )
		{
			numberSettingsIncoming.ValidateControls( validator );
			numberSettingsOriginal.ValidateControls( validator );
		}

		public void InitializeValidation( EventHandler handler )
		{
			numberSettingsIncoming.InitializeValidation( handler );
			numberSettingsOriginal.InitializeValidation( handler );
		}
	}
}
