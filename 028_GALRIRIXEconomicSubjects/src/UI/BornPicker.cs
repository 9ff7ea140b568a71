/*
 * Edits a birth date and birth place pair for an IBorn object. Any edit in either box raises
 * ChangeEvent and then ChangedEvent, so a host can listen with either signature. DataLoad and
 * DataSave copy the two values to and from the object, and ValidateControls checks the date box.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using GALRIRIX.Common;
using GALRIRIX.Common.Controls;

namespace GALRIRIX.Economic.Subjects.UI
{
	public class BornPicker : System.Windows.Forms.UserControl
	{
        private System.Windows.Forms.TextBox txtBrPlace;
        private GALRIRIX.Common.Controls.DatePicker datePickerBr;
        private System.Windows.Forms.TextBox txtBrDate;
        private System.Windows.Forms.Label lBrPlace;
        private System.Windows.Forms.Label lBrDate;
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// Two events with different delegate shapes report the same edits, and ChangeEvent carries
        /// no arguments.
        /// </summary>
        public delegate void ChangeHandler();
        public event ChangeHandler ChangeEvent;

        public delegate void ChangedHandler(object sender, EventArgs e);
        public event ChangedHandler ChangedEvent;

        private void FireChange()
        {
            if (ChangeEvent != null)
                ChangeEvent();
        }

        /// <summary>
        /// ChangedEvent is raised with a null sender and null arguments, so handlers must not read
        /// either.
        /// </summary>
        private void FireChanged()
        {
            if (ChangedEvent != null)
                ChangedEvent(null, null);
        }

		public BornPicker()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if(components != null)
                    components.Dispose();
            }
            base.Dispose( disposing );
        }

        private void InitializeComponent()
        {
            this.txtBrPlace = new System.Windows.Forms.TextBox();
            this.lBrPlace = new System.Windows.Forms.Label();
            this.datePickerBr = new GALRIRIX.Common.Controls.DatePicker();
            this.txtBrDate = new System.Windows.Forms.TextBox();
            this.lBrDate = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // txtBrPlace
            // 
            this.txtBrPlace.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtBrPlace.Location = new System.Drawing.Point(104, 28);
            this.txtBrPlace.MaxLength = 250;
            this.txtBrPlace.Name = "txtBrPlace";
            this.txtBrPlace.Size = new System.Drawing.Size(96, 20);
            this.txtBrPlace.TabIndex = 27;
            this.txtBrPlace.Text = "";
            this.txtBrPlace.TextChanged += new System.EventHandler(this.txtBrPlace_TextChanged);
            // 
            // lBrPlace
            // 
            this.lBrPlace.Location = new System.Drawing.Point(4, 28);
            this.lBrPlace.Name = "lBrPlace";
            this.lBrPlace.Size = new System.Drawing.Size(96, 20);
            this.lBrPlace.TabIndex = 30;
            this.lBrPlace.Text = "Место рождения:";
            this.lBrPlace.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // datePickerBr
            // 
            this.datePickerBr.Location = new System.Drawing.Point(184, 4);
            this.datePickerBr.Name = "datePickerBr";
            this.datePickerBr.Size = new System.Drawing.Size(16, 20);
            this.datePickerBr.TabIndex = 29;
            // 
            // txtBrDate
            // 
            this.txtBrDate.Location = new System.Drawing.Point(104, 4);
            this.txtBrDate.MaxLength = 10;
            this.txtBrDate.Name = "txtBrDate";
            this.txtBrDate.Size = new System.Drawing.Size(78, 20);
            this.txtBrDate.TabIndex = 26;
            this.txtBrDate.Text = "";
            this.txtBrDate.TextChanged += new System.EventHandler(this.txtBrDate_TextChanged);
            // 
            // lBrDate
            // 
            this.lBrDate.Location = new System.Drawing.Point(4, 4);
            this.lBrDate.Name = "lBrDate";
            this.lBrDate.Size = new System.Drawing.Size(96, 20);
            this.lBrDate.TabIndex = 28;
            this.lBrDate.Text = "Дата рождения:";
            this.lBrDate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // BornPicker
            // 
            this.AutoScroll = true;
            this.AutoScrollMinSize = new System.Drawing.Size(204, 52);
            this.Controls.Add(this.txtBrPlace);
            this.Controls.Add(this.lBrPlace);
            this.Controls.Add(this.datePickerBr);
            this.Controls.Add(this.txtBrDate);
            this.Controls.Add(this.lBrDate);
            this.Name = "BornPicker";
            this.Size = new System.Drawing.Size(204, 52);
            this.ResumeLayout(false);

        }

        private void txtBrDate_TextChanged(object sender, EventArgs e)
        {
            FireChange();
            FireChanged();
        }

        private void txtBrPlace_TextChanged(object sender, EventArgs e)
        {
            FireChange();
            FireChanged();
        }

        /// <summary>
        /// Setting the boxes raises TextChanged, so both events fire during loading whenever the
        /// text differs.
        /// </summary>
        public void DataLoad(IBorn b)
        {
            if (b.BirthDate != null)
                txtBrDate.Text = StringUtil.FormatDate((DateTime) b.BirthDate);
            else
                txtBrDate.Text = string.Empty;

            txtBrPlace.Text = b.BirthPlace;
        }
        public void DataSave(IBorn b)
        {
            // Unlike AdditionalDataNP, the date goes through StringUtil.ParseDate, and its result
            // is stored as returned.
            b.BirthDate = StringUtil.ParseDate(txtBrDate.Text);
            b.BirthPlace = txtBrPlace.Text;
        }
        public void ValidateControls(ValidationContext m_Validator)
        {
            m_Validator.ValidateDate(txtBrDate);
        }
	}
}
