/*
 * Shows a passport's series, number, issue date and issuer in four text boxes and exposes them as
 * the INaturalPersonPassportInfo properties, so the control itself stands for a passport record.
 * Each property reads or writes its box directly, and the issue date is converted between
 * DateTime? and text on every access. Edits in any of the four boxes raise ChangeEvent. DataLoad
 * and DataSave pass this control and the given object to StringUtil.Copy in opposite orders.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using GALRIRIX.Common;
using GALRIRIX.Common.Controls;

namespace GALRIRIX.Economic.Subjects.UI
{
    public class PassportPicker : System.Windows.Forms.UserControl, INaturalPersonPassportInfo
    {
        /// <summary>
        /// This delegate is declared inside this class, apart from the one in BornPicker, so the
        /// two ChangeEvent types are distinct.
        /// </summary>
        public delegate void ChangeHandler();

        private GALRIRIX.Common.Controls.DatePicker datePicker;
        private System.Windows.Forms.TextBox txtPspSeria;
        private System.Windows.Forms.Label lSeries;
        private System.Windows.Forms.Label lNumber;
        private System.Windows.Forms.TextBox txtPspNo;
        private System.Windows.Forms.TextBox txtPspVydan;
        private System.Windows.Forms.Label lGiven;
        private System.Windows.Forms.TextBox txtPspDate;
        private System.Windows.Forms.Label lDate;
        private System.ComponentModel.Container components = null;
        public event ChangeHandler ChangeEvent;
        
        public PassportPicker()
        {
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
            this.datePicker = new GALRIRIX.Common.Controls.DatePicker();
            this.txtPspSeria = new System.Windows.Forms.TextBox();
            this.lSeries = new System.Windows.Forms.Label();
            this.lNumber = new System.Windows.Forms.Label();
            this.txtPspNo = new System.Windows.Forms.TextBox();
            this.txtPspVydan = new System.Windows.Forms.TextBox();
            this.lGiven = new System.Windows.Forms.Label();
            this.txtPspDate = new System.Windows.Forms.TextBox();
            this.lDate = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // datePicker
            // 
            this.datePicker.Location = new System.Drawing.Point(400, 0);
            this.datePicker.Name = "datePicker";
            this.datePicker.Size = new System.Drawing.Size(16, 16);
            this.datePicker.TabIndex = 17;
            // 
            // txtPspSeria
            // 
            this.txtPspSeria.Location = new System.Drawing.Point(52, 0);
            this.txtPspSeria.MaxLength = 4;
            this.txtPspSeria.Name = "txtPspSeria";
            this.txtPspSeria.Size = new System.Drawing.Size(52, 21);
            this.txtPspSeria.TabIndex = 0;
            this.txtPspSeria.TextChanged += new System.EventHandler(this.txtPspSeria_TextChanged);
            // 
            // lSeries
            // 
            this.lSeries.Location = new System.Drawing.Point(4, 0);
            this.lSeries.Name = "lSeries";
            this.lSeries.Size = new System.Drawing.Size(40, 21);
            this.lSeries.TabIndex = 11;
            this.lSeries.Text = "Серия:";
            this.lSeries.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lNumber
            // 
            this.lNumber.Location = new System.Drawing.Point(116, 0);
            this.lNumber.Name = "lNumber";
            this.lNumber.Size = new System.Drawing.Size(21, 21);
            this.lNumber.TabIndex = 13;
            this.lNumber.Text = "№:";
            this.lNumber.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtPspNo
            // 
            this.txtPspNo.Location = new System.Drawing.Point(140, 0);
            this.txtPspNo.MaxLength = 6;
            this.txtPspNo.Name = "txtPspNo";
            this.txtPspNo.Size = new System.Drawing.Size(76, 21);
            this.txtPspNo.TabIndex = 1;
            this.txtPspNo.TextChanged += new System.EventHandler(this.txtPspNo_TextChanged);
            // 
            // txtPspVydan
            // 
            this.txtPspVydan.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtPspVydan.Location = new System.Drawing.Point(52, 24);
            this.txtPspVydan.MaxLength = 250;
            this.txtPspVydan.Name = "txtPspVydan";
            this.txtPspVydan.Size = new System.Drawing.Size(364, 21);
            this.txtPspVydan.TabIndex = 3;
            this.txtPspVydan.TextChanged += new System.EventHandler(this.txtPspVydan_TextChanged);
            // 
            // lGiven
            // 
            this.lGiven.Location = new System.Drawing.Point(4, 24);
            this.lGiven.Name = "lGiven";
            this.lGiven.Size = new System.Drawing.Size(44, 21);
            this.lGiven.TabIndex = 18;
            this.lGiven.Text = "Выдан:";
            this.lGiven.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtPspDate
            // 
            this.txtPspDate.Location = new System.Drawing.Point(308, 0);
            this.txtPspDate.Name = "txtPspDate";
            this.txtPspDate.Size = new System.Drawing.Size(88, 21);
            this.txtPspDate.TabIndex = 2;
            this.txtPspDate.TextChanged += new System.EventHandler(this.txtPspDate_TextChanged);
            // 
            // lDate
            // 
            this.lDate.Location = new System.Drawing.Point(224, 0);
            this.lDate.Name = "lDate";
            this.lDate.Size = new System.Drawing.Size(75, 21);
            this.lDate.TabIndex = 15;
            this.lDate.Text = "Дата выдачи:";
            this.lDate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // PassportPicker
            // 
            this.AutoScroll = true;
            this.AutoScrollMinSize = new System.Drawing.Size(420, 52);
            this.Controls.Add(this.datePicker);
            this.Controls.Add(this.txtPspSeria);
            this.Controls.Add(this.lSeries);
            this.Controls.Add(this.lNumber);
            this.Controls.Add(this.txtPspNo);
            this.Controls.Add(this.txtPspVydan);
            this.Controls.Add(this.lGiven);
            this.Controls.Add(this.txtPspDate);
            this.Controls.Add(this.lDate);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.Name = "PassportPicker";
            this.Size = new System.Drawing.Size(420, 52);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        private void txtPspSeria_TextChanged(object sender, EventArgs e)
        {
            FireChange();
        }

        private void txtPspNo_TextChanged(object sender, EventArgs e)
        {
            FireChange();
        }

        private void txtPspDate_TextChanged(object sender, EventArgs e)
        {
            FireChange();
        }

        private void FireChange()
        {
            if (ChangeEvent != null)
                ChangeEvent();
        }



        public string Series
        {
            get { return txtPspSeria.Text; }
            set { txtPspSeria.Text = value; }
        }

        public string Number
        {
            get { return txtPspNo.Text; }
            set { txtPspNo.Text = value; }
        }

        /// <summary>
        /// The getter parses the box on every read, so a partly typed date reaches callers as
        /// whatever StringUtil.ParseDate makes of it. Setting null clears the box rather than
        /// showing a default date.
        /// </summary>
        public DateTime? DateOfIssuance
        {
            get { return StringUtil.ParseDate(txtPspDate.Text); }
            set
            {
                if (value != null)
                    txtPspDate.Text = StringUtil.FormatDate((DateTime) value);
                else
                    txtPspDate.Text = string.Empty;
            }
        }

        public string WhoIssued
        {
            get { return txtPspVydan.Text; }
            set { txtPspVydan.Text = value; }
        }
        /// <summary>
        /// Adds the handler to series, number and date only, so issuer edits raise ChangeEvent but
        /// not this handler.
        /// </summary>
        public void InitializeValidation(EventHandler handler)
        {
            txtPspSeria.TextChanged += handler; 
            txtPspNo.TextChanged += handler;
            txtPspDate.TextChanged += handler;
        }

        public void ValidateControls(ValidationContext validator)
        {
            validator.ValidatePassportSeries(txtPspSeria);
            validator.ValidatePassportNumber(txtPspNo);
            validator.ValidateDate(txtPspDate);
        }

        private void txtPspVydan_TextChanged(object sender, System.EventArgs e)
        {
            FireChange();
        }
        /// <summary>
        /// Because the picker implements INaturalPersonPassportInfo, it can be handed to
        /// StringUtil.Copy together with p. DataSave differs only in the argument order.
        /// </summary>
        public void DataLoad(INaturalPersonPassportInfo p)
        {
            StringUtil.Copy(p, this);
        }
        public void DataSave(INaturalPersonPassportInfo p)
        {
            StringUtil.Copy(this, p);
        }

    } // class PassportPicker
} // namespace
