/*
 * Edits a custom post register template's name, RTF file path and note, writing the results back
 * into the register object it was given. The three-argument DataLoad stores that register and the
 * list of existing templates. A register being created with no name yet gets a choice between a
 * new file and copying one, plus a generated unique name; any other register gets a layout that
 * shows its file with an edit link. DataSave trims the fields into the register and, when a file
 * must be created or copied, assigns a fresh path in the custom template folder and leaves the
 * source path in fileNameCopy. Each edit of the name or path reruns validation through the shared
 * ValidationContext.
 */
namespace GALRIRIX.PostRegisters
{
	using System;
	using System.Drawing;
	using System.Collections;
	using System.IO;
	using System.ComponentModel;
	using System.Windows.Forms;
    using GALRIRIX.Common;

	public class CustomPostRegisterProperties : System.Windows.Forms.UserControl
	{
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// Set only by the three-argument DataLoad; Shablon walks it, so name checks need it loaded
		/// first.
		/// </summary>
		private System.Collections.IList listShablon;

		/// <summary>
		/// The register being edited; DataLoad(bool), ValidateControls and lnkSelect_LinkClicked
		/// dereference it unchecked, so it must be set before they run.
		/// </summary>
		public ICustomPostRegister m_OriginalCustomPostRegister;
		GALRIRIX.Common.ValidationContext m_Validator = new ValidationContext();
		public string nameTemplate = string.Empty;
		public string fileNameCopy = string.Empty;
		/// <summary>
		/// True when saving must produce a new copy of a file: set by the radio button, by picking
		/// a different file, or by DataSave when the path differs from the register's.
		/// </summary>
		public bool createFromFile;
        private Label label1;
        private Label createFile;
        private TextBox txtName;
        private TextBox txtFileName;
        private Label labelDescription;
        private RadioButton rbtnCreateNewFile;
        private RadioButton rbtnCreateFromFile;
        private TextBox txtDescription;
        private LinkLabel lnkSelect;
        private LinkLabel linkShablon;

		public CustomPostRegisterProperties()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			m_Validator.Initialize();
		}
		#region Component Designer generated code
		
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
			this.label1 = new System.Windows.Forms.Label();
			this.createFile = new System.Windows.Forms.Label();
			this.txtName = new System.Windows.Forms.TextBox();
			this.txtFileName = new System.Windows.Forms.TextBox();
			this.labelDescription = new System.Windows.Forms.Label();
            this.rbtnCreateNewFile = new RadioButton();
            this.rbtnCreateFromFile = new RadioButton();
            this.lnkSelect = new LinkLabel();
            this.txtDescription = new TextBox();
            this.linkShablon = new LinkLabel();
			this.SuspendLayout();
			// 
			// lblName
			// 
			this.label1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.label1.Location = new System.Drawing.Point(8, 16);
			this.label1.Name = "lblName";
			this.label1.Size = new System.Drawing.Size(136, 16);
			this.label1.TabIndex = 0;
			this.label1.Text = "Наименование шаблона:";
			// 
			// createFile
			// 
			this.createFile.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.createFile.Location = new System.Drawing.Point(8, 46);
			this.createFile.Name = "lblFileName";
			this.createFile.Size = new System.Drawing.Size(88, 12);
			this.createFile.TabIndex = 1;
			this.createFile.Text = "Файл шаблона:";
			// 
			// txtName
			// 
			this.txtName.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.txtName.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.txtName.Location = new System.Drawing.Point(142, 16);
			this.txtName.Name = "txtName";
			this.txtName.Size = new System.Drawing.Size(472, 21);
			this.txtName.TabIndex = 2;
			this.txtName.Text = "";
			this.txtName.TextChanged += new System.EventHandler(this.ControlValidating);
			// 
			// txtFileName
			// 
			this.txtFileName.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.txtFileName.Enabled = false;
			this.txtFileName.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.txtFileName.Location = new System.Drawing.Point(262, 66);
			this.txtFileName.Name = "txtFileName";
			this.txtFileName.Size = new System.Drawing.Size(290, 21);
			this.txtFileName.TabIndex = 3;
			this.txtFileName.Text = "";
			this.txtFileName.TextChanged += new System.EventHandler(this.ControlValidating);
			this.txtFileName.EnabledChanged += new System.EventHandler(this.ControlValidating);
			// 
			// labelDescription
			// 
			this.labelDescription.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.labelDescription.Location = new System.Drawing.Point(8, 96);
			this.labelDescription.Name = "lblDescription";
			this.labelDescription.Size = new System.Drawing.Size(112, 16);
			this.labelDescription.TabIndex = 4;
			this.labelDescription.Text = "Описание шаблона:";
			// 
            // rbtnCreateNewFile
			// 
            this.rbtnCreateNewFile.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.rbtnCreateNewFile.ForeColor = System.Drawing.SystemColors.ControlText;
            this.rbtnCreateNewFile.Location = new System.Drawing.Point(142, 42);
            this.rbtnCreateNewFile.Name = "rbtnCreateNewFile";
            this.rbtnCreateNewFile.Size = new System.Drawing.Size(184, 24);
            this.rbtnCreateNewFile.TabIndex = 7;
            this.rbtnCreateNewFile.Text = "Создать новый файл шаблона";
			// 
			// rbtnCreateFromFile
			// 
			this.rbtnCreateFromFile.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.rbtnCreateFromFile.Location = new System.Drawing.Point(142, 66);
			this.rbtnCreateFromFile.Name = "rbtnCreateFromFile";
			this.rbtnCreateFromFile.Size = new System.Drawing.Size(120, 24);
			this.rbtnCreateFromFile.TabIndex = 8;
			this.rbtnCreateFromFile.Text = "Создать из файла";
			this.rbtnCreateFromFile.CheckedChanged += new EventHandler(rbtnCreateFromFile_CheckedChanged);
			// 
			// lnkSelect
			// 
			this.lnkSelect.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lnkSelect.Enabled = false;
			this.lnkSelect.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.lnkSelect.Location = new System.Drawing.Point(557, 68);
			this.lnkSelect.Name = "lnkSelect";
			this.lnkSelect.Size = new System.Drawing.Size(62, 16);
			this.lnkSelect.TabIndex = 9;
			this.lnkSelect.TabStop = true;
			this.lnkSelect.Text = "Выбрать…";
			this.lnkSelect.LinkClicked += new LinkLabelLinkClickedEventHandler(lnkSelect_LinkClicked);
			// 
			// txtDescription
			// 
			this.txtDescription.AcceptsReturn = true;
			this.txtDescription.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
                | System.Windows.Forms.AnchorStyles.Left) 
                | System.Windows.Forms.AnchorStyles.Right)));
			this.txtDescription.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.txtDescription.Location = new System.Drawing.Point(142, 96);
			this.txtDescription.Multiline = true;
			this.txtDescription.Name = "txtDescription";
			this.txtDescription.ScrollBars = ScrollBars.Both;
			this.txtDescription.Size = new System.Drawing.Size(472, 96);
			this.txtDescription.TabIndex = 10;
			this.txtDescription.Text = "";
			// 
			// linkShablon
			// 
			this.linkShablon.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.linkShablon.Location = new System.Drawing.Point(142, 69);
			this.linkShablon.Name = "lnkChangeTemplate";
			this.linkShablon.Size = new System.Drawing.Size(138, 16);
			this.linkShablon.TabIndex = 11;
			this.linkShablon.TabStop = true;
			this.linkShablon.Text = "Редактировать шаблон…";
			this.linkShablon.Visible = false;
			this.linkShablon.LinkClicked += new LinkLabelLinkClickedEventHandler(linkShablon_LinkClicked);
			// 
			// CustomPostRegisterProperties
			// 
            this.Controls.Add(this.linkShablon);
			this.Controls.Add(this.txtDescription);
			this.Controls.Add(this.lnkSelect);
			this.Controls.Add(this.rbtnCreateFromFile);
			this.Controls.Add(this.rbtnCreateNewFile);
			this.Controls.Add(this.labelDescription);
			this.Controls.Add(this.txtFileName);
			this.Controls.Add(this.txtName);
			this.Controls.Add(this.createFile);
			this.Controls.Add(this.label1);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.Name = "CustomPostRegisterProperties";
			this.Size = new System.Drawing.Size(624, 200);
			this.ResumeLayout(false);

		}
		#endregion
		#endregion

		public void DataLoad(ICustomPostRegister custompostregister, IList listShablon, bool create)
        {
            m_OriginalCustomPostRegister = custompostregister;
            this.listShablon = listShablon;
            DataLoad(create);
        }

		public void DataLoad(bool create)
		{
			// Only a creation whose register still has no name gets the new/copy choice; a named
			// register gets the edit layout even when create is true.
			if (create && (m_OriginalCustomPostRegister.Name == null))
			{
				// This first validation sees an empty name; assigning txtName.Text below fires
				// TextChanged, which validates again with the generated name.
				this.rbtnCreateNewFile.Checked = true;
				m_Validator.StartValidation();
				ValidateControls(m_Validator);

				if (m_OriginalCustomPostRegister.Name == null)
				{
					this.txtName.Text = getNameShablon();
				}

			}
			else
			{
				// Edit layout: hides both radio buttons, shows the edit link, moves the path box
				// and Select link up into the radio row and enables them, then fills the fields
				// from the register.
				this.rbtnCreateFromFile.Visible = this.rbtnCreateNewFile.Visible = false;
				this.linkShablon.Visible = true;
				this.txtFileName.Location = new System.Drawing.Point(142,44);
				this.txtFileName.Size = new Size(396,23);
				this.txtFileName.Enabled = true;
				this.lnkSelect.Location = new System.Drawing.Point(542, 48);
				this.lnkSelect.Enabled = true;
				this.labelDescription.Location = new System.Drawing.Point(8,94);
				this.txtDescription.Location = new System.Drawing.Point(142, 94);
				DataLoad();
			}

		}

		private void DataLoad()
		{
			this.txtName.Text = this.m_OriginalCustomPostRegister.Name;
			this.txtFileName.Text = this.m_OriginalCustomPostRegister.FileName;
			this.txtDescription.Text = this.m_OriginalCustomPostRegister.Note;
		}

		/// <summary>
		/// Tries nameTemplate, then "nameTemplate 1", "nameTemplate 2" and so on until no listed
		/// template has that name; with "T" and "T 1" taken it returns "T 2".
		/// </summary>
		private string getNameShablon()
		{
			string outName = this.nameTemplate;
			int nn = 1;
			while (Shablon(outName))
			{
				outName = String.Format("{0} {1}", this.nameTemplate, nn.ToString());
				nn = nn + 1;
			}
			return outName;
		}

		public void DataSave()
		{
			if (m_OriginalCustomPostRegister != null)
			{
				m_OriginalCustomPostRegister.Name = txtName.Text.Trim();
				// An existing register whose path was edited is treated as a copy from the newly
				// typed path.
				if (m_OriginalCustomPostRegister.FileName != null
					&& m_OriginalCustomPostRegister.FileName != txtFileName.Text)
				{
					fileNameCopy = txtFileName.Text;
					createFromFile = true;
				}
				if (createFromFile)
				{
					fileNameCopy = txtFileName.Text;
				}
				if ((createFromFile) || (rbtnCreateNewFile.Checked))
				{
					// GetTempFileName creates an empty temp file and only its base name is used,
					// so repeated saves get distinct names; name "Act/1" with "tmp5A3.tmp" gives
					// "Act_1_tmp5A3.rtf" in pathCustomTemplate.
					string tmp = Path.GetTempFileName();
					m_OriginalCustomPostRegister.FileName = 
						System.IO.Path.Combine(ReportRtfTemplates.pathCustomTemplate, String.Format("{0}_{1}.rtf", SafeFileName(txtName.Text.Trim()), Path.GetFileNameWithoutExtension(tmp)));
				}
				else
				{
					m_OriginalCustomPostRegister.FileName = txtFileName.Text.Trim();
				}
				m_OriginalCustomPostRegister.Note = txtDescription.Text.Trim();
			}
		}

		/// <summary>
		/// Replaces each character that is invalid in a file name with an underscore, leaving the
		/// rest unchanged.
		/// </summary>
		private static string SafeFileName(string name)
		{
			foreach (char c in Path.GetInvalidFileNameChars())
			{
				name = name.Replace(c, '_');
			}
			return name;
		}

		/// <summary>
		/// Exact, case-sensitive match against each listed template's name; returns at the first
		/// hit.
		/// </summary>
		public bool Shablon(string name)
		{
			foreach (ICustomPostRegister custompostregister in this.listShablon)
			{
				if (String.Equals(custompostregister.Name, name))
				{
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Returns false whenever a register is loaded; only without one does it test whether the
		/// typed path exists.
		/// </summary>
		public bool FileShablon()
		{
			if (m_OriginalCustomPostRegister != null)
			{
				return false;
			}
			return File.Exists(txtFileName.Text);
		}


		public void ValidateControls(GALRIRIX.Common.ValidationContext validator)
		{
			validator.ValidateRequired(txtFileName);
			validator.ValidateRequired(txtName);
            // Skipped when the name equals the register's own, so an unchanged name does not
            // collide with its own entry in the list.
            if (txtName.Text != this.m_OriginalCustomPostRegister.Name)
            {
                validator.ValidateIf(txtName, Shablon(txtName.Text), "Шаблон с таким именем уже существует");
            }
            if (txtFileName.Text != "")
            {
                validator.ValidateIf(txtFileName, !File.Exists(txtFileName.Text), "Такого файла не существует");
            }
		}

		private void ControlValidating(object sender, System.EventArgs e)
		{
			m_Validator.StartValidation();
			ValidateControls(m_Validator);
		}

		private void rbtnCreateFromFile_CheckedChanged(object sender, EventArgs e)
		{
			// The EnabledChanged handler on txtFileName revalidates when this toggles the path
			// box.
			txtFileName.Enabled = lnkSelect.Enabled = rbtnCreateFromFile.Checked;
			createFromFile = rbtnCreateFromFile.Checked;
		}


		private void lnkSelect_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
		{
			OpenFileDialog openFile = new OpenFileDialog();
			openFile.InitialDirectory = ReportRtfTemplates.pathCustomTemplate;
			openFile.DefaultExt = ".rtf";
			openFile.Filter = "Текст в формате RTF(*.rtf)|*.rtf";
			openFile.Multiselect = false;
			
			if (openFile.ShowDialog() == System.Windows.Forms.DialogResult.OK)
			{
				// The picked file becomes both the shown path and the copy source; picking the
				// register's own file cancels copying and re-enables the edit link.
				fileNameCopy = txtFileName.Text = openFile.FileName;
				if (m_OriginalCustomPostRegister.FileName != fileNameCopy)
				{
					createFromFile = true;
					linkShablon.Enabled = false;
				}
				else
				{
					createFromFile = false;
					linkShablon.Enabled = true;
				}
			}			
		}

		private void linkShablon_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
		{
            // Opens the file through the shell only when it exists; otherwise the user gets a
            // warning naming the path.
            if (!File.Exists(txtFileName.Text))
            {
                Alert.Warning(null, String.Format("Не найден файл шаблона {0}", txtFileName.Text));
            }
            else
			WinAPIWrapper.ShellExecute(txtFileName.Text);
		}


		/// <summary>
		/// Lets the host react to the same edits that trigger this control's own revalidation.
		/// </summary>
		public void InitializeValidation(EventHandler handler)
		{
			txtName.TextChanged += handler;
			txtFileName.TextChanged += handler;
			txtFileName.EnabledChanged += handler;
		}

	}
}
