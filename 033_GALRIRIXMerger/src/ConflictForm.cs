/*
 * Dialog that shows one conflict or value set in a ConflictUC control, with OK, Cancel and
 * Settings buttons. Data and decision pass straight through to the control: SetValues, SetConflict
 * or the IObjectValues constructor hand the values to ConflictUC.SetData, and Decision reads and
 * writes the control's property. MergedObj reads the Merged value of whatever was passed last, so
 * after the parameterless constructor one of the setters must run before it is read.
 */
namespace GALRIRIX.Merger
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;

	///	<summary>
	///	This is a form for review and resolve ObjectValues conflict.
	///	</summary>
	public class ConflictForm : Form
	{
        protected Button btnOk;
        protected ConflictUC ucConflict;
        protected Button btnParams;
        protected Button btnCancel;

        public ConflictDecision Decision
        {
            get
            {
                return ucConflict.Decision;
            }
            set
            {
                ucConflict.Decision = value;
            }
        }

        public object MergedObj
        {
            get
            {
                return m_Fields.Merged;
            }
        }
		
		public ConflictForm(IObjectValues ovalues)
		{
            m_Fields = ovalues;

            InitializeComponent();
            ucConflict.SetData(m_Fields);
		}

		public ConflictForm()
		{
			InitializeComponent();
		}

        protected IObjectValues m_Fields;

		public void SetValues(IObjectValues ovalues)
		{
            m_Fields = ovalues;
            ucConflict.SetData(m_Fields);
		}

        /// <summary>
        /// Copies the conflict's own decision into the control, replacing the Merge default that
        /// InitializeComponent sets.
        /// </summary>
        public void SetConflict(Conflict conflict)
        {
            m_Fields = conflict;
            Decision = conflict.Decision;
            ucConflict.SetData(m_Fields);
        }

		public void DefaultMerge()
		{
            ucConflict.DefaultMerge();
		}

		protected override void Dispose(bool disposing)
		{
			
			base.Dispose( disposing );
		}

        protected void InitializeComponent()
        {
            System.Resources.ResourceManager resource = new System.Resources.ResourceManager(typeof(ConflictForm));
            btnOk = new System.Windows.Forms.Button();
            btnCancel = new System.Windows.Forms.Button();
            ucConflict = new ConflictUC();
            btnParams = new System.Windows.Forms.Button();
            SuspendLayout();
            this.btnOk.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right));
            this.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOk.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.btnOk.Location = new System.Drawing.Point(360, 374);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(80, 24);
            this.btnOk.TabIndex = 0;
            this.btnOk.Text = "ОК";
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right));
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.btnCancel.Location = new System.Drawing.Point(448, 374);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(80, 24);
            this.btnCancel.TabIndex = 1;
            this.btnCancel.Text = "Отмена";
            this.ucConflict.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
                | System.Windows.Forms.AnchorStyles.Left) 
                | System.Windows.Forms.AnchorStyles.Right;
            this.ucConflict.AutoScroll = true;
            this.ucConflict.AutoScrollMinSize = new System.Drawing.Size(392, 288);
            this.ucConflict.Decision = GALRIRIX.Merger.ConflictDecision.Merge;
            this.ucConflict.Location = new System.Drawing.Point(0, 0);
            this.ucConflict.Name = "ucConflict";
            this.ucConflict.Size = new System.Drawing.Size(536, 368);
            this.ucConflict.TabIndex = 0;
            this.btnParams.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left));
            this.btnParams.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.btnParams.Location = new System.Drawing.Point(8, 374);
            this.btnParams.Name = "btnParams";
            this.btnParams.Size = new System.Drawing.Size(80, 24);
            this.btnParams.TabIndex = 2;
            this.btnParams.Text = "Настройки…";
            this.btnParams.Click += new System.EventHandler(this._prm_OnClick);
            this.AcceptButton = this.btnOk;
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(536, 406);
            this.Controls.Add(this.btnParams);
            this.Controls.Add(this.ucConflict);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOk);
            this.Icon = ((System.Drawing.Icon)(resource.GetObject("$this.Icon")));
            this.KeyPreview = true;
            this.MinimumSize = new System.Drawing.Size(400, 360);
            this.Name = "ConflictForm";
            this.ShowInTaskbar = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Мастер слияния информации о контрагентах";
            ResumeLayout(false);
        }

        void _prm_OnClick(object sender, EventArgs e)
        {
            this.ucConflict.EditParameters();
        }
	}
}
