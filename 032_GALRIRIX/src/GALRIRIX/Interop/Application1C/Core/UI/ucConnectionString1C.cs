/*
 * User control that keeps a ConnectionParams and a version and shows the params' label string in a
 * link. Clicking the link opens frmConnectionString1C on the same params object; on OK the dialog
 * is saved back into it and the link is refreshed. Callers load the control with DataLoad and read
 * the connection string in two forms: one for storing, which reports through havePwd, and one for
 * connecting, which includes the password.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using GALRIRIX.Common.UI.Dialogs;

namespace GALRIRIX.Interop.Application1C.Core.UI
{
	/// <summary>
	/// Виджет для отображения состояния строки соединения с платформой 1С.
	/// </summary>
	public class ucConnectionString1C : System.Windows.Forms.UserControl
	{
		private System.Windows.Forms.LinkLabel lnk1Cconnection;
		private System.Windows.Forms.Label label6;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		private Version m_Version = Version.none;
		private ConnectionParams m_params = new ConnectionParams();

		public ucConnectionString1C()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
			Clear(Version.none);
		}
		public void Clear(Version version)
		{
			DataLoad(version,  "");
		}
		/// <summary>
		/// The link text is refreshed even when SetConnectionSettings reports failure, and that
		/// result goes back to the caller.
		/// </summary>
		public bool DataLoad( Version version, string ConnectionString)
		{
			m_Version=version;
			bool retval = m_params.SetConnectionSettings(version,ConnectionString);
			UpdateLinkText();
			return retval;
		}

		public string GetConnectionStringToSave(ref bool havePwd)
		{
			return m_params.ToString(this.m_Version, false, ref havePwd);
		}
		public string GetConnectionStringToConnect()
		{
			return m_params.ToStringWithPassword(this.m_Version);
		}
		public bool IsEnoughData()
		{
			return m_params.IsEnoughDataToConnect(m_Version);
		}
		private void UpdateLinkText()
		{
			lnk1Cconnection.Text = m_params.GetLabelString();
		}
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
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

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.lnk1Cconnection = new System.Windows.Forms.LinkLabel();
			this.label6 = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// lnk1Cconnection
			// 
			this.lnk1Cconnection.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.lnk1Cconnection.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lnk1Cconnection.Location = new System.Drawing.Point(32, 22);
			this.lnk1Cconnection.Name = "lnk1Cconnection";
			this.lnk1Cconnection.Size = new System.Drawing.Size(550, 27);
			this.lnk1Cconnection.TabIndex = 7;
			this.lnk1Cconnection.TabStop = true;
			this.lnk1Cconnection.Text = "пользователь 1С: \"user1c\"; имя сервера 1С: \"s2\"; имя ИБ 1С: \"1Cv8\\OurMegaDB\"; Имя SQL-сервера: \"s4\"; имя SQL-базы данных: \"sqldb\"; имя пользователя SQL-сервера: \"admin\";";
			this.lnk1Cconnection.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnk1Cconnection_LinkClicked);
			// 
			// label6
			// 
			this.label6.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.label6.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
			this.label6.Location = new System.Drawing.Point(16, 4);
			this.label6.Name = "l1Cconnect";
			this.label6.Size = new System.Drawing.Size(192, 23);
			this.label6.TabIndex = 6;
			this.label6.Text = "Параметры подключения к 1С:";
			// 
			// ucConnectionString1C
			// 
			this.Controls.Add(this.lnk1Cconnection);
			this.Controls.Add(this.label6);
			this.Name = "ucConnectionString1C";
			this.Size = new System.Drawing.Size(600, 77);
			this.ResumeLayout(false);

		}
		#endregion

private void lnk1Cconnection_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			PerformSafeLinkClick();
		}
		
		/// <summary>
		/// Использовано для того, чтобы обойти ошибку в Виндовс.
		/// </summary>
		public void PerformSafeLinkClick() {
			// Cancelling leaves m_params untouched, because DataSave runs only on OK; accepting
			// does not depend on whether a connection test was run or passed.
			frmConnectionString1C frm = new frmConnectionString1C();
			frm.DataLoad(m_params,m_Version);
			if (SafeDialog.Show(this.ParentForm,frm) == DialogResult.OK)
			{
				frm.DataSave(m_params);
				UpdateLinkText();
			}
		}
	}
} 
