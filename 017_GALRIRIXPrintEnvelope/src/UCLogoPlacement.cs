/*
 * Edits where and how large the logo is printed: an image file path, an alignment (ucAlign), a
 * millimetre position (ucPosition) and a size (ucSize), plus the fill-area, original-size and
 * keep-proportion boxes. DataLoad pulls values from the Settings singleton, reads the image size
 * from the file and the logo area from the envelope metrics. AdjustControls then decides which
 * inputs stay editable and overwrites the locked ones with computed values. Input changes rerun
 * AdjustControls where needed and raise the argument-free ChangeEvent. DataSave writes back only
 * the editable values, and BuildDescriptionText summarises the saved Settings, not the controls.
 */
namespace GALRIRIX.PrintEnvelope
{
using System.ComponentModel;
	using System;
    public class UCLogoPlacement : System.Windows.Forms.UserControl
    {
        private UCAlign ucAlign;
        private UCSize ucSize;
        private UCSize ucPosition;
        private System.Windows.Forms.CheckBox checkOriginalSize;
        private System.Windows.Forms.CheckBox checkKeepProportion;
        private System.Windows.Forms.TextBox txtFileName;
        private System.Windows.Forms.Label lFromFile;
        private System.Windows.Forms.LinkLabel lBrowse;
        private System.Windows.Forms.CheckBox checkFill;
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// Image size in millimetres, set by LoadFromFile; it stays zero until an image has been
        /// read.
        /// </summary>
        private float fullWidth;
        private float fullHeight;
        /// <summary>
        /// Logo area of the current envelope, taken from its metrics in CheckChangeEnvelopeSize.
        /// </summary>
        private float envelopeWidth;
        private float envelopeHeight;
        /// <summary>
        /// The logo area after NormalizeProportion has adjusted it against the image size;
        /// CheckSize uses it for fill with kept proportions.
        /// </summary>
        private float fillW;
        private float fillH;
        /// <summary>
        /// Hold the user's size while size editing is locked, so computed sizes don't replace it;
        /// savedX and savedY do the same for the position.
        /// </summary>
        private float savedSizeWidth;
        private float savedSizeHeight;
        private float savedX;
        private float savedY;

        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.ucAlign = new GALRIRIX.PrintEnvelope.UCAlign();
            this.ucSize = new GALRIRIX.PrintEnvelope.UCSize();
            this.ucPosition = new GALRIRIX.PrintEnvelope.UCSize();
            this.checkOriginalSize = new System.Windows.Forms.CheckBox();
            this.checkKeepProportion = new System.Windows.Forms.CheckBox();
            this.txtFileName = new System.Windows.Forms.TextBox();
            this.lFromFile = new System.Windows.Forms.Label();
            this.lBrowse = new System.Windows.Forms.LinkLabel();
            this.checkFill = new System.Windows.Forms.CheckBox();
            this.SuspendLayout();
            // 
            // ucAlign
            // 
            this.ucAlign.AlignX = GALRIRIX.PrintEnvelope.AlignMode.None;
            this.ucAlign.AlignY = GALRIRIX.PrintEnvelope.AlignMode.None;
            this.ucAlign.Location = new System.Drawing.Point(4, 31);
            this.ucAlign.Name = "ucAlign";
            this.ucAlign.Size = new System.Drawing.Size(236, 88);
            this.ucAlign.TabIndex = 3;
            // 
            // ucSize
            // 
            this.ucSize.Location = new System.Drawing.Point(372, 31);
            this.ucSize.Name = "ucSize";
            this.ucSize.Size = new System.Drawing.Size(124, 88);
            this.ucSize.TabIndex = 5;
            this.ucSize.X = 999F;
            this.ucSize.Y = 999F;
            // 
            // ucPosition
            // 
            this.ucPosition.Location = new System.Drawing.Point(244, 31);
            this.ucPosition.Name = "ucPosition";
            this.ucPosition.Size = new System.Drawing.Size(124, 88);
            this.ucPosition.TabIndex = 4;
            this.ucPosition.X = 999F;
            this.ucPosition.Y = 999F;
            // 
            // checkOriginalSize
            // 
            this.checkOriginalSize.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.checkOriginalSize.Location = new System.Drawing.Point(44, 188);
            this.checkOriginalSize.Name = "checkOriginalSize";
            this.checkOriginalSize.Size = new System.Drawing.Size(404, 20);
            this.checkOriginalSize.TabIndex = 8;
            this.checkOriginalSize.Text = "Сохранять оригинальный размер картинки (999 на 999 мм)";
            this.checkOriginalSize.CheckedChanged += new System.EventHandler(this.checkOriginalSize_CheckedChanged);
            // 
            // checkKeepProportion
            // 
            this.checkKeepProportion.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.checkKeepProportion.Location = new System.Drawing.Point(64, 164);
            this.checkKeepProportion.Name = "checkKeepProportion";
            this.checkKeepProportion.Size = new System.Drawing.Size(384, 20);
            this.checkKeepProportion.TabIndex = 7;
            this.checkKeepProportion.Text = "Сохранять пропорции картинки";
            this.checkKeepProportion.CheckedChanged += new System.EventHandler(this.checkKeepProportion_CheckedChanged);
            // 
            // txtFileName
            // 
            this.txtFileName.Location = new System.Drawing.Point(72, 4);
            this.txtFileName.Name = "txtFileName";
            this.txtFileName.Size = new System.Drawing.Size(359, 20);
            this.txtFileName.TabIndex = 1;
            this.txtFileName.Text = "";
            this.txtFileName.TextChanged += new System.EventHandler(this.txtFileName_TextChanged);
            // 
            // lFromFile
            // 
            this.lFromFile.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lFromFile.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.lFromFile.Location = new System.Drawing.Point(8, 6);
            this.lFromFile.Name = "lFromFile";
            this.lFromFile.Size = new System.Drawing.Size(65, 20);
            this.lFromFile.TabIndex = 0;
            this.lFromFile.Text = "Из файла:";
            this.lFromFile.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lBrowse
            // 
            this.lBrowse.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lBrowse.Location = new System.Drawing.Point(435, 4);
            this.lBrowse.Name = "lBrowse";
            this.lBrowse.Size = new System.Drawing.Size(56, 20);
            this.lBrowse.TabIndex = 2;
            this.lBrowse.TabStop = true;
            this.lBrowse.Text = "Выбрать..";
            this.lBrowse.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lBrowse_LinkClicked);
            
            // 
            // checkFill
            // 
            this.checkFill.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.checkFill.Location = new System.Drawing.Point(44, 140);
            this.checkFill.Name = "checkFill";
            this.checkFill.Size = new System.Drawing.Size(404, 20);
            this.checkFill.TabIndex = 6;
            this.checkFill.Text = "Заполнить всю разрешённую область (999 на 999 мм для конверта DL)";
            this.checkFill.CheckedChanged += new System.EventHandler(this.checkFill_CheckedChanged);
            // 
            // UCLogoPlacement
            // 
            this.Controls.Add(this.txtFileName);
            this.Controls.Add(this.checkFill);
            this.Controls.Add(this.lBrowse);
            this.Controls.Add(this.lFromFile);
            this.Controls.Add(this.checkKeepProportion);
            this.Controls.Add(this.checkOriginalSize);
            this.Controls.Add(this.ucPosition);
            this.Controls.Add(this.ucSize);
            this.Controls.Add(this.ucAlign);
            this.Name = "UCLogoPlacement";
            this.Size = new System.Drawing.Size(500, 224);
            this.ResumeLayout(false);

        }
        #endregion

        /// <summary>
        /// GetSizeDelegate is assigned before InitializeComponent and defaults to the saved
        /// envelope size. As a public field it can be replaced, and every metrics lookup in this
        /// control goes through it.
        /// </summary>
        public UCLogoPlacement()
        {
            this.GetSizeDelegate = new GetEnvelopeSizeDelegate(this.LocalGetSizeDelegate);
            this.InitializeComponent();
            this.ucPosition.Title = "Отступы (мм):";
            this.ucPosition.TitleX = "Слева:";
            this.ucPosition.TitleY = "Сверху:";
            this.ucSize.Title = "Размеры (мм):";
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        private void lBrowse_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            System.Windows.Forms.OpenFileDialog openFile = new System.Windows.Forms.OpenFileDialog();
            // Opens in the Personal folder when no file is set, otherwise in the folder of the
            // current file.
            openFile.InitialDirectory = this.txtFileName.Text == "" ? Environment.GetFolderPath(Environment.SpecialFolder.Personal) : System.IO.Path.GetDirectoryName(this.txtFileName.Text);
            openFile.Filter = "Точечные рисунки (*.bmp)|*.bmp|JPEG (*.jpg)|*.jpg|GIF (*.GIF)|*.gif|PNG (*.PNG)|*.png|Все файлы рисунков|*.bmp;*.jpg;*.gif;*png|Все файлы|*.*";
            // FilterIndex is one-based, so 5 selects the combined picture-files entry.
            openFile.FilterIndex = 5;
            openFile.RestoreDirectory = true;
            openFile.Multiselect = false;
            openFile.ShowHelp = true;
            if (openFile.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                // Assigning the text raises TextChanged, which reloads the image and refreshes the
                // dependent values; a cancelled dialog changes nothing.
                this.txtFileName.Text = openFile.FileName;
            }
        }

        private static void BuildDescriptionTextFromFile(System.Text.StringBuilder res)
        {
            Settings settings = Settings.GetInstance();
            if (settings.ALogoFilename != "")
            {
                res.AppendFormat(" из файла \"{0}\"", settings.ALogoFilename);
            }
        }

        /// <summary>
        /// An axis set to None is described by its numeric offset, otherwise by its alignment. When
        /// both axes are Middle, the method returns after a single centre phrase. The aligned word
        /// is written once, by the first aligned axis, and vertically Left and Right read as top
        /// and bottom. Example: horizontal None with ALogoX = 12 and vertical Right gives the 12 mm
        /// from-left phrase, the joiner, the aligned word and the bottom phrase.
        /// </summary>
        private static void BuildDescriptionTextPresetPosition(System.Text.StringBuilder res)
        {
            Settings settings = Settings.GetInstance();
            if (settings.ALogoAligmnentH == AlignMode.None)
            {
                res.AppendFormat("{0} мм слева", settings.ALogoX);
            }
            else
            {
                res.Append("выравненный ");
                switch (settings.ALogoAligmnentH)
                {
                    case AlignMode.Left: res.Append("влево"); break;
                    case AlignMode.Right: res.Append("вправо"); break;
                    case AlignMode.Middle:
                        res.Append("по центру");
                        if (settings.ALogoAligmnentV == AlignMode.Middle)
                        {
                            return;
                        }
                        break;
                }
            }
            res.Append(" и ");
            if (settings.ALogoAligmnentV == AlignMode.None)
            {
                res.AppendFormat("{0} мм сверху", settings.ALogoY);
            }
            else
            {
                if (settings.ALogoAligmnentH == AlignMode.None)
                {
                    res.Append("выравненный ");
                }
                switch (settings.ALogoAligmnentV)
                {
                    case AlignMode.Right:
                        res.Append("по низу");
                        break;
                    case AlignMode.Middle:
                        res.Append("по центру");
                        break;
                    case AlignMode.Left:
                        res.Append("по верху");
                        break;
                }
            }
        }

        /// <summary>
        /// Fill mode is described by the fill phrase alone, with no position. Otherwise the
        /// position comes first, followed by explicit dimensions unless the image's own size is
        /// used. The file clause is appended in both cases when a file name is saved.
        /// </summary>
        public static string BuildDescriptionText()
        {
            Settings settings = Settings.GetInstance();
            System.Text.StringBuilder res = new System.Text.StringBuilder();
            if (settings.ALogoFill)
            {
                res.Append(settings.ALogoKeepProportion ? "заполнить всю область, сохраняя пропорции картинки" : "заполнить всю область");
            }
            else
            {
                BuildDescriptionTextPresetPosition(res);
                if (! settings.ALogoUseImageSize)
                {
                    res.AppendFormat(", {0} мм шириной и {1} мм высотой", settings.AWidthLogo, settings.AHeightLogo);
                }
            }
            BuildDescriptionTextFromFile(res);
            return res.ToString();
        }

        /// <summary>
        /// Position and size are stored only for enabled fields. Locked fields hold computed
        /// values, so skipping them keeps the user's last manual entries in Settings.
        /// </summary>
        public void DataSave()
		{
            Settings settings = Settings.GetInstance();
            settings.ALogoFilename = this.txtFileName.Text;
            if (this.ucPosition.EnableX) settings.ALogoX = this.ucPosition.X;
            if (this.ucPosition.EnableY) settings.ALogoY = this.ucPosition.Y;
            if (this.ucSize.EnableX) settings.AWidthLogo = this.ucSize.X;
            if (this.ucSize.EnableY) settings.AHeightLogo = this.ucSize.Y;
            settings.ALogoFill = this.checkFill.Checked;
            settings.ALogoUseImageSize = this.checkOriginalSize.Checked;
            settings.ALogoKeepProportion = this.checkKeepProportion.Checked;
            settings.ALogoAligmnentH = this.ucAlign.AlignX;
            settings.ALogoAligmnentV = this.ucAlign.AlignY;
		}

        /// <summary>
        /// Order matters: the envelope area is read before the image, and the image size before the
        /// proportions, because AdjustControls and CheckSize depend on all three. Alignment,
        /// position and size events are hooked only after their values are set, so those
        /// assignments don't reach the handlers. The check box and file name handlers are wired in
        /// InitializeComponent and do fire while loading.
        /// </summary>
        public void DataLoad()
		{
            ucAlign.UseNone();
            Settings settings = Settings.GetInstance();
            this.txtFileName.Text = settings.ALogoFilename;
            this.ucPosition.X = settings.ALogoX;
            this.ucPosition.Y = settings.ALogoY;
            this.ucSize.X = settings.AWidthLogo;
            this.ucSize.Y = settings.AHeightLogo;
            this.checkFill.Checked = settings.ALogoFill;
            this.checkOriginalSize.Checked = settings.ALogoUseImageSize;
            this.checkKeepProportion.Checked = settings.ALogoKeepProportion;
            this.ucAlign.AlignX = settings.ALogoAligmnentH;
            this.ucAlign.AlignY = settings.ALogoAligmnentV;

            this.CheckChangeEnvelopeSize();
            this.ucAlign.ChangeEvent += new UCAlign.ChangeHandler(this.ucAlign_ChangeEvent);
            this.ucPosition.ChangeEvent += new UCSize.ChangeHandler(this.HandleChange);
            this.ucSize.ChangeEvent += new UCSize.ChangeHandler(this.HandleChange);
            this.LoadFromFile();
            this.UpdateCheckKeepProportionText();
            this.AdjustControls();
		}
        
        public delegate void ChangeHandler();
        public event ChangeHandler ChangeEvent;

        private void HandleChange()
        {
            if (ChangeEvent != null)
            {
                ChangeEvent();
            }
        }

        /// <summary>
        /// An alignment change can lock or unlock the position fields, so controls are adjusted
        /// before notifying.
        /// </summary>
        private void ucAlign_ChangeEvent()
        {
            AdjustControls();
            this.HandleChange();
        }

        /// <summary>
        /// An empty path leaves the previous size untouched. Pixels are divided by 3.8 and
        /// truncated, not rounded, to two decimals: 381 px gives 100.263, then 10026, then 100.26
        /// mm. Disposing the image releases the file. Any failure, such as a partially typed path,
        /// turns the label red and keeps the earlier sizes.
        /// </summary>
        private void LoadFromFile()
        {
            if (this.txtFileName.Text != "")
            {
				try
				{
                    using (System.Drawing.Image img = System.Drawing.Image.FromFile(this.txtFileName.Text))
                    {
                        this.fullWidth = ((int) (img.Size.Width / 3.8 * 100.0) / 100.0f);
                        this.fullHeight = ((int) (img.Size.Height / 3.8 * 100.0) / 100.0f);
                        this.checkOriginalSize.Text = string.Format("Сохранять оригинальный размер картинки ({0} на {1} мм)", this.fullWidth, this.fullHeight);
                    }
                    this.checkOriginalSize.ForeColor = System.Drawing.SystemColors.WindowText;
				}
				catch(System.Exception)
				{
                    this.checkOriginalSize.Text = "Сохранять оригинальный размер картинки (не получается загрузить)";
                    this.checkOriginalSize.ForeColor = System.Drawing.Color.Red;
                }
            }
        }

        public delegate EnvelopeSize GetEnvelopeSizeDelegate();
        public GetEnvelopeSizeDelegate GetSizeDelegate;
        
        private EnvelopeSize LocalGetSizeDelegate()
        {
            Settings settings = Settings.GetInstance();
            return settings.AEnvelopeSize;
        }

        private EnvelopeSize GetEnvelopeSize()
        {
            return this.GetSizeDelegate();
        }

        /// <summary>
        /// For a host to call after the envelope size changes: it refreshes the logo area, the
        /// proportional size and the locked fields, but does not raise ChangeEvent itself.
        /// </summary>
        public void OnChangeEnvelopeSize()
        {
            this.CheckChangeEnvelopeSize();
            this.UpdateCheckKeepProportionText();
            this.AdjustControls();
        }

        private void CheckChangeEnvelopeSize()
        {
            Settings settings = Settings.GetInstance();
            EnvelopeSize envelopeSize = this.GetEnvelopeSize();
            EnvelopeMetrics em = GALRIRIX.PrintEnvelope.Factory.Metrics(envelopeSize);
            envelopeWidth = em.LogoAreaWidth;
            envelopeHeight = em.LogoAreaHeight;
            checkFill.Text = string.Format("Заполнить всю доступную область ({0} на {1} мм для конверта {2})", envelopeWidth, envelopeHeight, em.EnvelopeName);
        }

        /// <summary>
        /// Starts from the full logo area and lets NormalizeProportion adjust fillW and fillH by
        /// reference against the image size. The label shows these raw values, while CheckSize
        /// truncates them.
        /// </summary>
        private void UpdateCheckKeepProportionText()
        {
            this.fillW = this.envelopeWidth;
            this.fillH = this.envelopeHeight;
            PrintEnvelopeManager.NormalizeProportion(this.fullWidth, this.fullHeight, ref this.fillW, ref this.fillH);
            checkKeepProportion.Text = string.Format("Сохранять пропорции картинки ({0} на {1} мм)", this.fillW, this.fillH);
        }
        
        /// <summary>
        /// Runs on every edit of the path, so each keystroke retries loading the image.
        /// </summary>
        private void txtFileName_TextChanged(object sender, System.EventArgs e)
        {
            LoadFromFile();
            this.UpdateCheckKeepProportionText();
            this.HandleChange();            
            this.AdjustControls();
        }

        /// <summary>
        /// Fill and original size exclude each other. Unchecking the other box raises its own
        /// CheckedChanged, so one click can run AdjustControls and ChangeEvent twice.
        /// </summary>
        private void checkFill_CheckedChanged(object sender, System.EventArgs e)
        {
            if (this.checkFill.Checked)
            {
                this.checkOriginalSize.Checked = false;
            }
            this.AdjustControls();
            this.HandleChange();
        }


        private void checkOriginalSize_CheckedChanged(object sender, System.EventArgs e)
        {
            if (this.checkOriginalSize.Checked)
            {
                this.checkFill.Checked = false;
            }
            this.AdjustControls();
            this.HandleChange();
        }

        /// <summary>
        /// Acts only on a real transition: locking stores the current size, and unlocking restores
        /// it but skips a stored zero, so a never-saved value doesn't blank the field. CheckSize
        /// runs every time, so locked values follow image or envelope changes.
        /// </summary>
        private void EnableSize(bool enabled)
        {
            if (this.ucSize.Enabled != enabled)
            {
                if (!enabled)
                {
                    this.savedSizeWidth = this.ucSize.X;
                    this.savedSizeHeight = this.ucSize.Y;
                }
                else
                {
                    if (this.savedSizeWidth != 0)
                    {
                        this.ucSize.X = this.savedSizeWidth;
                    }
                    if (this.savedSizeHeight != 0)
                    {
                        this.ucSize.Y = this.savedSizeHeight;
                    }
                }
                this.ucSize.Enabled = enabled;
            }
            this.CheckSize();
        }

        /// <summary>
        /// Only changes a locked size, and AdjustControls locks the size exactly when original size
        /// or fill is checked. Original size copies the image's millimetres. Fill copies the whole
        /// logo area, or with kept proportions copies fillW and fillH truncated to two decimals, so
        /// 63.278 becomes 63.27.
        /// </summary>
        private void CheckSize()
        {
            if (!this.ucSize.Enabled)
            {
                if (this.checkOriginalSize.Checked)
                {
                    this.ucSize.X = this.fullWidth;
                    this.ucSize.Y = this.fullHeight;
                }
                else
                {
                    if (this.checkFill.Checked)
                    {
                        Settings settings = Settings.GetInstance();
                        EnvelopeMetrics em;
                        em = GALRIRIX.PrintEnvelope.Factory.Metrics(this.GetEnvelopeSize());
                        if (!checkKeepProportion.Checked)
                        {
                            this.ucSize.X = em.LogoAreaWidth;
                            this.ucSize.Y = em.LogoAreaHeight;
                        }
                        else
                        {
                            this.ucSize.X = (int) (this.fillW * 100.0f) / 100.0f;
                            this.ucSize.Y = (int) (this.fillH * 100.0f) / 100.0f;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Unlike EnableSize, this restores savedX even when it is zero.
        /// </summary>
        private void EnablePositionX(bool enable)
        {
            if (this.ucPosition.EnableX != enable)
            {
                if (enable)
                {
                    this.ucPosition.X = this.savedX;
                }
                else
                {
                    this.savedX = this.ucPosition.X;
                }
                this.ucPosition.EnableX = enable;
            }
            this.CheckPositionX();
        }

        /// <summary>
        /// Derives a locked X from the alignment and the current ucSize.X, so the size must be
        /// settled first. Left gives x0, Right adds the spare width and Middle adds half of it:
        /// with x0 = 4, an area of 90 and a logo of 30, Right gives 64 and Middle gives 34. None
        /// matches no case and leaves X unchanged.
        /// </summary>
        private void CheckPositionX()
        {
            if (! this.ucPosition.EnableX)
            {
                Settings settings = Settings.GetInstance();
                EnvelopeMetrics em = GALRIRIX.PrintEnvelope.Factory.Metrics(this.GetEnvelopeSize());
                float logoAreaWidth = this.ucSize.X;
                float x0 = 10 - em.l2;
                switch (this.ucAlign.AlignX)
                {
                    case AlignMode.Left: this.ucPosition.X = x0; break;
                    case AlignMode.Right: this.ucPosition.X = x0 + em.LogoAreaWidth - logoAreaWidth; break;
                    case AlignMode.Middle: this.ucPosition.X = x0 + (em.LogoAreaWidth - logoAreaWidth) / 2; break;
                }
            }
        }

        private void EnablePositionY(bool enable)
        {
            if (this.ucPosition.EnableY != enable)
            {
                if (enable)
                {
                    this.ucPosition.Y = this.savedY;
                }
                else
                {
                    this.savedY = this.ucPosition.Y;
                }
                this.ucPosition.EnableY = enable;
            }
            this.CheckPositionY();
        }

        /// <summary>
        /// Mirrors CheckPositionX for the height: Left puts the logo at y0, Right at the far end of
        /// the area and Middle halfway between.
        /// </summary>
        private void CheckPositionY()
        {
            if (! this.ucPosition.EnableY)
            {
                Settings settings = Settings.GetInstance();
                EnvelopeMetrics em = GALRIRIX.PrintEnvelope.Factory.Metrics(this.GetEnvelopeSize());
                float logoAreaHeight = this.ucSize.Y;
                float y0 = em.H - 25 - em.h2 + em.h4;
                switch (this.ucAlign.AlignY)
                {
                    case AlignMode.Left: this.ucPosition.Y = y0; break;
                    case AlignMode.Right: this.ucPosition.Y = y0 + em.LogoAreaHeight - logoAreaHeight; break;
                    case AlignMode.Middle: this.ucPosition.Y = y0 + (em.LogoAreaHeight - logoAreaHeight) / 2; break;
                }
            }
        }

        /// <summary>
        /// Proportion can be toggled only in fill mode, and the size is editable only without fill
        /// or original size. Alignment is disabled for fill without kept proportions, because the
        /// size then equals the whole area and every alignment gives the same origin. An axis
        /// position is editable only when alignment is allowed and set to None. EnableSize runs
        /// first because the position methods read ucSize.
        /// </summary>
        private void AdjustControls()
        {
            this.checkKeepProportion.Enabled = this.checkFill.Checked;
            this.EnableSize(! this.checkOriginalSize.Checked && ! this.checkFill.Checked);
            bool enableUC = ! this.checkFill.Checked || this.checkKeepProportion.Checked;
            this.ucAlign.Enabled = enableUC;
            this.EnablePositionX(enableUC && this.ucAlign.AlignX == AlignMode.None);
            this.EnablePositionY(enableUC && this.ucAlign.AlignY == AlignMode.None);
        }

        private void checkKeepProportion_CheckedChanged(object sender, System.EventArgs e)
        {
            this.AdjustControls();
            this.HandleChange();
        }
    }
}
