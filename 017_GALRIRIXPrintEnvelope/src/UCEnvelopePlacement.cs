/*
 * Edits how an envelope is placed on the sheet: alignment through a UCAlign, a millimetre shift
 * through a UCSize, and check boxes for double-sided handling, transposing, reversed sheet order,
 * and one box that disables the alignment, shift and transpose inputs. Every input change is
 * funnelled into a single argument-free ChangeEvent, so a host re-reads the properties after each
 * notification. DataLoad fills the controls from the Settings singleton and DataSave writes them
 * back. The static BuildDescriptionText turns the same values into a readable summary without
 * touching any control.
 */
namespace GALRIRIX.PrintEnvelope
{
	using System;
	using System.ComponentModel;
    public class UCEnvelopePlacement : System.Windows.Forms.UserControl
    {
        private UCAlign ucAlign;
        private UCSize ucSize;
        private System.Windows.Forms.CheckBox checkEvenOdd;
        private System.Windows.Forms.CheckBox checkTranspose;
        private System.Windows.Forms.CheckBox checkPrintSomeEnv;
        private System.ComponentModel.Container components = null;

        public float X
        {
            get { return this.ucSize.X; }
            set { this.ucSize.X = value; }
        }
        public float Y
        {
            get { return this.ucSize.Y; }
            set { this.ucSize.Y = value; }
        }
        public AlignMode AlignX
        {
            get { return this.ucAlign.AlignX; }
            set { this.ucAlign.AlignX = value; }
        }
        public AlignMode AlignY
        {
            get { return this.ucAlign.AlignY; }
            set { this.ucAlign.AlignY = value; }
        }
        public bool EvenOdd
        {
            get { return this.checkEvenOdd.Checked; }
            set { this.checkEvenOdd.Checked = value; }
        }
        public bool Transpose
        {
            get { return this.checkTranspose.Checked; }
            set { this.checkTranspose.Checked = value; }
        }
        private System.Windows.Forms.CheckBox checkPrintReversed;
        public bool PrintSomeEnv
        {
            get { return this.checkPrintSomeEnv.Checked; }
            set { this.checkPrintSomeEnv.Checked = value; }
        }
        public bool PrintReversed
        {
            get { return this.checkPrintReversed.Checked; }
            set { this.checkPrintReversed.Checked = value; }
        }
        
        /// <summary>
        /// Works on plain values, so it can describe saved settings with no live control. When both
        /// axes are Middle it writes one alignment phrase; otherwise it joins the X and Y phrases.
        /// A shift clause follows only for a non-zero offset, using the absolute value and a
        /// direction word chosen by sign. Example: X = -5, Y = 3 gives 5 mm leftward, a joiner,
        /// then 3 mm downward; X = 0, Y = 0 adds no clause.
        /// </summary>
        public static string BuildDescriptionText(AlignMode aX, AlignMode aY,
            float X, float Y,
            bool EvenOdd)
        {
            System.Text.StringBuilder res = new System.Text.StringBuilder();
            if (aX == aY && aX == AlignMode.Middle)
            {
                res.AppendFormat("{0}", UCAlign.TextX(aX).ToLower());
            }
            else
            {
                res.AppendFormat("{0} и {1}", UCAlign.TextX(aX).ToLower(), UCAlign.TextY(aY).ToLower());
            }
            if (X != 0 || Y != 0)
            {
                res.Append(", сместить ");
                if (X != 0)
                {
                    res.AppendFormat("на {0} мм {1}", Math.Abs(X), X > 0 ? "вправо" : "влево");
                    if (Y != 0)
                    {
                        res.Append(" и ");
                    }
                }
                if (Y != 0)
                {
                    res.AppendFormat("на {0} мм {1}", Math.Abs(Y), Y > 0 ? "вниз" : "вверх");
                }
            }
            if (EvenOdd)
            {
                res.AppendFormat(", учитывая при выравнивании обратную сторону");
            }
            return res.ToString();
        }
        /// <summary>
        /// Titles and child hooks come after InitializeComponent because it creates ucSize and
        /// ucAlign; hooking afterwards means the designer's initial values reach no subscriber.
        /// </summary>
        public UCEnvelopePlacement()
        {
            this.InitializeComponent();
            ucSize.Title = "Сместить (мм):";
            ucSize.TitleX = "Вправо:";
            ucSize.TitleY = "Вниз:";
            ucSize.ChangeEvent += new UCSize.ChangeHandler(this.HandleChange);
            ucAlign.ChangeEvent += new UCAlign.ChangeHandler(this.HandleChange);
        }
        
        /// <summary>
        /// The mapping is crossed: AlignX comes from the vertical setting through Settings.Revert,
        /// while AlignY comes from the horizontal setting unchanged. DataSave mirrors this, so the
        /// two methods must be changed together.
        /// </summary>
        public void DataLoad()
		{
            Settings settings = Settings.GetInstance();
            X = settings.AXEnvOffset;
            Y = settings.AYEnvOffset;
            AlignX = Settings.Revert(settings.AEnvAligmnentV);
            AlignY = settings.AEnvAligmnentH;
            EvenOdd = settings.AEvenOdd;
            Transpose = settings.ATranspose;
            PrintReversed = settings.APrintReversed;
		}
        
        public void DataSave()
		{
            Settings settings = Settings.GetInstance();
            settings.SaveAEnvOffset(X, Y);
            settings.AEnvAligmnentH = AlignY;
            settings.AEnvAligmnentV = Settings.Revert(AlignX);
            settings.AEvenOdd = EvenOdd;
            settings.ATranspose = Transpose;
            settings.APrintReversed = PrintReversed;
		}
        
        protected override void Dispose(bool disposing)
        {
            if(disposing)
            {
                if(components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code
        private void InitializeComponent()
        {
            this.checkEvenOdd = new System.Windows.Forms.CheckBox();
            this.checkTranspose = new System.Windows.Forms.CheckBox();
            this.checkPrintSomeEnv = new System.Windows.Forms.CheckBox();
            this.checkPrintReversed = new System.Windows.Forms.CheckBox();
            this.ucSize = new GALRIRIX.PrintEnvelope.UCSize();
            this.ucAlign = new GALRIRIX.PrintEnvelope.UCAlign();
            this.SuspendLayout();
            // 
            // checkEvenOdd
            // 
            this.checkEvenOdd.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.checkEvenOdd.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.checkEvenOdd.Location = new System.Drawing.Point(4, 114);
            this.checkEvenOdd.Name = "checkEvenOdd";
            this.checkEvenOdd.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.checkEvenOdd.Size = new System.Drawing.Size(240, 20);
            this.checkEvenOdd.TabIndex = 2;
            this.checkEvenOdd.Text = "Учитывать двухстороннюю печать";
            this.checkEvenOdd.Click += new System.EventHandler(this.EventHandler);
            // 
            // checkTranspose
            // 
            this.checkTranspose.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.checkTranspose.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.checkTranspose.Location = new System.Drawing.Point(248, 90);
            this.checkTranspose.Name = "checkTranspose";
            this.checkTranspose.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.checkTranspose.Size = new System.Drawing.Size(128, 20);
            this.checkTranspose.TabIndex = 3;
            this.checkTranspose.Text = "Транспонировать";
            this.checkTranspose.CheckedChanged += new System.EventHandler(this.HandleChange);
            // 
            // checkPrintSomeEnv
            // 
            this.checkPrintSomeEnv.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.checkPrintSomeEnv.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.checkPrintSomeEnv.Location = new System.Drawing.Point(386, 88);
            this.checkPrintSomeEnv.Name = "checkPrintSomeEnv";
            this.checkPrintSomeEnv.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.checkPrintSomeEnv.Size = new System.Drawing.Size(85, 24);
            this.checkPrintSomeEnv.TabIndex = 18;
            this.checkPrintSomeEnv.Text = "Черепицей";
            this.checkPrintSomeEnv.UseVisualStyleBackColor = true;
            this.checkPrintSomeEnv.CheckedChanged += new System.EventHandler(this.checkPrintSomeEnv_CheckedChanged);
            // 
            // checkPrintReversed
            // 
            this.checkPrintReversed.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.checkPrintReversed.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.checkPrintReversed.Location = new System.Drawing.Point(4, 88);
            this.checkPrintReversed.Name = "checkPrintReversed";
            this.checkPrintReversed.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.checkPrintReversed.Size = new System.Drawing.Size(240, 24);
            this.checkPrintReversed.TabIndex = 19;
            this.checkPrintReversed.Text = "Печатать листы в обратном порядке";
            this.checkPrintReversed.UseVisualStyleBackColor = true;
            this.checkPrintReversed.CheckedChanged += new System.EventHandler(this.checkPrintReversed_CheckedChanged);
            // 
            // ucSize
            // 
            this.ucSize.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.ucSize.EnableX = true;
            this.ucSize.EnableY = true;
            this.ucSize.Location = new System.Drawing.Point(299, 0);
            this.ucSize.Name = "ucSize";
            this.ucSize.Size = new System.Drawing.Size(124, 88);
            this.ucSize.TabIndex = 1;
            this.ucSize.X = 999F;
            this.ucSize.Y = 999F;
            // 
            // ucAlign
            // 
            this.ucAlign.AlignX = GALRIRIX.PrintEnvelope.AlignMode.Right;
            this.ucAlign.AlignY = GALRIRIX.PrintEnvelope.AlignMode.Right;
            this.ucAlign.Location = new System.Drawing.Point(4, 0);
            this.ucAlign.Name = "ucAlign";
            this.ucAlign.Size = new System.Drawing.Size(192, 88);
            this.ucAlign.TabIndex = 0;
            // 
            // UCEnvelopePlacement
            // 
            this.Controls.Add(this.checkPrintReversed);
            this.Controls.Add(this.checkPrintSomeEnv);
            this.Controls.Add(this.checkTranspose);
            this.Controls.Add(this.checkEvenOdd);
            this.Controls.Add(this.ucSize);
            this.Controls.Add(this.ucAlign);
            this.Name = "UCEnvelopePlacement";
            this.Size = new System.Drawing.Size(478, 137);
            this.ResumeLayout(false);

            }
        #endregion

        /// <summary>
        /// Carries no arguments; subscribers read the properties back to learn what changed.
        /// </summary>
        public delegate void ChangeHandler();
        public event ChangeHandler ChangeEvent;

        private void HandleChange()
        {
            if (ChangeEvent != null)
            {
                ChangeEvent();
            }
        }

        private void EventHandler(object sender, System.EventArgs e)
        {
            this.HandleChange();
        }
        
        private void HandleChange(object sender, System.EventArgs e)
        {
            this.HandleChange();
        }

        /// <summary>
        /// Hides the inherited Enabled with a setter only: it switches just the alignment, shift
        /// and transpose inputs and leaves the other check boxes and the control itself usable.
        /// </summary>
        public bool Enabled
        {
            set
            {
                this.ucAlign.Enabled = this.ucSize.Enabled = this.checkTranspose.Enabled = value;
            }
        }

        private void checkPrintSomeEnv_CheckedChanged(object sender, System.EventArgs e)
        {
            this.HandleChange();
            this.Enabled = !this.checkPrintSomeEnv.Checked;
        }

        /// <summary>
        /// Sets the even/odd box to match reversed order. Setting Checked from code raises no
        /// Click, and Click is the only event wired for that box, so HandleChange is called here
        /// explicitly to notify.
        /// </summary>
        private void checkPrintReversed_CheckedChanged(object sender, System.EventArgs e)
        {
            this.checkEvenOdd.Checked = this.checkPrintReversed.Checked;
            this.HandleChange();
        }
    }
}
