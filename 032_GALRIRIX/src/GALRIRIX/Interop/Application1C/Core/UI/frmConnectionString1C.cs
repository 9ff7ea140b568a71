/*
 * Dialog that edits 1C connection parameters for either a local file base or a base on a 1C
 * server, and can test them before they are accepted. The caller fills it with DataLoad, shows it,
 * and on OK reads the controls back with DataSave. DataLoad ends with SetSupportedVersion, so for
 * Platform77 the server option is disabled and the file option is forced on, whatever the params
 * said. The test builds a ConnectionParams from the controls, turns it into a command line with
 * the password, and passes it to a server object chosen by m_Version. m_ConnectionState holds the
 * last test result, and an edit in any of the five text boxes resets it to none.
 */
using System;
using System.Windows.Forms;
using GALRIRIX.Common.UI.Dialogs;

namespace GALRIRIX.Interop.Application1C.Core.UI
{
	/// <summary>
	/// frmConnectionString1C - форма для редактирования строки соединения к 1С.
	/// </summary>
	public class frmConnectionString1C : Form
	{
		/// <summary>
		/// Result of the last connection test: none means no test since the last edit, while
		/// Success and Failed are set by CheckConnection.
		/// </summary>
		public enum ConnectionState
		{
			none    = -1,
			Success = 0,
			Failed  = 1
		}
		private System.Windows.Forms.Button btnOk;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Label label6;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.TextBox txt1CName;
		private System.Windows.Forms.TextBox txt1CSrvName;
		private System.Windows.Forms.TextBox txt1CPath;
		private System.Windows.Forms.RadioButton rbFileType1C;
		private System.Windows.Forms.RadioButton rbSrvType1C;
		private System.Windows.Forms.Label label9;
		private System.Windows.Forms.TextBox txtLocalPath;
		private System.Windows.Forms.Button btnSelectPath;
		private System.Windows.Forms.Panel pnlSrvType;
		private System.Windows.Forms.Panel pnlFileType;
		private System.Windows.Forms.Label label10;
		private System.Windows.Forms.TextBox txt1CPassword;
		private System.Windows.Forms.Button btnCheckConnection;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// Chooses the server class and the command-line format in GetNewServerInterface; DataLoad
		/// overwrites this default.
		/// </summary>
		private Version m_Version = Version.r1С80;
		public ConnectionState m_ConnectionState = ConnectionState.none;
		
		public frmConnectionString1C()
		{
			InitializeComponent();
			// Starting with the 8.0 setting enables the server option; checking the file radio
			// afterwards raises CheckedChanged, which disables the children of the server panel.
			SetSupportedVersion(Version.r1С80);
			this.rbFileType1C.Checked = true;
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
		
		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.btnOk = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.label6 = new System.Windows.Forms.Label();
			this.label1 = new System.Windows.Forms.Label();
			this.label5 = new System.Windows.Forms.Label();
			this.panel1 = new System.Windows.Forms.Panel();
			this.btnCheckConnection = new System.Windows.Forms.Button();
			this.txt1CName = new System.Windows.Forms.TextBox();
			this.txt1CSrvName = new System.Windows.Forms.TextBox();
			this.txt1CPath = new System.Windows.Forms.TextBox();
			this.rbFileType1C = new System.Windows.Forms.RadioButton();
			this.rbSrvType1C = new System.Windows.Forms.RadioButton();
			this.label9 = new System.Windows.Forms.Label();
			this.txtLocalPath = new System.Windows.Forms.TextBox();
			this.btnSelectPath = new System.Windows.Forms.Button();
			this.pnlSrvType = new System.Windows.Forms.Panel();
			this.pnlFileType = new System.Windows.Forms.Panel();
			this.label10 = new System.Windows.Forms.Label();
			this.txt1CPassword = new System.Windows.Forms.TextBox();
			this.panel1.SuspendLayout();
			this.pnlSrvType.SuspendLayout();
			this.pnlFileType.SuspendLayout();
			this.SuspendLayout();
			// 
			// btnOk
			// 
			this.btnOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOk.Location = new System.Drawing.Point(399, 3);
			this.btnOk.Name = "btnOk";
			this.btnOk.TabIndex = 0;
			this.btnOk.Text = "Принять";
			this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(489, 3);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 1;
			this.btnCancel.Text = "Отменить";
			// 
			// label6
			// 
			this.label6.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.label6.Location = new System.Drawing.Point(13, 15);
			this.label6.Name = "l1cName";
			this.label6.Size = new System.Drawing.Size(217, 17);
			this.label6.TabIndex = 5;
			this.label6.Text = "Имя пользователя 1С:";
			// 
			// label1
			// 
			this.label1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.label1.Location = new System.Drawing.Point(31, 6);
			this.label1.Name = "l1cSrvName";
			this.label1.Size = new System.Drawing.Size(217, 17);
			this.label1.TabIndex = 3;
			this.label1.Text = "Имя сервера 1С:Предприятия:";
			// 
			// label5
			// 
			this.label5.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.label5.Location = new System.Drawing.Point(31, 32);
			this.label5.Name = "l1CPath";
			this.label5.Size = new System.Drawing.Size(217, 17);
			this.label5.TabIndex = 4;
			this.label5.Text = "Имя информационной базы на сервере:";
			// 
			// panel1
			// 
			this.panel1.Controls.Add(this.btnCheckConnection);
			this.panel1.Controls.Add(this.btnOk);
			this.panel1.Controls.Add(this.btnCancel);
			this.panel1.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.panel1.ForeColor = System.Drawing.SystemColors.ControlText;
			this.panel1.Location = new System.Drawing.Point(0, 194);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(572, 36);
			this.panel1.TabIndex = 6;
			// 
			// btnCheckConnection
			// 
			this.btnCheckConnection.Location = new System.Drawing.Point(16, 3);
			this.btnCheckConnection.Name = "btnCheckConnection";
			this.btnCheckConnection.Size = new System.Drawing.Size(138, 23);
			this.btnCheckConnection.TabIndex = 2;
			this.btnCheckConnection.Text = "Проверить соединение";
			this.btnCheckConnection.Click += new System.EventHandler(this.btnCheckConnection_Click);
			// 
			// txt1CName
			// 
			this.txt1CName.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.txt1CName.Location = new System.Drawing.Point(254, 15);
			this.txt1CName.Name = "txt1CName";
			this.txt1CName.Size = new System.Drawing.Size(310, 20);
			this.txt1CName.TabIndex = 0;
			this.txt1CName.Text = "user1c";
			this.txt1CName.TextChanged += new System.EventHandler(this.txt1CName_TextChanged);
			// 
			// txt1CSrvName
			// 
			this.txt1CSrvName.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.txt1CSrvName.Location = new System.Drawing.Point(254, 4);
			this.txt1CSrvName.Name = "txt1CSrvName";
			this.txt1CSrvName.Size = new System.Drawing.Size(310, 20);
			this.txt1CSrvName.TabIndex = 0;
			this.txt1CSrvName.Text = "s2";
			this.txt1CSrvName.TextChanged += new System.EventHandler(this.txt1CSrvName_TextChanged);
			// 
			// txt1CPath
			// 
			this.txt1CPath.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.txt1CPath.Location = new System.Drawing.Point(254, 30);
			this.txt1CPath.Name = "txt1CPath";
			this.txt1CPath.Size = new System.Drawing.Size(310, 20);
			this.txt1CPath.TabIndex = 1;
			this.txt1CPath.Text = "1Сtest";
			this.txt1CPath.TextChanged += new System.EventHandler(this.txt1CPath_TextChanged);
			// 
			// rbFileType1C
			// 
			this.rbFileType1C.Location = new System.Drawing.Point(16, 64);
			this.rbFileType1C.Name = "rbFileType1C";
			this.rbFileType1C.Size = new System.Drawing.Size(298, 17);
			this.rbFileType1C.TabIndex = 2;
			this.rbFileType1C.Text = "Локальная информационная база";
			this.rbFileType1C.CheckedChanged += new System.EventHandler(this.rbFileType1C_CheckedChanged);
			// 
			// rbSrvType1C
			// 
			this.rbSrvType1C.Location = new System.Drawing.Point(16, 116);
			this.rbSrvType1C.Name = "rbSrvType1C";
			this.rbSrvType1C.Size = new System.Drawing.Size(298, 17);
			this.rbSrvType1C.TabIndex = 4;
			this.rbSrvType1C.Text = "Информационная база на сервере 1С:Предприятия";
			this.rbSrvType1C.CheckedChanged += new System.EventHandler(this.rbSrvType1C_CheckedChanged);
			// 
			// label9
			// 
			this.label9.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.label9.Location = new System.Drawing.Point(31, 11);
			this.label9.Name = "lLocalPath";
			this.label9.Size = new System.Drawing.Size(217, 17);
			this.label9.TabIndex = 2;
			this.label9.Text = "Каталог информационной базы:";
			// 
			// txtLocalPath
			// 
			this.txtLocalPath.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.txtLocalPath.Location = new System.Drawing.Point(254, 9);
			this.txtLocalPath.Name = "txtLocalPath";
			this.txtLocalPath.Size = new System.Drawing.Size(227, 20);
			this.txtLocalPath.TabIndex = 0;
			this.txtLocalPath.Text = "e:\\1cdb";
			this.txtLocalPath.TextChanged += new System.EventHandler(this.txtLocalPath_TextChanged);
			// 
			// btnSelectPath
			// 
			this.btnSelectPath.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.btnSelectPath.Location = new System.Drawing.Point(490, 8);
			this.btnSelectPath.Name = "btnSelectPath";
			this.btnSelectPath.TabIndex = 1;
			this.btnSelectPath.Text = "Выбрать";
			this.btnSelectPath.Click += new System.EventHandler(this.btnSelectPath_Click);
			// 
			// pnlSrvType
			// 
			this.pnlSrvType.Controls.Add(this.txt1CSrvName);
			this.pnlSrvType.Controls.Add(this.txt1CPath);
			this.pnlSrvType.Controls.Add(this.label1);
			this.pnlSrvType.Controls.Add(this.label5);
			this.pnlSrvType.Location = new System.Drawing.Point(0, 138);
			this.pnlSrvType.Name = "pnlSrvType";
			this.pnlSrvType.Size = new System.Drawing.Size(570, 55);
			this.pnlSrvType.TabIndex = 5;
			// 
			// pnlFileType
			// 
			this.pnlFileType.Controls.Add(this.txtLocalPath);
			this.pnlFileType.Controls.Add(this.label9);
			this.pnlFileType.Controls.Add(this.btnSelectPath);
			this.pnlFileType.Location = new System.Drawing.Point(0, 81);
			this.pnlFileType.Name = "pnlFileType";
			this.pnlFileType.Size = new System.Drawing.Size(571, 32);
			this.pnlFileType.TabIndex = 3;
			// 
			// label10
			// 
			this.label10.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.label10.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.label10.Location = new System.Drawing.Point(15, 41);
			this.label10.Name = "l1CPassword";
			this.label10.Size = new System.Drawing.Size(217, 17);
			this.label10.TabIndex = 29;
			this.label10.Text = "Пароль пользователя 1С:";
			// 
			// txt1CPassword
			// 
			this.txt1CPassword.Location = new System.Drawing.Point(254, 41);
			this.txt1CPassword.Name = "txt1CPassword";
			this.txt1CPassword.PasswordChar = '*';
			this.txt1CPassword.Size = new System.Drawing.Size(310, 20);
			this.txt1CPassword.TabIndex = 1;
			this.txt1CPassword.Text = "";
			this.txt1CPassword.TextChanged += new System.EventHandler(this.txt1CPassword_TextChanged);
			// 
			// frmConnectionString1C
			// 
			this.AcceptButton = this.btnOk;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(572, 230);
			this.Controls.Add(this.label10);
			this.Controls.Add(this.txt1CPassword);
			this.Controls.Add(this.pnlFileType);
			this.Controls.Add(this.pnlSrvType);
			this.Controls.Add(this.txt1CName);
			this.Controls.Add(this.panel1);
			this.Controls.Add(this.rbSrvType1C);
			this.Controls.Add(this.rbFileType1C);
			this.Controls.Add(this.label6);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmConnectionString1C";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Параметры подключения к 1С";
			this.panel1.ResumeLayout(false);
			this.pnlSrvType.ResumeLayout(false);
			this.pnlFileType.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		private void rbFileType1C_CheckedChanged(object sender, System.EventArgs e)
		{
			UpdateEnabledState();
		}

		/// <summary>
		/// Both radio handlers call this; the file panel follows the negation of the server radio,
		/// so the children of one panel are enabled and those of the other disabled.
		/// </summary>
		private void UpdateEnabledState() 
		{
			SetPanelEnabledState(pnlFileType, !rbSrvType1C.Checked);
			SetPanelEnabledState(pnlSrvType, rbSrvType1C.Checked);
		}

		private void SetPanelEnabledState(Panel pnl,bool enabled)
		{
			foreach(Control  ctrl in pnl.Controls)
			{
				ctrl.Enabled = enabled;
			}
		}

		/// <summary>
		/// Platform77 gets no server option here: its radio and panel are disabled and the file
		/// radio is checked, while any other version re-enables them. The final UpdateEnabledState
		/// then brings the children of both panels in line with the radios.
		/// </summary>
		private void SetSupportedVersion(Version t1c)
		{
			if (t1c!=Version.Platform77)
			{
				rbSrvType1C.Enabled = true;
				pnlSrvType.Enabled = true;
			}
			else
			{
				rbSrvType1C.Enabled = false;
				rbFileType1C.Checked = true;
				pnlSrvType.Enabled = false;
			}
			UpdateEnabledState();
		}


		private void rbSrvType1C_CheckedChanged(object sender, System.EventArgs e)
		{
			UpdateEnabledState();
		}

		public void DataLoad(ConnectionParams cparams, Version version)
		{
			m_Version = version;
			// Both groups of text boxes are filled whatever the type, so switching type inside the
			// dialog shows the stored values.
			rbSrvType1C.Checked = cparams.IsSrvType;
			rbFileType1C.Checked = !cparams.IsSrvType;
			// srv type
			txt1CName.Text = cparams.UserName1C;
			txt1CPassword.Text = cparams.Password1C;
			txt1CPath.Text = cparams.FileName1C;
			txt1CSrvName.Text = cparams.SrvName1C;
			// file type
			txtLocalPath.Text = cparams.LocalFile1C;
			SetSupportedVersion(m_Version); // makes all settings for supported version
		}

		public void DataSave(ConnectionParams cparams) 
		{
			cparams.IsSrvType = rbSrvType1C.Checked;
			cparams.UserName1C = txt1CName.Text;
			cparams.Password1C = txt1CPassword.Text;
			// Only the fields of the chosen type are written; the other type's fields in cparams
			// keep what they held before.
			if (rbFileType1C.Checked)
			{
				// file type
				cparams.LocalFile1C = txtLocalPath.Text;
			}
			else //srv type
			{ 
				cparams.FileName1C = txt1CPath.Text;
				cparams.SrvName1C = txt1CSrvName.Text;
			}
		}
		public ConnectionParams GetCurrentParams()
		{
			ConnectionParams cp = new ConnectionParams();
			DataSave(cp);
			return cp;
		}

		private void btnSelectPath_Click(object sender, System.EventArgs e)
		{
			using(FolderBrowserDialog folderBrowser = new FolderBrowserDialog()) 
			{
				folderBrowser.Description = "Укажите путь к информационной базе:";
				folderBrowser.ShowNewFolderButton = false;
				if (SafeDialog.Show(this,folderBrowser) == DialogResult.OK) 
				{
					txtLocalPath.Text = folderBrowser.SelectedPath;
				}
			}
		}

		private GALRIRIX.Interop.Application1C.Interfaces.IServer1C GetNewServerInterface(ref string comm_line)
		{
			ConnectionParams cp = GetCurrentParams();
			// comm_line is filled before the switch, so it is set even when no server class
			// matches.
			comm_line = cp.ToStringWithPassword(this.m_Version);
			switch(m_Version)
			{
#pragma warning disable 612,618
				case Version.Platform77:
					return new GALRIRIX.Interop.Application1C.Objects.Server1C();
#pragma warning restore 612,618
				case Version.r1С80:
					return new GALRIRIX.Interop.Application1C.Objects.Server1C_8();
				default:
					return null;
			}
		}
		
		/// <summary>
		/// Initialize returning false marks Failed; returning true disposes the object at once and
		/// marks Success. A TargetInvocationException marks Failed and shows its inner message when
		/// there is one; other exception types are not caught here. The finally block disposes the
		/// object on the failure paths, since only the success branch nulls it first.
		/// </summary>
		private void CheckConnection()
		{
			GALRIRIX.Interop.Application1C.Interfaces.IServer1C p1C = null;
			try
			{
				string comm_line=String.Empty;
				p1C = GetNewServerInterface(ref comm_line);
				if (!p1C.Initialize(comm_line))
				{
					m_ConnectionState = ConnectionState.Failed;
					System.Windows.Forms.MessageBox.Show("Сервер 1С сообщает, что соединение установить нельзя.\r\nПожалуйста, проверьте параметры подключения","Ошибка!",MessageBoxButtons.OK,MessageBoxIcon.Stop);
				}
				else
				{
					p1C.Dispose();
					p1C=null;
					m_ConnectionState = ConnectionState.Success;
					System.Windows.Forms.MessageBox.Show("Cоединение можно успешно установить!","Успех!",MessageBoxButtons.OK,MessageBoxIcon.Information);			
				}
			}
			catch(System.Reflection.TargetInvocationException tie) 
			{
				m_ConnectionState = ConnectionState.Failed;
				if (tie.InnerException != null) 
				{
					System.Windows.Forms.MessageBox.Show(String.Format("Cоединение установить нельзя. Сервер 1С сообщает: \r\n \"{0}\"",tie.InnerException.Message),
						"Ошибка!",MessageBoxButtons.OK,
						MessageBoxIcon.Stop);
				}
				else
				{
					System.Windows.Forms.MessageBox.Show("Сервер 1С сообщает, что соединение установить нельзя.\r\nПожалуйста, проверьте параметры подключения",
						"Ошибка!",
						MessageBoxButtons.OK,
						MessageBoxIcon.Stop);
				}
			}
			finally
			{
				if (p1C != null)
				{
					p1C.Dispose();
					p1C=null;
				}
			}
		}

		//check files - then make a connection
		private void btnCheckConnection_Click(object sender, System.EventArgs e)
		{
			// A local base must have an existing directory before a connection is tried: a missing
			// path only shows a warning and leaves m_ConnectionState as it was. A server base goes
			// straight to the test.
			if ( this.rbFileType1C.Checked ) {
				if (System.IO.Directory.Exists(this.txtLocalPath.Text))
				{
					this.CheckConnection();
				}
				else
				{
					MessageBox.Show(String.Format("Указанный каталог информационной базы не существует\r\n{0}",this.txtLocalPath.Text),"Ошибка!",MessageBoxButtons.OK,MessageBoxIcon.Warning);
				}
			}
			else
			{
				this.CheckConnection();
			}
		}

		private void btnOk_Click(object sender, System.EventArgs e)
		{
		}

		/// <summary>
		/// Each text box resets the state, so a result from an earlier test does not stand for
		/// values edited since.
		/// </summary>
		private void txtLocalPath_TextChanged(object sender, System.EventArgs e)
		{
			m_ConnectionState = ConnectionState.none;
		}

		private void txt1CSrvName_TextChanged(object sender, System.EventArgs e)
		{
			m_ConnectionState = ConnectionState.none;
		}

		private void txt1CPath_TextChanged(object sender, System.EventArgs e)
		{
			m_ConnectionState = ConnectionState.none;
		}

		private void txt1CName_TextChanged(object sender, System.EventArgs e)
		{
			m_ConnectionState = ConnectionState.none;
		}

		private void txt1CPassword_TextChanged(object sender, System.EventArgs e)
		{
			m_ConnectionState = ConnectionState.none;
		}
	}
	

}
