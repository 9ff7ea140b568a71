/*
 * Edits the extra data of a natural person on one scrolling panel: birth date and place, INN,
 * passport fields, employer, position and the basis the person acts on. DataLoad fills the boxes
 * from an IAdditionalDataNaturalPerson and DataSave writes them back. Both touch the INN,
 * employment or birth fields only when the object also implements IRussianTaxInfo, IEmployee or
 * IBorn. A host attaches its change handler through InitializeValidation, checks input with
 * ValidateControls and can lock editing through ReadOnly.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using GALRIRIX.Common;

namespace GALRIRIX.Economic.Subjects.UI
{
    public class AdditionalDataNP : UserControl
    {
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Label lblINN;
        private System.Windows.Forms.TextBox txtInn;
        private System.Windows.Forms.Label lblOrganization;
        private System.Windows.Forms.Label lblOfficialCapacity;
        private System.Windows.Forms.TextBox txtOrganization;
        private System.Windows.Forms.TextBox txtOfficialCapacity;
        private System.Windows.Forms.Label lblUnder;
        private System.Windows.Forms.TextBox txtUnder;
        private System.Windows.Forms.Label Born;
        private System.Windows.Forms.Label lBrDate;
        private System.Windows.Forms.Label lBrPlace;
        private System.Windows.Forms.TextBox txtBrDate;
        private System.Windows.Forms.TextBox txtBrPlace;
        private System.Windows.Forms.Label label1;
        private GALRIRIX.Common.Controls.DatePicker datePickerBr;
        private System.Windows.Forms.Label lSeries;
        private System.Windows.Forms.Label lNumber;
        private System.Windows.Forms.Label lDate;
        private System.Windows.Forms.Label lGiven;
        private System.Windows.Forms.TextBox txtPspDate;
        private System.Windows.Forms.TextBox txtPspVydan;
        private System.Windows.Forms.TextBox txtPspSeria;
        private System.Windows.Forms.TextBox txtPspNo;
        private GALRIRIX.Common.Controls.DatePicker datePicker;
        private System.Windows.Forms.Label lJob;

        public AdditionalDataNP()
        {
            InitializeComponent();
        }

        /// <summary>
        /// The handler goes on eight boxes, so edits to the birth place and passport issuer boxes
        /// do not raise it. Calling this twice attaches the handler twice.
        /// </summary>
        public void InitializeValidation(EventHandler handler)
        {
            txtInn.TextChanged += handler;
            txtPspDate.TextChanged += handler;
            txtPspNo.TextChanged += handler;
            txtPspSeria.TextChanged += handler;
            txtBrDate.TextChanged += handler;

            txtOrganization.TextChanged += handler;
            txtOfficialCapacity.TextChanged += handler;
            txtUnder.TextChanged += handler;
        }

        /// <summary>
        /// Setting a box's Text raises TextChanged when the value differs, so handlers added
        /// through InitializeValidation fire while loading. Boxes for interfaces that d lacks keep
        /// their earlier text, and a null date shows as an empty box.
        /// </summary>
        public void DataLoad(IAdditionalDataNaturalPerson d)
        {
            txtUnder.Text = d.Chief.DocumentBase;

            if (d is IRussianTaxInfo)
                txtInn.Text = ((IRussianTaxInfo)d).INN;

            if (d is IEmployee)
            {
                txtOrganization.Text = ((IEmployee)d).Organization;
                txtOfficialCapacity.Text = ((IEmployee)d).Position;
            }

            if (d.Passport.DateOfIssuance != null)
                txtPspDate.Text = StringUtil.FormatDate((DateTime)d.Passport.DateOfIssuance);
            else txtPspDate.Text = string.Empty;

            txtPspNo.Text = d.Passport.Number;
            txtPspSeria.Text = d.Passport.Series;
            txtPspVydan.Text = d.Passport.WhoIssued;

            if (d is IBorn)
            {
                if (((IBorn)d).BirthDate != null)
                    txtBrDate.Text = StringUtil.FormatDate((DateTime)((IBorn)d).BirthDate);
                else
                    txtBrDate.Text = string.Empty;

                txtBrPlace.Text = ((IBorn)d).BirthPlace;
            }
        }

        /// <summary>
        /// Uses the same type tests as DataLoad, so fields of interfaces that d lacks are left
        /// unchanged on the object.
        /// </summary>
        public void DataSave(IAdditionalDataNaturalPerson d)
        {
            d.Chief.DocumentBase = txtUnder.Text;

            if (d is IRussianTaxInfo)
                ((IRussianTaxInfo)d).INN = txtInn.Text;

            if (d is IEmployee)
            {
                ((IEmployee)d).Organization = txtOrganization.Text;
                ((IEmployee)d).Position = txtOfficialCapacity.Text;
            }

            // An empty box is stored as null, which a later DataLoad shows as an empty box.
            if (txtPspDate.Text.Length > 0)
                d.Passport.DateOfIssuance = DateTime.Parse(txtPspDate.Text);
            else
                d.Passport.DateOfIssuance = null;

            d.Passport.Number = txtPspNo.Text;
            d.Passport.Series = txtPspSeria.Text;
            d.Passport.WhoIssued = txtPspVydan.Text;

            if (d is IBorn)
            {
                // DateTime.Parse reads the text with the current culture and throws
                // FormatException on text it cannot read, such as a half-typed date, and nothing
                // here catches it. ValidateControls checks this box and the passport date box with
                // ValidateDate.
                if (txtBrDate.Text.Length > 0)
                    ((IBorn)d).BirthDate = DateTime.Parse(txtBrDate.Text);
                else
                    ((IBorn)d).BirthDate = null;
                ((IBorn)d).BirthPlace = txtBrPlace.Text;
            }

        }

        /// <summary>
        /// This property is set-only. The chained assignment sends one value to all ten text boxes,
        /// and the labels and the two date pickers are not changed.
        /// </summary>
        public bool ReadOnly
        {
            set
            {
                txtInn.ReadOnly = txtOfficialCapacity.ReadOnly = txtOrganization.ReadOnly =
                    txtBrDate.ReadOnly = txtBrPlace.ReadOnly = txtPspDate.ReadOnly = txtPspNo.ReadOnly = txtPspSeria.ReadOnly =
                    txtPspVydan.ReadOnly = txtUnder.ReadOnly = value;
            }
        }
        /// <summary>
        /// Checks five boxes. The employment, basis, birth place and issuer boxes get no check
        /// here.
        /// </summary>
        public void ValidateControls(ValidationContext validator)
        {
            validator.ValidateINN(txtInn);
            validator.ValidateDate(txtBrDate);
            validator.ValidateDate(txtPspDate);
            validator.ValidatePassportNumber(txtPspNo);
            validator.ValidatePassportSeries(txtPspSeria);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Lays out labels on the left and anchored boxes from x 172, with each date picker pinned
        /// to the right of its date box. MaxLength caps INN at 12, series at 4, number at 6 and the
        /// free-text boxes at 250, and the date boxes have no cap. Tab order runs birth date,
        /// place, INN, passport, then employment.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblINN = new System.Windows.Forms.Label();
            this.txtInn = new System.Windows.Forms.TextBox();
            this.lblOrganization = new System.Windows.Forms.Label();
            this.lblOfficialCapacity = new System.Windows.Forms.Label();
            this.txtOrganization = new System.Windows.Forms.TextBox();
            this.txtOfficialCapacity = new System.Windows.Forms.TextBox();
            this.lblUnder = new System.Windows.Forms.Label();
            this.txtUnder = new System.Windows.Forms.TextBox();
            this.Born = new System.Windows.Forms.Label();
            this.lBrDate = new System.Windows.Forms.Label();
            this.lBrPlace = new System.Windows.Forms.Label();
            this.txtBrDate = new System.Windows.Forms.TextBox();
            this.txtBrPlace = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.datePickerBr = new GALRIRIX.Common.Controls.DatePicker();
            this.lSeries = new System.Windows.Forms.Label();
            this.lNumber = new System.Windows.Forms.Label();
            this.lDate = new System.Windows.Forms.Label();
            this.lGiven = new System.Windows.Forms.Label();
            this.txtPspDate = new System.Windows.Forms.TextBox();
            this.txtPspVydan = new System.Windows.Forms.TextBox();
            this.txtPspSeria = new System.Windows.Forms.TextBox();
            this.txtPspNo = new System.Windows.Forms.TextBox();
            this.datePicker = new GALRIRIX.Common.Controls.DatePicker();
            this.lJob = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // lblINN
            // 
            this.lblINN.AutoSize = true;
            this.lblINN.Location = new System.Drawing.Point(19, 95);
            this.lblINN.Name = "lblINN";
            this.lblINN.Size = new System.Drawing.Size(34, 13);
            this.lblINN.TabIndex = 2;
            this.lblINN.Text = "ИНН:";
            // 
            // txtInn
            // 
            this.txtInn.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtInn.Location = new System.Drawing.Point(173, 92);
            this.txtInn.MaxLength = 12;
            this.txtInn.Name = "txtInn";
            this.txtInn.Size = new System.Drawing.Size(219, 20);
            this.txtInn.TabIndex = 3;
            // 
            // lblOrganization
            // 
            this.lblOrganization.AutoSize = true;
            this.lblOrganization.Location = new System.Drawing.Point(18, 299);
            this.lblOrganization.Name = "lblOrganization";
            this.lblOrganization.Size = new System.Drawing.Size(77, 13);
            this.lblOrganization.TabIndex = 4;
            this.lblOrganization.Text = "Организация:";
            // 
            // lblOfficialCapacity
            // 
            this.lblOfficialCapacity.AutoSize = true;
            this.lblOfficialCapacity.Location = new System.Drawing.Point(18, 325);
            this.lblOfficialCapacity.Name = "lblOfficialCapacity";
            this.lblOfficialCapacity.Size = new System.Drawing.Size(68, 13);
            this.lblOfficialCapacity.TabIndex = 5;
            this.lblOfficialCapacity.Text = "Должность:";
            // 
            // txtOrganization
            // 
            this.txtOrganization.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtOrganization.Location = new System.Drawing.Point(173, 295);
            this.txtOrganization.MaxLength = 250;
            this.txtOrganization.Name = "txtOrganization";
            this.txtOrganization.Size = new System.Drawing.Size(219, 20);
            this.txtOrganization.TabIndex = 9;
            // 
            // txtOfficialCapacity
            // 
            this.txtOfficialCapacity.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtOfficialCapacity.Location = new System.Drawing.Point(173, 321);
            this.txtOfficialCapacity.MaxLength = 250;
            this.txtOfficialCapacity.Name = "txtOfficialCapacity";
            this.txtOfficialCapacity.Size = new System.Drawing.Size(219, 20);
            this.txtOfficialCapacity.TabIndex = 10;
            // 
            // lblUnder
            // 
            this.lblUnder.AutoSize = true;
            this.lblUnder.Location = new System.Drawing.Point(18, 351);
            this.lblUnder.Name = "lblUnder";
            this.lblUnder.Size = new System.Drawing.Size(136, 13);
            this.lblUnder.TabIndex = 9;
            this.lblUnder.Text = "Действует на основании:";
            // 
            // txtUnder
            // 
            this.txtUnder.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtUnder.Location = new System.Drawing.Point(173, 347);
            this.txtUnder.MaxLength = 250;
            this.txtUnder.Name = "txtUnder";
            this.txtUnder.Size = new System.Drawing.Size(219, 20);
            this.txtUnder.TabIndex = 11;
            // 
            // Born
            // 
            this.Born.AutoSize = true;
            this.Born.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.Born.Location = new System.Drawing.Point(1, 0);
            this.Born.Name = "Born";
            this.Born.Size = new System.Drawing.Size(127, 16);
            this.Born.TabIndex = 11;
            this.Born.Text = "Личные данные:";
            // 
            // lBrDate
            // 
            this.lBrDate.AutoSize = true;
            this.lBrDate.Location = new System.Drawing.Point(18, 29);
            this.lBrDate.Name = "lBrDate";
            this.lBrDate.Size = new System.Drawing.Size(89, 13);
            this.lBrDate.TabIndex = 12;
            this.lBrDate.Text = "Дата рождения:";
            // 
            // lBrPlace
            // 
            this.lBrPlace.AutoSize = true;
            this.lBrPlace.Location = new System.Drawing.Point(18, 62);
            this.lBrPlace.Name = "lBrPlace";
            this.lBrPlace.Size = new System.Drawing.Size(95, 13);
            this.lBrPlace.TabIndex = 13;
            this.lBrPlace.Text = "Место рождения:";
            // 
            // txtBrDate
            // 
            this.txtBrDate.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtBrDate.Location = new System.Drawing.Point(172, 25);
            this.txtBrDate.Name = "txtBrDate";
            this.txtBrDate.Size = new System.Drawing.Size(219, 20);
            this.txtBrDate.TabIndex = 0;
            // 
            // txtBrPlace
            // 
            this.txtBrPlace.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtBrPlace.Location = new System.Drawing.Point(172, 58);
            this.txtBrPlace.MaxLength = 250;
            this.txtBrPlace.Name = "txtBrPlace";
            this.txtBrPlace.Size = new System.Drawing.Size(219, 20);
            this.txtBrPlace.TabIndex = 2;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.label1.Location = new System.Drawing.Point(1, 124);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(162, 16);
            this.label1.TabIndex = 16;
            this.label1.Text = "Паспортные данные:";
            // 
            // datePickerBr
            // 
            this.datePickerBr.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.datePickerBr.Location = new System.Drawing.Point(397, 25);
            this.datePickerBr.Name = "datePickerBr";
            this.datePickerBr.Size = new System.Drawing.Size(16, 20);
            this.datePickerBr.TabIndex = 1;
            // 
            // lSeries
            // 
            this.lSeries.AutoSize = true;
            this.lSeries.Location = new System.Drawing.Point(18, 153);
            this.lSeries.Name = "lSeries";
            this.lSeries.Size = new System.Drawing.Size(41, 13);
            this.lSeries.TabIndex = 31;
            this.lSeries.Text = "Серия:";
            // 
            // lNumber
            // 
            this.lNumber.AutoSize = true;
            this.lNumber.Location = new System.Drawing.Point(18, 181);
            this.lNumber.Name = "lNumber";
            this.lNumber.Size = new System.Drawing.Size(21, 13);
            this.lNumber.TabIndex = 32;
            this.lNumber.Text = "№:";
            // 
            // lDate
            // 
            this.lDate.AutoSize = true;
            this.lDate.Location = new System.Drawing.Point(18, 209);
            this.lDate.Name = "lDate";
            this.lDate.Size = new System.Drawing.Size(36, 13);
            this.lDate.TabIndex = 33;
            this.lDate.Text = "Дата:";
            // 
            // lGiven
            // 
            this.lGiven.AutoSize = true;
            this.lGiven.Location = new System.Drawing.Point(18, 237);
            this.lGiven.Name = "lGiven";
            this.lGiven.Size = new System.Drawing.Size(43, 13);
            this.lGiven.TabIndex = 34;
            this.lGiven.Text = "Выдан:";
            // 
            // txtPspDate
            // 
            this.txtPspDate.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtPspDate.Location = new System.Drawing.Point(172, 205);
            this.txtPspDate.Name = "txtPspDate";
            this.txtPspDate.Size = new System.Drawing.Size(219, 20);
            this.txtPspDate.TabIndex = 6;
            // 
            // txtPspVydan
            // 
            this.txtPspVydan.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtPspVydan.Location = new System.Drawing.Point(172, 233);
            this.txtPspVydan.MaxLength = 250;
            this.txtPspVydan.Name = "txtPspVydan";
            this.txtPspVydan.Size = new System.Drawing.Size(219, 20);
            this.txtPspVydan.TabIndex = 8;
            // 
            // txtPspSeria
            // 
            this.txtPspSeria.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtPspSeria.Location = new System.Drawing.Point(172, 149);
            this.txtPspSeria.MaxLength = 4;
            this.txtPspSeria.Name = "txtPspSeria";
            this.txtPspSeria.Size = new System.Drawing.Size(219, 20);
            this.txtPspSeria.TabIndex = 4;
            // 
            // txtPspNo
            // 
            this.txtPspNo.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtPspNo.Location = new System.Drawing.Point(172, 177);
            this.txtPspNo.MaxLength = 6;
            this.txtPspNo.Name = "txtPspNo";
            this.txtPspNo.Size = new System.Drawing.Size(219, 20);
            this.txtPspNo.TabIndex = 5;
            // 
            // datePicker
            // 
            this.datePicker.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.datePicker.Location = new System.Drawing.Point(397, 205);
            this.datePicker.Name = "datePicker";
            this.datePicker.Size = new System.Drawing.Size(16, 20);
            this.datePicker.TabIndex = 7;
            // 
            // lJob
            // 
            this.lJob.AutoSize = true;
            this.lJob.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lJob.Location = new System.Drawing.Point(3, 271);
            this.lJob.Name = "lJob";
            this.lJob.Size = new System.Drawing.Size(138, 16);
            this.lJob.TabIndex = 40;
            this.lJob.Text = "Данные о работе:";
            // 
            // AdditionalDataNP
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
            this.AutoScroll = true;
            this.Controls.Add(this.lJob);
            this.Controls.Add(this.datePicker);
            this.Controls.Add(this.txtPspNo);
            this.Controls.Add(this.txtPspSeria);
            this.Controls.Add(this.txtPspVydan);
            this.Controls.Add(this.txtPspDate);
            this.Controls.Add(this.lGiven);
            this.Controls.Add(this.lDate);
            this.Controls.Add(this.lNumber);
            this.Controls.Add(this.lSeries);
            this.Controls.Add(this.datePickerBr);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.txtBrPlace);
            this.Controls.Add(this.txtBrDate);
            this.Controls.Add(this.lBrPlace);
            this.Controls.Add(this.lBrDate);
            this.Controls.Add(this.Born);
            this.Controls.Add(this.txtUnder);
            this.Controls.Add(this.lblUnder);
            this.Controls.Add(this.txtOfficialCapacity);
            this.Controls.Add(this.txtOrganization);
            this.Controls.Add(this.lblOfficialCapacity);
            this.Controls.Add(this.lblOrganization);
            this.Controls.Add(this.txtInn);
            this.Controls.Add(this.lblINN);
            this.Name = "AdditionalDataNP";
            this.Size = new System.Drawing.Size(428, 406);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
