/*
 * Implements a wizard step where the user picks an import source type and, for file sources, a
 * file path, toggles import options, and can reuse previously stored import settings. The
 * constructor fills the source-type combo box, reads the stored settings files in the settings
 * directory into a list sorted newest first, and builds one checkbox per option. Choosing a stored
 * entry, typing a path or changing the source type can each end in LoadSettings, which pushes
 * login, path, option states and source type into the controls. The host wizard calls SaveSettings
 * to collect the choices and ValidateNext to block progress when a file source has no existing
 * file. The recent_settings and recent_filename fields carry the chosen stored entry between these
 * events until SaveSettings hands them over.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;

using log4net;

using GALRIRIX.Common;
using System.Drawing;

namespace GALRIRIX.Economic.Import
{
    public class Step_FileName : UserControl
    {
        /// <summary>
        /// Used to record settings files that fail to load.
        /// </summary>
        static readonly ILog log = LogManager.GetLogger(typeof(Step_FileName));

        /// <summary>
        /// Resolves the host through pnl's parent rather than through this control, so it returns
        /// null whenever pnl's parent does not implement IStepAssembly, for example while pnl still
        /// sits inside this control; every caller here checks for null.
        /// </summary>
        protected IStepAssembly StepAssembly
        {
            get
            {
                return pnl.Parent as IStepAssembly;
            }
        }

        #region Constructor & Destructor

        /// <summary>
        /// Shared by all instances; when non-empty, FillInListboxSettings selects the stored entry
        /// whose file_name equals it, or puts it into the path box if no entry matches.
        /// </summary>
        public static string SourceFile = string.Empty;

        /// <summary>
        /// A null settings object leaves the combo box, stored list and option checkboxes empty.
        /// The order matters: FillForm must select a source type before FillRecentSettings, because
        /// that call may set the path text and the TextChanged handler reads the selected type and
        /// m_settings.Possibilities; AddSettingsControls runs last and replaces whatever
        /// gboxSettings holds.
        /// </summary>
        public Step_FileName(SettingsBase settings)
        {
            InitializeComponent();
            m_settings = settings;
            if (m_settings != null)
            {
                FillForm();
                FillRecentSettings();
                AddSettingsControls(gboxSettings, m_settings.options);
            }
        }

        /// <summary>
        /// The components container is never assigned in InitializeComponent, so the base disposal
        /// does the actual work.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion

        /// <summary>
        /// Supplies the source-type possibilities, the option list the checkboxes are built from,
        /// and the concrete type used when stored settings files are loaded.
        /// </summary>
        public SettingsBase m_settings;

        private System.ComponentModel.Container components = null;
        private Label lFilePath;
        private TextBox txtFilePath;
        private Label lSourceType;
        private ComboBox cboxSourceType;
        public Panel pnl;
        private Panel pnlFile;
        private Button btnChooseFile;
        private GroupBox gboxSettings;
        private ListBox lboxStoredSettings;
        private Label lStoredSettings;
        /// <summary>
        /// Stored settings picked from the list or loaded from a file; SaveSettings hands this
        /// object to the caller instead of the one passed in, then clears it.
        /// </summary>
        private SettingsBase recent_settings;
        private LinkLabel lnkLoadSettings;
        private CheckBox cboxSaveSettings;
        private LinkLabel linkHelp;

        /// <summary>
        /// Path of the file recent_settings came from, or of the copy AddCurrentSettings(string)
        /// makes in the settings directory.
        /// </summary>
        private string recent_filename = "";
        /// <summary>
        /// Starts as the executable's directory; DataLoad replaces it and rereads the stored list.
        /// </summary>
        private string SettingsDirectory = Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath);
        private string m_login = "";
        private string m_password = "";

        /// <summary>
        /// Holds RecentSettingsListboxItem entries kept sorted newest first by
        /// RecentSettingsComparer; FillInListboxSettings copies it into the list box.
        /// </summary>
        private ArrayList m_recent_settings = new ArrayList();

        #region Component Designer generated code

        /// <summary>
        /// Besides layout, this wires the control's Enter event to btnMarkColumns_Click, both
        /// DoubleClick and SelectedIndexChanged of the stored list, and leaves linkHelp hidden
        /// until InitHelpLink shows it.
        /// </summary>
        private void InitializeComponent()
        {
            this.lFilePath = new System.Windows.Forms.Label();
            this.txtFilePath = new System.Windows.Forms.TextBox();
            this.lSourceType = new System.Windows.Forms.Label();
            this.cboxSourceType = new System.Windows.Forms.ComboBox();
            this.pnl = new System.Windows.Forms.Panel();
            this.gboxSettings = new System.Windows.Forms.GroupBox();
            this.cboxSaveSettings = new System.Windows.Forms.CheckBox();
            this.lnkLoadSettings = new System.Windows.Forms.LinkLabel();
            this.lboxStoredSettings = new System.Windows.Forms.ListBox();
            this.lStoredSettings = new System.Windows.Forms.Label();
            this.pnlFile = new System.Windows.Forms.Panel();
            this.btnChooseFile = new System.Windows.Forms.Button();
            this.linkHelp = new System.Windows.Forms.LinkLabel();
            this.pnl.SuspendLayout();
            this.gboxSettings.SuspendLayout();
            this.pnlFile.SuspendLayout();
            this.SuspendLayout();
            // 
            // lFilePath
            // 
            this.lFilePath.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lFilePath.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lFilePath.Location = new System.Drawing.Point(16, 4);
            this.lFilePath.Name = "lFilePath";
            this.lFilePath.Size = new System.Drawing.Size(195, 18);
            this.lFilePath.TabIndex = 19;
            this.lFilePath.Text = "Выберите файл для импорта:";
            // 
            // txtFilePath
            // 
            this.txtFilePath.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                | System.Windows.Forms.AnchorStyles.Right)));
            this.txtFilePath.Location = new System.Drawing.Point(32, 24);
            this.txtFilePath.Name = "txtFilePath";
            this.txtFilePath.Size = new System.Drawing.Size(466, 20);
            this.txtFilePath.TabIndex = 18;
            this.txtFilePath.Text = "";
            this.txtFilePath.TextChanged += new System.EventHandler(this.txtFilePath_TextChanged);
            // 
            // lSourceType
            // 
            this.lSourceType.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                | System.Windows.Forms.AnchorStyles.Right)));
            this.lSourceType.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lSourceType.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lSourceType.Location = new System.Drawing.Point(16, 8);
            this.lSourceType.Name = "lSourceType";
            this.lSourceType.Size = new System.Drawing.Size(161, 16);
            this.lSourceType.TabIndex = 24;
            this.lSourceType.Text = "Тип источника:";
            // 
            // cboxSourceType
            // 
            this.cboxSourceType.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                | System.Windows.Forms.AnchorStyles.Right)));
            this.cboxSourceType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboxSourceType.Location = new System.Drawing.Point(32, 24);
            this.cboxSourceType.Name = "cboxSourceType";
            this.cboxSourceType.Size = new System.Drawing.Size(466, 21);
            this.cboxSourceType.TabIndex = 25;
            this.cboxSourceType.SelectionChangeCommitted += new System.EventHandler(this.cboxSourceType_SelectionChangeCommitted);
            // 
            // pnl
            // 
            this.pnl.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                | System.Windows.Forms.AnchorStyles.Left)
                | System.Windows.Forms.AnchorStyles.Right)));
            this.pnl.Controls.Add(this.gboxSettings);
            this.pnl.Controls.Add(this.cboxSaveSettings);
            this.pnl.Controls.Add(this.lnkLoadSettings);
            this.pnl.Controls.Add(this.lboxStoredSettings);
            this.pnl.Controls.Add(this.lStoredSettings);
            this.pnl.Controls.Add(this.pnlFile);
            this.pnl.Controls.Add(this.cboxSourceType);
            this.pnl.Controls.Add(this.lSourceType);
            this.pnl.Location = new System.Drawing.Point(0, 0);
            this.pnl.Name = "pnl";
            this.pnl.Size = new System.Drawing.Size(600, 420);
            this.pnl.TabIndex = 26;
            this.pnl.Resize += new System.EventHandler(this.pnl_Resize);
            // 
            // gboxSettings
            // 
            this.gboxSettings.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                | System.Windows.Forms.AnchorStyles.Right)));
            this.gboxSettings.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.gboxSettings.Location = new System.Drawing.Point(16, 116);
            this.gboxSettings.Name = "gboxSettings";
            this.gboxSettings.Size = new System.Drawing.Size(568, 161);
            this.gboxSettings.TabIndex = 27;
            this.gboxSettings.TabStop = false;
            this.gboxSettings.Text = "Настройки импорта";
            // 
            // cboxSaveSettings
            // 
            this.cboxSaveSettings.Checked = true;
            this.cboxSaveSettings.CheckState = System.Windows.Forms.CheckState.Checked;
            this.cboxSaveSettings.Location = new System.Drawing.Point(16, 281);
            this.cboxSaveSettings.Name = "cboxSaveSettings";
            this.cboxSaveSettings.Size = new System.Drawing.Size(192, 20);
            this.cboxSaveSettings.TabIndex = 33;
            this.cboxSaveSettings.Text = "Сохранять параметры импорта";
            // 
            // lnkLoadSettings
            // 
            this.lnkLoadSettings.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lnkLoadSettings.Location = new System.Drawing.Point(32, 401);
            this.lnkLoadSettings.Name = "lnkLoadSettings";
            this.lnkLoadSettings.Size = new System.Drawing.Size(242, 16);
            this.lnkLoadSettings.TabIndex = 32;
            this.lnkLoadSettings.TabStop = true;
            this.lnkLoadSettings.Text = "Загрузить параметры импорта из файла...";
            this.lnkLoadSettings.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkLoadSettings_LinkClicked);
            // 
            // lboxStoredSettings
            // 
            this.lboxStoredSettings.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                | System.Windows.Forms.AnchorStyles.Left)
                | System.Windows.Forms.AnchorStyles.Right)));
            this.lboxStoredSettings.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lboxStoredSettings.HorizontalScrollbar = true;
            this.lboxStoredSettings.IntegralHeight = false;
            this.lboxStoredSettings.Location = new System.Drawing.Point(32, 328);
            this.lboxStoredSettings.Name = "lboxStoredSettings";
            this.lboxStoredSettings.Size = new System.Drawing.Size(552, 66);
            this.lboxStoredSettings.TabIndex = 30;
            this.lboxStoredSettings.DoubleClick += new System.EventHandler(this.cboxStoredSettings_DoubleClick);
            this.lboxStoredSettings.SelectedIndexChanged += new System.EventHandler(this.cboxStoredSettings_SelectedIndexChanged);
            // 
            // lStoredSettings
            // 
            this.lStoredSettings.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lStoredSettings.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lStoredSettings.Location = new System.Drawing.Point(16, 308);
            this.lStoredSettings.Name = "lStoredSettings";
            this.lStoredSettings.Size = new System.Drawing.Size(432, 23);
            this.lStoredSettings.TabIndex = 29;
            this.lStoredSettings.Text = "Сохранённые параметры импорта:";
            this.lStoredSettings.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // pnlFile
            // 
            this.pnlFile.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                | System.Windows.Forms.AnchorStyles.Right)));
            this.pnlFile.Controls.Add(this.txtFilePath);
            this.pnlFile.Controls.Add(this.lFilePath);
            this.pnlFile.Controls.Add(this.btnChooseFile);
            this.pnlFile.Controls.Add(this.linkHelp);
            this.pnlFile.Location = new System.Drawing.Point(0, 56);
            this.pnlFile.Name = "pnlFile";
            this.pnlFile.Size = new System.Drawing.Size(592, 61);
            this.pnlFile.TabIndex = 26;
            // 
            // btnChooseFile
            // 
            this.btnChooseFile.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnChooseFile.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnChooseFile.Location = new System.Drawing.Point(509, 23);
            this.btnChooseFile.Name = "btnChooseFile";
            this.btnChooseFile.TabIndex = 27;
            this.btnChooseFile.Text = "Выбрать...";
            this.btnChooseFile.Click += new System.EventHandler(this.btnChooseFile_Click);
            // 
            // linkHelp
            // 
            this.linkHelp.AutoSize = true;
            this.linkHelp.Location = new System.Drawing.Point(32, 44);
            this.linkHelp.Name = "linkHelp";
            this.linkHelp.Size = new System.Drawing.Size(72, 17);
            this.linkHelp.TabIndex = 28;
            this.linkHelp.TabStop = true;
            this.linkHelp.Text = "Импорт из 1С";
            this.linkHelp.Visible = false;
            this.linkHelp.Click += new System.EventHandler(this.linkHelp_LinkClicked);
            // 
            // Step_FileName
            // 
            this.Controls.Add(this.pnl);
            this.Name = "Step_FileName";
            this.Size = new System.Drawing.Size(600, 420);
            this.Enter += new System.EventHandler(this.btnMarkColumns_Click);
            this.pnl.ResumeLayout(false);
            this.gboxSettings.ResumeLayout(false);
            this.pnlFile.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion

        /// <summary>
        /// Prepares the step once the wizard hosts it: shows the help link the import settings name.
        /// </summary>
        public void PrepareModule()
        {
            InitHelpLink();
        }

        /// <summary>
        /// Shows the link only when the host exposes a non-empty TextLinkHelp; it never hides a
        /// link that is already visible.
        /// </summary>
        internal void InitHelpLink()
        {
            if (StepAssembly != null && StepAssembly.ImportSettings != null
                && !string.IsNullOrEmpty(StepAssembly.ImportSettings.TextLinkHelp))
            {
                linkHelp.Visible = true;
                linkHelp.Text = StepAssembly.ImportSettings.TextLinkHelp;
            }
        }

        /// <summary>
        /// Returns the user's choices through ref parameters. If a stored entry is pending,
        /// settings and SettingsFileName are replaced by it and its file path, and the entry is
        /// then forgotten, so a later call writes into the object passed in; otherwise
        /// SettingsFileName stays as the caller passed it. Source type, path and the checked state
        /// of each option checkbox are then copied in; options with no matching checkbox keep their
        /// value.
        /// </summary>
        public void SaveSettings(ref SettingsBase settings, ref string SettingsFileName, ref bool saveSettings)
        {
            saveSettings = cboxSaveSettings.Checked;
            if (recent_settings != null)
            {
                settings = recent_settings;
                SettingsFileName = recent_filename;
                recent_settings = null;
                recent_filename = "";
            }
            settings.type = SelectedSourceType;
            settings.file_name = txtFilePath.Text;
            Option option;
            // The foreach cast requires gboxSettings to hold only checkboxes, which
            // AddSettingsControls guarantees by clearing it first; each checkbox is paired with
            // its option through Option.Equals on the Tag.
            foreach (CheckBox cb in gboxSettings.Controls)
            {
                option = settings.options.ListOptions.FirstOrDefault(o => o.Equals((Option)cb.Tag));
                if (option != null)
                    option.Checked = cb.Checked;
            }
        }

        /// <summary>
        /// Setting the path text raises the TextChanged handler, which may switch the source type
        /// to match the file extension and call AddCurrentSettings, which can call LoadSettings
        /// again for a matching stored entry.
        /// </summary>
        public void LoadSettings(SettingsBase settings)
        {
            // The login is taken from the settings passed in.
            m_login = settings.login_name;
            // The password is never taken from stored settings; it is reset each time.
            m_password = "";
            // Shows the file panel for file-based types before the path is filled in; it never
            // hides the panel.
            txtFilePath_TextChanged();
            txtFilePath.Text = settings.file_name;
            Option option;
            foreach (CheckBox cb in gboxSettings.Controls)
            {
                option = settings.options.ListOptions.FirstOrDefault(o => o.Equals((Option)cb.Tag));
                if (option != null)
                    cb.Checked = option.Checked;
            }
            // Applied after the path so that it overrides the extension-based choice made by the
            // TextChanged handler; if no combo item has this type, the selection stays as it was.
            SelectedSourceType = settings.type;
        }

        /// <summary>
        /// Clears the group box and adds one checkbox per option, in list order.
        /// </summary>
        private void AddSettingsControls(GroupBox group_box, OptionsBase options)
        {
            group_box.Controls.Clear();
            for (int i = 0; i < options.ListOptions.Length; i++)
            {
                Option option = options.ListOptions[i];
                CheckBox cb = CreateSettingCheckbox(option, i);
                group_box.Controls.Add(cb);
            }
        }

        private CheckBox CreateSettingCheckbox(Option option, int number)
        {
            CheckBox cb = new CheckBox();
            cb.FlatStyle = FlatStyle.System;
            // Stacks checkboxes 20 pixels apart: options at indexes 0, 1 and 2 land at y = 20, 40
            // and 60.
            cb.Location = new System.Drawing.Point(16, (number + 1) * 20);
            cb.Name = option.Name;
            cb.Checked = option.Checked;
            cb.AutoSize = true;
            cb.TabIndex = number;
            cb.Text = option.Name;
            // The Tag is the only link SaveSettings and LoadSettings use to pair a checkbox with
            // its option.
            cb.Tag = option;

            return cb;
        }

        /// <summary>
        /// Warns and returns false only when the selected spec is a FileTypeSpecification or
        /// derived from it and the path does not name an existing file; File.Exists is false for an
        /// empty path, so an empty box fails as well. Every other source type passes.
        /// </summary>
        public bool ValidateNext()
        {
            if (typeof(FileTypeSpecification).IsAssignableFrom(SelectedTypeSpecification.GetType()))
            {
                string filename = txtFilePath.Text;
                if (!File.Exists(filename))
                {
                    MessageBox.Show("Выберите файл!", "Недостаточно данных", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Switches the settings directory, rebuilds the stored list from it and shows the file
        /// panel.
        /// </summary>
        public void DataLoad(string PathToSettings)
        {
            SettingsDirectory = PathToSettings;
            FillRecentSettings();
            pnlFile.Visible = true;
        }

        // заполнить форму данными
        private void FillForm()
        {
            // список возможных импортов
            cboxSourceType.Items.Clear();
            // Only the first possibility gets selected, because SelectedItem is null only until
            // then; an empty list leaves nothing selected.
            foreach (TypeSpecification ts in m_settings.Possibilities)
            {
                cboxSourceType.Items.Add(ts);
                if (cboxSourceType.SelectedItem == null)
                    cboxSourceType.SelectedItem = ts;
            }
        }

        /// <summary>
        /// The getter returns the type of the selected spec. The setter selects the first item
        /// whose type equals the value; setting SelectedIndex in code does not raise
        /// SelectionChangeCommitted, so it does not clear the path or open the file dialog.
        /// </summary>
        public SourceType SelectedSourceType
        {
            get
            {
                TypeSpecification ts = (TypeSpecification)cboxSourceType.SelectedItem;
                return ts.type;
            }
            set
            {
                for (int i = 0; i < cboxSourceType.Items.Count; i++)
                {
                    if (((TypeSpecification)cboxSourceType.Items[i]).type == value)
                    {
                        cboxSourceType.SelectedIndex = i;
                        break;
                    }
                }
            }
        }

        public TypeSpecification SelectedTypeSpecification
        {
            get
            {
                return (TypeSpecification)cboxSourceType.SelectedItem;
            }
        }

        #region Load From excel sheet

        /// <summary>
        /// Wired to the control's Enter event rather than to a button: entering the step with an
        /// empty path and a file-based type opens the file dialog at once.
        /// </summary>
        private void btnMarkColumns_Click(object sender, EventArgs args)
        {
            if (txtFilePath.Text == "" && SelectedTypeSpecification is FileTypeSpecification)
                BrowseFileName();
        }

        /// <summary>
        /// Выбрать файл
        /// </summary>
        private void btnChooseFile_Click(object sender, EventArgs e)
        {
            if (typeof(FileTypeSpecification).IsAssignableFrom(SelectedTypeSpecification.GetType()))
                BrowseFileName();
        }

        /// <summary>
        /// The overload builds the type filters and returns the 1-based index of the one matching
        /// the current extension; "all files" is always appended last. The initial folder comes
        /// from the current path. A chosen file is written into the path box, which raises the
        /// TextChanged handler.
        /// </summary>
        public void BrowseFileName()
        {
            using (OpenFileDialog dlg = new OpenFileDialog())
            {
                StringBuilder txt = new StringBuilder();
                int index = BrowseFileName(txt);

                txt.Append("Все файлы|*.*");
                dlg.Filter = txt.ToString();
                dlg.FilterIndex = index;

                dlg.InitialDirectory = string.IsNullOrEmpty(txtFilePath.Text) ? string.Empty : Path.GetDirectoryName(txtFilePath.Text) ;
                dlg.Title = "Открыть файл";
                dlg.RestoreDirectory = true;
                dlg.Multiselect = false;
                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    txtFilePath.Text = dlg.FileName;
                }
            }
        }

        /// <summary>
        /// Appends one "description|*.ext|" pair per file-type possibility, skipping pairs already
        /// in the builder, and returns the 1-based position of the pair whose Extension equals the
        /// current extension, or 0 if none does. With an empty path box the extension comes from
        /// the selected spec, which must then be a FileTypeSpecification. Example: possibilities
        /// XLS, CSV and XLS again with the same DialogString, and a path ending ".csv", produce two
        /// filters and return 2.
        /// </summary>
        private int BrowseFileName(StringBuilder txt)
        {
            int current_index = 0;
            int filter_index = 1;
            string current_extension;
            if (txtFilePath.Text == "")
                current_extension = ((FileTypeSpecification)this.SelectedTypeSpecification).Extension;
            else
            {
                string ext = Path.GetExtension(txtFilePath.Text);
                if (ext == null || ext == string.Empty)
                    current_extension = string.Empty;
                else
                    current_extension = ext.Substring(1).ToUpper();
            }
            FileTypeSpecification fst;
            foreach (TypeSpecification ts in m_settings.Possibilities)
            {
                fst = ts as FileTypeSpecification;
                if (fst != null && txt.ToString().IndexOf(string.Format("{0}|*.{1}|", fst.DialogString, fst.Extension.ToLower())) == -1)
                {
                    txt.AppendFormat("{0}|*.{1}|", fst.DialogString, fst.Extension.ToLower());
                    if (current_extension == fst.Extension)
                        current_index = filter_index;
                    filter_index++;
                }
            }
            return current_index;
        }

        #endregion

        /// <summary>
        /// Overload without event arguments, called from LoadSettings.
        /// </summary>
        private void txtFilePath_TextChanged()
        {
            if (typeof(FileTypeSpecification).IsAssignableFrom(SelectedTypeSpecification.GetType()))
                pnlFile.Visible = true;
        }

        /// <summary>
        /// Runs only on a user's choice. Clears the path, which raises the TextChanged handler, and
        /// the stored file name. File-based types show the panel and open the file dialog; types
        /// that are neither file-based nor app1CTypeSpecification hide it; app1CTypeSpecification
        /// types leave it as it is. Finally selects a stored entry matching the new type and path,
        /// if the list shows one.
        /// </summary>
        private void cboxSourceType_SelectionChangeCommitted(object sender, EventArgs e)
        {
            txtFilePath.Clear();
            recent_filename = "";
            if (typeof(FileTypeSpecification).IsAssignableFrom(SelectedTypeSpecification.GetType()))
            {
                pnlFile.Visible = true;
                BrowseFileName();
            }
            else if (!typeof(app1CTypeSpecification).IsAssignableFrom(SelectedTypeSpecification.GetType()))
            {
                pnlFile.Visible = false;
            }
            AddCurrentSettings(txtFilePath.Text, SelectedSourceType);
        }

        /// <summary>
        /// Ловим наличие запрещенных символов
        /// </summary>
        private void txtFilePath_TextChanged(object sender, EventArgs e)
        {
            // Strips every character in the list below from the typed path and writes the result
            // back, for example "C:\data\a?.xls" becomes "C:\data\a.xls"; colons and backslashes
            // are kept.
            StringBuilder sb = new StringBuilder();
            IList<char> forbidden = new List<char>();
            forbidden.Add('/');
            forbidden.Add('?');
            forbidden.Add('*');
            forbidden.Add('\"');
            forbidden.Add('>');
            forbidden.Add('<');
            forbidden.Add('|');
            // The path separator is never stripped ('/' is one where the program runs under Mono).
            forbidden.Remove(Path.DirectorySeparatorChar);
            foreach (char c in txtFilePath.Text)
                if (!forbidden.Contains(c))
                    sb.Append(c);
            txtFilePath.Text = sb.ToString();
            string strFileType;
            FileTypeSpecification fst;
            // For example "report.xls" yields "XLS"; a path with no extension yields an empty
            // string, which matches no possibility.
            if (Path.HasExtension(txtFilePath.Text))
                strFileType = Path.GetExtension(txtFilePath.Text).Substring(1).ToUpper();
            else
                strFileType = "";
            // Switches the combo box to the file type whose Extension equals the typed extension,
            // but only when the current selection is a file type with a different extension; a
            // selected non-file type is left alone.
            foreach (TypeSpecification ts in m_settings.Possibilities)
            {
                fst = ts as FileTypeSpecification;
                if (fst != null && strFileType == fst.Extension)
                {
                    FileTypeSpecification selected = cboxSourceType.SelectedItem as FileTypeSpecification;
                    if (selected != null && selected.Extension != fst.Extension)
                    {
                        // Setting SelectedItem in code does not raise SelectionChangeCommitted, so
                        // the path is not cleared again here.
                        cboxSourceType.SelectedItem = fst;
                        break;
                    }
                }
            }
            // Selects and loads the stored entry for this path and type, if the list shows one.
            AddCurrentSettings(txtFilePath.Text, SelectedSourceType);
        }

        /// <summary>
        /// Registers settings just loaded from settings_filename, which must already be in
        /// recent_settings, as lnkLoadSettings_LinkClicked arranges. If an entry with the same
        /// source file and type exists, its settings object is replaced in memory and reselected.
        /// Otherwise the file is copied into the settings directory under a new name, overwriting
        /// any file with that name, added to the list, the list is re-sorted and redrawn, and the
        /// new entry is selected.
        /// </summary>
        private void AddCurrentSettings(string settings_filename)
        {
            foreach (RecentSettingsListboxItem rsli in m_recent_settings)
                if (rsli.settings.file_name == recent_settings.file_name && rsli.settings.type == recent_settings.type)
                {
                    // заменяем на новые сохраняя название файла
                    rsli.settings = recent_settings;
                    AddCurrentSettings(rsli.settings.file_name, rsli.settings.type);
                    LoadSettings(recent_settings);
                    return;
                }
            // загружаем файл с новыми настройками
            recent_filename = CreateNewSettingsFileName();
            File.Copy(settings_filename, recent_filename, true);

            RecentSettingsListboxItem rsli_new = new RecentSettingsListboxItem(
                recent_settings, recent_filename, new FileInfo(recent_filename).LastAccessTimeUtc);
            m_recent_settings.Add(rsli_new);
            m_recent_settings.Sort(new RecentSettingsComparer());
            FillInListboxSettings();
            AddCurrentSettings(rsli_new.settings.file_name, rsli_new.settings.type);
        }

        /// <summary>
        /// Selects the first entry with this type and file name that the list box contains, records
        /// its path and loads it; with no match nothing changes. Setting SelectedItem also raises
        /// SelectedIndexChanged, which loads the same entry.
        /// </summary>
        private void AddCurrentSettings(string filename, SourceType st)
        {
            foreach (RecentSettingsListboxItem rsli in m_recent_settings)
            {
                if (rsli.settings.type == st && rsli.settings.file_name == filename)
                {
                    if (lboxStoredSettings.Items.Contains(rsli))
                    {
                        lboxStoredSettings.SelectedItem = rsli;
                        recent_filename = rsli.path;
                        LoadSettings(rsli.settings);
                        break;
                    }
                }
            }
        }

        // создать имя file_name
        public string CreateNewSettingsFileName()
        {
            // The base name is day-month-year_hour-minute-second, with "hh" giving hours on a
            // 12-hour clock, followed by the settings suffix.
            string s = DateTime.Now.ToString("dd-MM-yyyy_hh-mm-ss");
            string s1 = string.Format("{0}{1}", s, RecentSettingsListboxItem.UnfinishedFileName);
            string fn = Path.Combine(SettingsDirectory, s1);
            if (!File.Exists(fn))
                return fn;
            int i;
            // If the base name is taken, tries numbered names _0 to _9; if all ten exist, it
            // returns the _9 name even though that file exists.
            for (i = 0; i < 10; i++)
            {
                s1 = String.Format("{0}_{1}{2}", s, i, RecentSettingsListboxItem.UnfinishedFileName);
                fn = Path.Combine(SettingsDirectory, s1);
                if (!File.Exists(fn))
                    return fn;
            }
            return fn;
        }

        // заполнить список последних настроек

        public void FillRecentSettings()
        {
            // получаем список настроек
            string[] fn = Directory.GetFiles(SettingsDirectory, "*.import.settings.xml");
            // Rebuilds the list from scratch: each matching file in the settings directory is
            // loaded as m_settings' concrete type; files that throw are logged and skipped, and so
            // are loads that return null.
            m_recent_settings.Clear();
            SettingsBase fs;
            string er_title;
            foreach (string fsfn in fn)
            {
                fs = null;
                try
                {
                    fs = SettingsBase.Load(fsfn, m_settings.GetType());
                }
                catch (Exception exc)
                {
                    er_title = string.Format(@"can not load settings from file ""{0}""", fsfn);
                    log.Error(er_title, exc);
                }

                if (fs != null)
                {
                    // An entry's last write time in UTC orders it in the list.
                    m_recent_settings.Add(new RecentSettingsListboxItem(fs, fsfn, new FileInfo(fsfn).LastWriteTimeUtc));
                }
            }
            m_recent_settings.Sort(new RecentSettingsComparer());
            FillInListboxSettings();
        }

        /// <summary>
        /// Orders entries newest first: Compare returns the sign of y's ticks minus x's, so when x
        /// is older the result is +1 and x sorts after y. Math.Sign keeps the long difference from
        /// being truncated to an int.
        /// </summary>
        class RecentSettingsComparer : IComparer
        {
            public int Compare(object x, object y)
            {
                RecentSettingsListboxItem rsx = (RecentSettingsListboxItem)x;
                RecentSettingsListboxItem rsy = (RecentSettingsListboxItem)y;
                return Math.Sign(rsy.lastUsed.Ticks - rsx.lastUsed.Ticks);
            }
        }

        /// <summary>
        /// Pairs a settings object with its file path and last-used time; ToString is the text the
        /// list box shows.
        /// </summary>
        public class RecentSettingsListboxItem
        {
            internal string path;
            internal SettingsBase settings;
            /// <summary>
            /// Only the two-argument constructor keeps this local construction time; the other sets
            /// a caller-supplied time.
            /// </summary>
            internal DateTime lastUsed = DateTime.Now;
            /// <summary>
            /// Number of tabs written after the first and second title segments;
            /// calculateTabsForRecentUsedFiles.Use sets them so the columns line up.
            /// </summary>
            internal int extraTabsForColumn1 = 1;
            internal int extraTabsForColumn3 = 1;
            /// <summary>
            /// Suffix used for new settings file names and in the filter of the load dialog.
            /// </summary>
            public const string UnfinishedFileName = ".import.settings.xml";
            public RecentSettingsListboxItem(SettingsBase s, string p)
            {
                settings = s;
                this.path = p;
            }
            public RecentSettingsListboxItem(SettingsBase s, string p, DateTime lastUsed)
            {
                settings = s;
                this.path = p;
                this.lastUsed = lastUsed;
            }
            /// <summary>
            /// Treats the title as three tab-separated segments and replaces the first and second
            /// tab with the item's extra tab counts. Example: "A\tB\tC" with counts 2 and 1 gives
            /// "A\t\tB\tC". A title with fewer than two tabs is returned unchanged.
            /// </summary>
            public override string ToString()
            {
                string title = settings.TitleForRecentUsedList;

                int pos1 = title.IndexOf('\t');
                int pos2 = title.IndexOf('\t', pos1 + 1);
                if (pos2 != -1)
                {
                    // дополняем первую и третью колонку до одной и той же ширины
                    StringBuilder sb = new StringBuilder(title.Substring(0, pos1));
                    for (int i = 0; i < extraTabsForColumn1; i++)
                    {
                        sb.Append("\t");
                    }
                    sb.Append(title.Substring(pos1 + 1, pos2 - pos1 - 1));
                    for (int i = 0; i < extraTabsForColumn3; i++)
                    {
                        sb.Append("\t");
                    }
                    sb.Append(title.Substring(pos2 + 1));
                    return sb.ToString();
                }
                else
                {
                    return title;
                }
            }
        }

        // создать то, что будет выводиться на форме
        private void FillInListboxSettings()
        {
            // Remembers the previous selection by reference before clearing the list. Tab counts
            // are computed before items are added, so their text is already aligned. Each
            // selection raises SelectedIndexChanged and loads that entry; when several entries
            // match, the last one in list order stays selected.
            RecentSettingsListboxItem selected = lboxStoredSettings.SelectedItem as RecentSettingsListboxItem;
            lboxStoredSettings.Items.Clear();
            calculateTabsForRecentUsedFiles.Use(lboxStoredSettings.CreateGraphics(), lboxStoredSettings.Font, m_recent_settings);
            foreach (RecentSettingsListboxItem rsli in m_recent_settings)
            {
                lboxStoredSettings.Items.Add(rsli);
                if (rsli == selected || rsli.settings.file_name == SourceFile)
                {
                    lboxStoredSettings.SelectedItem = rsli;
                }
            }
            // With no entry selected, a non-empty SourceFile goes into the path box, which raises
            // the TextChanged handler.
            if (lboxStoredSettings.SelectedItem == null)
            {
                // если выделенный не был найден
                if (SourceFile != string.Empty)
                {
                    txtFilePath.Text = SourceFile;
                }
            }
        }

        /// <summary>
        /// Aligns list columns. Use stores the graphics and font in static fields that
        /// calculateTabs reads, so it must run first. Each item's first and second segments are
        /// measured in tab widths, the maximum over all items is taken, and each item gets maximum
        /// − own + 1 tabs. Example: with a 20-pixel tab, segments of 30 and 70 pixels need 2 and 4
        /// tabs; the maximum is 4, so they get 3 and 1 extra tabs.
        /// </summary>
        private class calculateTabsForRecentUsedFiles
        {
            private static Graphics gfx;
            private static Font font;

            public static void Use(Graphics gfx, Font font, IList settingsList)
            {
                calculateTabsForRecentUsedFiles.gfx = gfx;
                calculateTabsForRecentUsedFiles.font = font;

                int extraTabsForColumn1_max = 1, extraTabsForColumn3_max = 1;
                int extraTabsForColumn1_new, extraTabsForColumn3_new;
                foreach (RecentSettingsListboxItem rsli in settingsList)
                {
                    // Resetting to one tab first matters because calculateTabs measures ToString
                    // output, which already contains the current extra tabs.
                    rsli.extraTabsForColumn1 = 1;
                    rsli.extraTabsForColumn3 = 1;
                }
                // определяем, сколько доп. табуляций нам нужно
                foreach (RecentSettingsListboxItem rsli in settingsList)
                {
                    calculateTabs(rsli, out extraTabsForColumn1_new, out extraTabsForColumn3_new);
                    if (extraTabsForColumn1_new > extraTabsForColumn1_max)
                        extraTabsForColumn1_max = extraTabsForColumn1_new;

                    if (extraTabsForColumn3_new > extraTabsForColumn3_max)
                        extraTabsForColumn3_max = extraTabsForColumn3_new;
                }
                foreach (RecentSettingsListboxItem rsli in settingsList)
                {
                    calculateTabs(rsli, out extraTabsForColumn1_new, out extraTabsForColumn3_new);
                    rsli.extraTabsForColumn1 = extraTabsForColumn1_max - extraTabsForColumn1_new + 1;
                    rsli.extraTabsForColumn3 = extraTabsForColumn3_max - extraTabsForColumn3_new + 1;
                }
            }

            /// <summary>
            /// Splits the item's text at its first two tabs, so every title must contain at least
            /// two. It measures the first and second segments with MeasureCharacterRanges inside a
            /// rectangle sized by MeasureString, and divides each width by the width of a single
            /// tab, rounded up to whole pixels; each result is rounded up to whole tabs.
            /// </summary>
            private static void calculateTabs(RecentSettingsListboxItem rsli, out int extraTabsForColumn1, out int extraTabsForColumn3)
            {
                string text = rsli.ToString();
                int firstTabPos = text.IndexOf('\t');
                int secondTabPos = text.IndexOf('\t', firstTabPos + 1);

                string colunm1 = text.Substring(0, firstTabPos);
                string colunm3 = text.Substring(firstTabPos + 1, secondTabPos - firstTabPos - 1);

                StringFormat sf = new StringFormat();
                CharacterRange[] ranges = new CharacterRange[1] { new CharacterRange(0, colunm1.Length) };
                sf.SetMeasurableCharacterRanges(ranges);
                RectangleF rect = new RectangleF(new PointF(0, 0), gfx.MeasureString(colunm1, font));
                Region[] rects = gfx.MeasureCharacterRanges(colunm1, font, rect, sf);
                RectangleF resultUsedInColumn1 = rects[0].GetBounds(gfx);
                float column1Width = resultUsedInColumn1.Width;

                ranges[0] = new CharacterRange(0, colunm3.Length);
                sf.SetMeasurableCharacterRanges(ranges);
                rect = new RectangleF(new PointF(0, 0), gfx.MeasureString(colunm3, font));
                rects = gfx.MeasureCharacterRanges(colunm3, font, rect, sf);
                float column3Width = rects[0].GetBounds(gfx).Width;

                int tabOutputSize = (int)Math.Ceiling((float)gfx.MeasureString("\t", font).Width);

                extraTabsForColumn1 = (int)Math.Ceiling(column1Width / tabOutputSize);
                extraTabsForColumn3 = (int)Math.Ceiling((float)column3Width / tabOutputSize);
            }
        }

        // показать настройки
        private void cboxStoredSettings_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Fires for programmatic selections from FillInListboxSettings and AddCurrentSettings
            // too; any change replaces the pending stored entry and loads it, and clearing the
            // selection forgets it.
            RecentSettingsListboxItem rsli = lboxStoredSettings.SelectedItem as RecentSettingsListboxItem;
            recent_settings = null;
            recent_filename = "";
            if (rsli != null && rsli.settings != null)
            {
                recent_settings = rsli.settings;
                recent_filename = rsli.path;
                LoadSettings(recent_settings);
            }
        }

        // при двойном щелчке на настройке
        private void cboxStoredSettings_DoubleClick(object sender, EventArgs e)
        {
            RecentSettingsListboxItem rsli = lboxStoredSettings.SelectedItem as RecentSettingsListboxItem;
            recent_settings = null;
            recent_filename = "";
            if (rsli != null && rsli.settings != null)
            {
                recent_settings = rsli.settings;
                recent_filename = rsli.path;
                LoadSettings(recent_settings);
            }
            // Double-click also advances the wizard. The list box sits in pnl, so pnl's parent
            // must be a WizardBase or the cast throws.
            ListBox lb = (ListBox)sender;
            GALRIRIX.Common.UI.Dialogs.WizardBase w = (GALRIRIX.Common.UI.Dialogs.WizardBase)lb.Parent.Parent;
            w.m_ButtonNext.PerformClick();
        }

        // только при изменении размера формы
        private void pnl_Resize(object sender, EventArgs e)
        {
            // Stretches the list box down to the top of the bottom-anchored link and keeps its
            // width. For example, a list top of 328 and a link top of 401 give a height of 73.
            lboxStoredSettings.Size = new System.Drawing.Size(lboxStoredSettings.Width, lnkLoadSettings.Top - lboxStoredSettings.Top);
        }

        // при щелчке на ссылке "загрузить настройку из файла"
        private void lnkLoadSettings_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            using (OpenFileDialog openDialog = new OpenFileDialog())
            {
                openDialog.Filter = string.Format("Настройки импорта контрагентов|*{0}|Все файлы|*.*", RecentSettingsListboxItem.UnfinishedFileName);
                openDialog.InitialDirectory = SettingsDirectory;
                openDialog.Title = "Открыть файл c настройками импорта контрагентов";
                openDialog.RestoreDirectory = true;
                openDialog.Multiselect = false;
                if (openDialog.ShowDialog() == DialogResult.OK)
                {
                    string fileName = openDialog.FileName;
                    try
                    {
                        // If loading throws, this assignment never happens, so any earlier pending
                        // entry is kept.
                        recent_settings = SettingsBase.Load(fileName, m_settings.GetType());
                    }
                    catch (Exception exc)
                    {
                        string er_title = string.Format("Не могу прочитать файл с настройками импорта контрагентов\r\n{0}", fileName);
                        log.Error(er_title, exc);
                        Alert.Error(this, er_title, exc);
                        return;
                    }
                    // A path already entered overrides the file name stored in the loaded
                    // settings, and the loaded column list is emptied before the settings are
                    // applied and registered.
                    if (txtFilePath.Text.Length != 0)
                        recent_settings.file_name = txtFilePath.Text;
                    recent_settings.columns = new ArrayList();
                    LoadSettings(recent_settings);
                    AddCurrentSettings(fileName);
                }
            }
        }

        /// <summary>
        /// Runs the host's CmdLinkHelp with Process.Start only when it is non-empty; nothing
        /// happens without a host.
        /// </summary>
        private void linkHelp_LinkClicked(object sender, EventArgs e)
        {
            if (StepAssembly != null && StepAssembly.ImportSettings != null
                && !string.IsNullOrEmpty(StepAssembly.ImportSettings.CmdLinkHelp))
                System.Diagnostics.Process.Start(StepAssembly.ImportSettings.CmdLinkHelp);
        } // linkHelp_LinkClicked
    }
}
