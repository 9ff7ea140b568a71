/*
 * Holds the fields for Russian tax identifiers: text boxes for INN, KPP, OGRN, OKPO and OKVED,
 * plus OKFS and OKOPF, each a short code box beside a drop-down list. The control itself has no
 * data logic. Every public method hands its arguments unchanged to one RussianTaxInfoPickerTool,
 * which is bound to this control in the constructor.
 */
#region Using directives

using System;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using Microsoft.Win32;

using GALRIRIX.Common;
using GALRIRIX.Common.UI;

#endregion

namespace GALRIRIX.Economic.Subjects.UI
{
	public class RussianTaxInfoPicker : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// The nine input controls are public, unlike the labels, and the constructor passes the
		/// whole control to m_Tool; keep their names in step with what that tool binds.
		/// </summary>
		public System.Windows.Forms.ComboBox cbOkfs;
		public System.Windows.Forms.TextBox txtOkopf;
		public System.Windows.Forms.ComboBox cbOkopf;
		public System.Windows.Forms.TextBox txtOkfs;
		public System.Windows.Forms.TextBox txtKpp;
		public System.Windows.Forms.TextBox txtInn;
		public System.Windows.Forms.TextBox txtOgrn;
		public System.Windows.Forms.TextBox txtOkpo;
		public System.Windows.Forms.TextBox txtOkved;
		private System.Windows.Forms.Label lOKFS;
		private System.Windows.Forms.Label lOKOPF;
		private System.Windows.Forms.Label lKPP;
		private System.Windows.Forms.Label lINN;
		private System.Windows.Forms.Label lOGRN;
		private System.Windows.Forms.Label lOKPO;
		private System.Windows.Forms.Label lOKVED;

		public RussianTaxInfoPicker()
		{
			InitializeComponent();

			// Runs after InitializeComponent so the controls exist; m_Tool is already set because
			// field initializers run before the constructor body.
			m_Tool.BindControlsByNamesAndCheck( this );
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
			this.cbOkfs = new System.Windows.Forms.ComboBox();
			this.txtOkopf = new System.Windows.Forms.TextBox();
			this.cbOkopf = new System.Windows.Forms.ComboBox();
			this.txtOkfs = new System.Windows.Forms.TextBox();
			this.lOKFS = new System.Windows.Forms.Label();
			this.lOKOPF = new System.Windows.Forms.Label();
			this.txtKpp = new System.Windows.Forms.TextBox();
			this.lKPP = new System.Windows.Forms.Label();
			this.txtInn = new System.Windows.Forms.TextBox();
			this.lINN = new System.Windows.Forms.Label();
			this.txtOgrn = new System.Windows.Forms.TextBox();
			this.lOGRN = new System.Windows.Forms.Label();
			this.txtOkpo = new System.Windows.Forms.TextBox();
			this.lOKPO = new System.Windows.Forms.Label();
			this.lOKVED = new System.Windows.Forms.Label();
			this.txtOkved = new System.Windows.Forms.TextBox();
			this.SuspendLayout();
			// 
			// cbOkfs
			// 
			this.cbOkfs.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.cbOkfs.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbOkfs.Location = new System.Drawing.Point(92, 88);
			this.cbOkfs.Name = "cbOkfs";
			this.cbOkfs.Size = new System.Drawing.Size(236, 21);
			this.cbOkfs.TabIndex = 36;
			// 
			// txtOkopf
			// 
			this.txtOkopf.Location = new System.Drawing.Point(60, 116);
			this.txtOkopf.MaxLength = 2;
			this.txtOkopf.Name = "txtOkopf";
			this.txtOkopf.Size = new System.Drawing.Size(30, 20);
			this.txtOkopf.TabIndex = 37;
			// 
			// cbOkopf
			// 
			this.cbOkopf.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.cbOkopf.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbOkopf.Location = new System.Drawing.Point(92, 116);
			this.cbOkopf.Name = "cbOkopf";
			this.cbOkopf.Size = new System.Drawing.Size(236, 21);
			this.cbOkopf.TabIndex = 38;
			// 
			// txtOkfs
			// 
			this.txtOkfs.Location = new System.Drawing.Point(60, 88);
			this.txtOkfs.MaxLength = 2;
			this.txtOkfs.Name = "txtOkfs";
			this.txtOkfs.Size = new System.Drawing.Size(30, 20);
			this.txtOkfs.TabIndex = 35;
			// 
			// lOKFS
			// 
			this.lOKFS.Location = new System.Drawing.Point(4, 88);
			this.lOKFS.Name = "lOKFS";
			this.lOKFS.Size = new System.Drawing.Size(41, 20);
			this.lOKFS.TabIndex = 41;
			this.lOKFS.Text = "ОКФС:";
			this.lOKFS.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lOKOPF
			// 
			this.lOKOPF.Location = new System.Drawing.Point(4, 116);
			this.lOKOPF.Name = "lOKOPF";
			this.lOKOPF.Size = new System.Drawing.Size(50, 20);
			this.lOKOPF.TabIndex = 43;
			this.lOKOPF.Text = "ОКОПФ:";
			this.lOKOPF.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// txtKpp
			// 
			this.txtKpp.Location = new System.Drawing.Point(228, 4);
			this.txtKpp.MaxLength = 9;
			this.txtKpp.Name = "txtKpp";
			this.txtKpp.Size = new System.Drawing.Size(100, 20);
			this.txtKpp.TabIndex = 31;
			// 
			// lKPP
			// 
			this.lKPP.Location = new System.Drawing.Point(172, 4);
			this.lKPP.Name = "lKPP";
			this.lKPP.Size = new System.Drawing.Size(31, 20);
			this.lKPP.TabIndex = 40;
			this.lKPP.Text = "КПП:";
			this.lKPP.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// txtInn
			// 
			this.txtInn.Location = new System.Drawing.Point(60, 4);
			this.txtInn.MaxLength = 12;
			this.txtInn.Name = "txtInn";
			this.txtInn.Size = new System.Drawing.Size(100, 20);
			this.txtInn.TabIndex = 30;
			// 
			// lINN
			// 
			this.lINN.Location = new System.Drawing.Point(4, 4);
			this.lINN.Name = "lINN";
			this.lINN.Size = new System.Drawing.Size(48, 20);
			this.lINN.TabIndex = 39;
			this.lINN.Text = "ИНН:";
			this.lINN.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// txtOgrn
			// 
			this.txtOgrn.Location = new System.Drawing.Point(60, 32);
			this.txtOgrn.MaxLength = 13;
			this.txtOgrn.Name = "txtOgrn";
			this.txtOgrn.Size = new System.Drawing.Size(100, 20);
			this.txtOgrn.TabIndex = 32;
			// 
			// lOGRN
			// 
			this.lOGRN.Location = new System.Drawing.Point(4, 32);
			this.lOGRN.Name = "lOGRN";
			this.lOGRN.Size = new System.Drawing.Size(38, 20);
			this.lOGRN.TabIndex = 42;
			this.lOGRN.Text = "ОГРН:";
			this.lOGRN.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// txtOkpo
			// 
			this.txtOkpo.Location = new System.Drawing.Point(228, 32);
			this.txtOkpo.MaxLength = 8;
			this.txtOkpo.Name = "txtOkpo";
			this.txtOkpo.Size = new System.Drawing.Size(100, 20);
			this.txtOkpo.TabIndex = 33;
			// 
			// lOKPO
			// 
			this.lOKPO.Location = new System.Drawing.Point(172, 32);
			this.lOKPO.Name = "lOKPO";
			this.lOKPO.Size = new System.Drawing.Size(41, 20);
			this.lOKPO.TabIndex = 44;
			this.lOKPO.Text = "ОКПО:";
			this.lOKPO.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lOKVED
			// 
			this.lOKVED.Location = new System.Drawing.Point(4, 60);
			this.lOKVED.Name = "lOKVED";
			this.lOKVED.Size = new System.Drawing.Size(48, 20);
			this.lOKVED.TabIndex = 45;
			this.lOKVED.Text = "ОКВЭД:";
			this.lOKVED.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// txtOkved
			// 
			this.txtOkved.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.txtOkved.Location = new System.Drawing.Point(60, 60);
			this.txtOkved.MaxLength = 250;
			this.txtOkved.Name = "txtOkved";
			this.txtOkved.Size = new System.Drawing.Size(268, 20);
			this.txtOkved.TabIndex = 34;
			// 
			// RussianTaxInfoPicker
			// 
			this.AutoScroll = true;
			this.AutoScrollMinSize = new System.Drawing.Size(332, 140);
			this.Controls.Add(this.cbOkfs);
			this.Controls.Add(this.txtOkopf);
			this.Controls.Add(this.cbOkopf);
			this.Controls.Add(this.txtOkfs);
			this.Controls.Add(this.lOKFS);
			this.Controls.Add(this.lOKOPF);
			this.Controls.Add(this.txtKpp);
			this.Controls.Add(this.lKPP);
			this.Controls.Add(this.txtInn);
			this.Controls.Add(this.lINN);
			this.Controls.Add(this.txtOgrn);
			this.Controls.Add(this.lOGRN);
			this.Controls.Add(this.txtOkpo);
			this.Controls.Add(this.lOKPO);
			this.Controls.Add(this.lOKVED);
			this.Controls.Add(this.txtOkved);
			this.Name = "RussianTaxInfoPicker";
			this.Size = new System.Drawing.Size(332, 140);
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion Component Designer generated code

		private System.ComponentModel.Container components = null;

		/// <summary>
		/// One tool per control, created by the field initializer and never replaced.
		/// </summary>
		private RussianTaxInfoPickerTool m_Tool = new RussianTaxInfoPickerTool();

		public void DataLoad( IRussianTaxInfo tax_info )
		{
			m_Tool.DataLoad( tax_info );
		}

		public void DataSave( IRussianTaxInfo tax_info )
		{
			m_Tool.DataSave( tax_info );
		}

		public void Init_OKFS_OKOPF_lists( IEnumerable okfs_list, IEnumerable okopf_list )
		{
			m_Tool.Init_OKFS_OKOPF_lists( okfs_list, okopf_list );
		}

		/// <summary>
		/// Loading, saving, list filling, validation and its event wiring are all carried out by
		/// m_Tool against the controls it bound.
		/// </summary>
		public void ValidateControls( ValidationContext m_Validator )
		{
			m_Tool.ValidateControls( m_Validator );
		}

		public void InitializeValidation( EventHandler handler )
		{
			m_Tool.InitializeValidation( handler );
		}
	}
}
