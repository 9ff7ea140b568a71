/*
 * Edits the background image of the page currently shown in an IView. Attach stores the view and
 * an images folder, subscribes to the current page's OnChange and fills the text box from the
 * page. The text box holds a file name relative to that folder. Each edit writes the name back to
 * the page and loads the matching file into the view's CurrentImage, or sets it to null when no
 * such file exists. The choose link copies a picked file into the folder and then sets the text
 * box, so it follows the same path, while undoMode keeps page-to-box refreshes from writing back.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using GALRIRIX.Common;

namespace GALRIRIX.PrintEnvelope.CustomBlank.UI
{
    public class PageImage : UserControl
    {
        private Container components = null;
        private Label lImage;
        private TextBox txtPath;
        /// <summary>
        /// Path of the image on disk: the images folder joined with the typed name, e.g. folder
        /// "images" and text "logo.png" give "images\logo.png"; an empty text gives just the
        /// folder, which File.Exists reports as missing.
        /// </summary>
        private string _FullImageFileName => Path.Combine(_ImagesPath, txtPath.Text);
        private string _ImagesPath = string.Empty;
        private LinkLabel linkChooseFile;
        private IView _Blank;
        /// <summary>
        /// True only while UpdateView copies the page's path into txtPath, so the TextChanged
        /// handler this raises does not write the same value back to the page.
        /// </summary>
        bool undoMode;
        public PageImage()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Освободить все используемые ресурсы.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Код, автоматически созданный конструктором компонентов

        /// <summary>
        /// Обязательный метод для поддержки конструктора - не изменяйте
        /// содержимое данного метода при помощи редактора кода.
        /// </summary>
        private void InitializeComponent()
        {
            this.lImage = new System.Windows.Forms.Label();
            this.txtPath = new System.Windows.Forms.TextBox();
            this.linkChooseFile = new System.Windows.Forms.LinkLabel();
            this.SuspendLayout();
            // 
            // lImage
            // 
            this.lImage.AutoSize = true;
            this.lImage.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lImage.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lImage.Location = new System.Drawing.Point(4, 6);
            this.lImage.Name = "lImage";
            this.lImage.Size = new System.Drawing.Size(102, 16);
            this.lImage.TabIndex = 0;
            this.lImage.Text = "Фоновый рисунок:";
            this.lImage.Click += new System.EventHandler(this.lImage_Click);
            // 
            // txtPath
            // 
            this.txtPath.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Left)
            | AnchorStyles.Right));
            this.txtPath.Location = new System.Drawing.Point(108, 4);
            this.txtPath.Name = "txtPath";
            this.txtPath.Size = new System.Drawing.Size(128, 20);
            this.txtPath.TabIndex = 1;
            this.txtPath.Text = "";
            this.txtPath.TextChanged += new System.EventHandler(this.txtPath_TextChanged);
            // 
            // linkChooseFile
            // 
            this.linkChooseFile.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Right)));
            this.linkChooseFile.AutoSize = true;
            this.linkChooseFile.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.linkChooseFile.Location = new System.Drawing.Point(240, 8);
            this.linkChooseFile.Name = "linkChooseFile";
            this.linkChooseFile.Size = new System.Drawing.Size(50, 16);
            this.linkChooseFile.TabIndex = 2;
            this.linkChooseFile.TabStop = true;
            this.linkChooseFile.Text = "Выбрать";
            this.linkChooseFile.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkChooseFile_LinkClick);
            // 
            // PageImage
            // 
            this.Controls.Add(this.linkChooseFile);
            this.Controls.Add(this.txtPath);
            this.Controls.Add(this.lImage);
            this.Name = "PageImage";
            this.Size = new System.Drawing.Size(292, 28);
            this.Load += new System.EventHandler(this.PageImage_Load);
            this.ResumeLayout(false);
        }
        #endregion
        /// <summary>
        /// Set page for editing
        /// </summary>
        public void Attach(IView blank, string imagesPath)
        {
            _ImagesPath = imagesPath;
            _Blank = blank;
            // Edits to the page raise OnChange, which refreshes the box and the image through
            // UpdateView.
            _Blank.CurrentPage.OnChange += OnChange;
            UpdateView();
            this.Enabled = true;
        }

        private void OnChange(object sender, EventArgs e)
        {
            UpdateView();
        }

        private void UpdateView()
        {
            undoMode = true;
            txtPath.Text = _Blank.CurrentPage.BackgroundImagePath;
            undoMode = false;
            if (File.Exists(_FullImageFileName))
                _Blank.CurrentImage = FileUtils.LoadImageFromFile(_FullImageFileName);
            else
                _Blank.CurrentImage = null;
        }

        /// <summary>
        /// Update control availability
        /// </summary>
        private void PageImage_Load(object sender, EventArgs e)
        {
            // DesignMode is checked so the control stays usable on the designer surface; at run
            // time it is disabled until Attach has supplied a view.
            if (DesignMode == false)
                this.Enabled = _Blank != null;
        }

        private void txtPath_TextChanged(object sender, EventArgs e)
        {
            if (undoMode == true) return;
            _Blank.CurrentPage.BackgroundImagePath = txtPath.Text;
            if (File.Exists(_FullImageFileName))
                _Blank.CurrentImage = FileUtils.LoadImageFromFile(_FullImageFileName);
            else
                _Blank.CurrentImage = null;
        }

        private void linkChooseFile_LinkClick(object sender, LinkLabelLinkClickedEventArgs e)
        {
            using (OpenFileDialog dlg = new OpenFileDialog())
            {
                dlg.Filter = "Точечные рисунки (*.bmp)|*.bmp|" +
                                      "JPEG (*.jpg)|*.jpg|" +
                                      "GIF (*.GIF)|*.gif|" +
                                      "PNG (*.PNG)|*.png|" +
                                      "Все файлы рисунков|*.bmp;*.jpg;*.gif;*png|" +
                                      "Все файлы|*.*";
                // FilterIndex is 1-based, so 5 preselects the combined image-file entry of the
                // filter list.
                dlg.FilterIndex = 5;
                dlg.Title = "Выбрать рисунок";
                dlg.RestoreDirectory = true;
                dlg.Multiselect = false;
                dlg.InitialDirectory = Environment.GetFolderPath(System.Environment.SpecialFolder.MyPictures);
                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    string shortName = Path.GetFileName(dlg.FileName),
                           fullNameInArchive = Path.Combine(_ImagesPath, shortName);
                    // A same-named file in the folder that is not the picked file itself triggers
                    // a Yes/No/Cancel prompt: Cancel leaves everything unchanged, Yes deletes the
                    // old file so the copy below replaces it, and No keeps the existing file and
                    // just uses its name; case and surrounding spaces are ignored in the
                    // comparison, so picking a file straight from the folder skips the prompt.
                    if (File.Exists(fullNameInArchive))
                    {
                        if (fullNameInArchive.ToLower().Trim() != dlg.FileName.ToLower().Trim())
                        {
                            string mes = $"Файл c именем \"{shortName}\"\r\n уже существует в папке \"{_ImagesPath}\",\r\n хотите заменить его новым?";
                            DialogResult dr = MessageBox.Show(this, mes, "Предупреждение", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning);
                            switch (dr)
                            {
                                case DialogResult.Cancel:
                                    return;
                                case DialogResult.Yes:
                                    File.Delete(fullNameInArchive);
                                    break;
                            }
                        }
                    }
                    // Copies only when no file of that name remains, so after No, or when the
                    // picked file already lives in the folder, nothing is copied.
                    if (!File.Exists(fullNameInArchive))
                        File.Copy(dlg.FileName, fullNameInArchive);
                    // Setting the text raises TextChanged, which stores the name in the page and
                    // loads the image.
                    txtPath.Text = shortName;
                }
            }
        }
        // =======================================================================
        // Validation
        // =======================================================================
        public void InitializeValidation(EventHandler handler)
        {
            // Adds the caller's handler to the same TextChanged event; it runs after
            // txtPath_TextChanged, which was subscribed first, so the page already holds the new
            // name.
            txtPath.TextChanged += handler;
        }

        public void ValidateControls(ValidationContext validator)
        {
            // An empty name counts as no background; otherwise the missing-file condition is
            // handed to validator.ValidateIf for txtPath, with the folder named in the message.
            if (txtPath.TextLength > 0)
            {
                validator.ValidateIf(txtPath, !File.Exists(_FullImageFileName), "Файл с таким именем не существует в " + _ImagesPath);
            }
        }

        private void lImage_Click(object sender, EventArgs e)
        {

        }
    }
}
