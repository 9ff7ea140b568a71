using System.Windows.Forms;
using GALRIRIX.Common.Controls;

namespace GALRIRIX.Economic.Objects.AccountTransactions
{
    public partial class UCOutcome
    {
        private System.ComponentModel.IContainer components;
        internal System.Windows.Forms.ToolTip toolTip;
        internal System.Windows.Forms.Label Label4;
        internal System.Windows.Forms.Label Label5;
        internal System.Windows.Forms.Label label10;
        internal System.Windows.Forms.Label Label3;
        internal System.Windows.Forms.Label Label6;
        internal System.Windows.Forms.TextBox txtAmount;
        internal System.Windows.Forms.ComboBox cmbAccountTarget;
        internal System.Windows.Forms.TextBox txtNotes;
        internal System.Windows.Forms.TextBox txtDocumentDate;
        internal System.Windows.Forms.Label lblSubcategory;
        internal System.Windows.Forms.Label lblCategory;
        internal System.Windows.Forms.Label lblDeptorAccount;
        private GALRIRIX.Common.Controls.DatePicker datePicker1;
        internal System.Windows.Forms.Label Label7;
        internal System.Windows.Forms.TextBox txtDoumentNumber;
        internal System.Windows.Forms.Label Label8;
        internal System.Windows.Forms.TextBox txtDocumentType;
        private GALRIRIX.Common.Controls.DatePicker datePicker2;
        internal System.Windows.Forms.Label Label9;
        internal System.Windows.Forms.TextBox txtPayer;
        internal System.Windows.Forms.TextBox txtTransactionDate;
        internal System.Windows.Forms.LinkLabel lnkPayer;
        internal System.Windows.Forms.Label lblPayer;
        internal System.Windows.Forms.TextBox txtBasePayment;
        internal System.Windows.Forms.Label label11;
        internal System.Windows.Forms.TextBox txtCategory;
        internal System.Windows.Forms.LinkLabel lnkCategory;
        internal System.Windows.Forms.LinkLabel lnkDeptorAccount;
        internal System.Windows.Forms.TextBox txtDeptorAccount;
        internal System.Windows.Forms.LinkLabel lnkSubcategory;
        internal System.Windows.Forms.TextBox txtSubcategory;

        private void InitializeComponent()
        {
            this.datePicker1 = new GALRIRIX.Common.Controls.DatePicker();
            this.datePicker2 = new GALRIRIX.Common.Controls.DatePicker();
            this.lnkPayer = new System.Windows.Forms.LinkLabel();
            this.lblPayer = new System.Windows.Forms.Label();
            this.txtPayer = new System.Windows.Forms.TextBox();
            this.txtTransactionDate = new System.Windows.Forms.TextBox();
            this.Label9 = new System.Windows.Forms.Label();
            this.txtDocumentType = new System.Windows.Forms.TextBox();
            this.Label8 = new System.Windows.Forms.Label();
            this.txtDoumentNumber = new System.Windows.Forms.TextBox();
            this.Label7 = new System.Windows.Forms.Label();
            this.lblDeptorAccount = new System.Windows.Forms.Label();
            this.txtDocumentDate = new System.Windows.Forms.TextBox();
            this.Label6 = new System.Windows.Forms.Label();
            this.Label3 = new System.Windows.Forms.Label();
            this.txtNotes = new System.Windows.Forms.TextBox();
            this.label10 = new System.Windows.Forms.Label();
            this.Label5 = new System.Windows.Forms.Label();
            this.txtAmount = new System.Windows.Forms.TextBox();
            this.cmbAccountTarget = new System.Windows.Forms.ComboBox();
            this.Label4 = new System.Windows.Forms.Label();
            this.lblSubcategory = new System.Windows.Forms.Label();
            this.lblCategory = new System.Windows.Forms.Label();
            this.txtBasePayment = new System.Windows.Forms.TextBox();
            this.label11 = new System.Windows.Forms.Label();
            this.txtCategory = new System.Windows.Forms.TextBox();
            this.lnkCategory = new System.Windows.Forms.LinkLabel();
            this.lnkDeptorAccount = new System.Windows.Forms.LinkLabel();
            this.txtDeptorAccount = new System.Windows.Forms.TextBox();
            this.lnkSubcategory = new System.Windows.Forms.LinkLabel();
            this.txtSubcategory = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // datePicker1
            // 
            this.datePicker1.Location = new System.Drawing.Point(273, 8);
            this.datePicker1.Name = "datePicker1";
            this.datePicker1.Size = new System.Drawing.Size(16, 16);
            this.datePicker1.TabIndex = 43;
            // 
            // datePicker2
            // 
            this.datePicker2.Location = new System.Drawing.Point(273, 88);
            this.datePicker2.Name = "datePicker2";
            this.datePicker2.Size = new System.Drawing.Size(16, 16);
            this.datePicker2.TabIndex = 43;
            // 
            // lnkPayer
            // 
            this.lnkPayer.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lnkPayer.AutoSize = true;
            this.lnkPayer.Location = new System.Drawing.Point(428, 63);
            this.lnkPayer.Name = "lnkPayer";
            this.lnkPayer.Size = new System.Drawing.Size(176, 17);
            this.lnkPayer.TabIndex = 31;
            this.lnkPayer.TabStop = true;
            this.lnkPayer.Text = "Выбрать из контрагентов";
            // 
            // lblPayer
            // 
            this.lblPayer.AutoSize = true;
            this.lblPayer.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lblPayer.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.lblPayer.Location = new System.Drawing.Point(14, 59);
            this.lblPayer.Name = "lblPayer";
            this.lblPayer.Size = new System.Drawing.Size(91, 17);
            this.lblPayer.TabIndex = 30;
            this.lblPayer.Text = "Получатель:";
            // 
            // txtPayer
            // 
            this.txtPayer.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.txtPayer.Location = new System.Drawing.Point(171, 59);
            this.txtPayer.MaxLength = 255;
            this.txtPayer.Name = "txtPayer";
            this.txtPayer.Size = new System.Drawing.Size(253, 24);
            this.txtPayer.TabIndex = 29;
            this.txtPayer.WordWrap = false;
            // 
            // txtTransactionDate
            // 
            this.txtTransactionDate.Location = new System.Drawing.Point(171, 85);
            this.txtTransactionDate.MaxLength = 50;
            this.txtTransactionDate.Name = "txtTransactionDate";
            this.txtTransactionDate.Size = new System.Drawing.Size(96, 24);
            this.txtTransactionDate.TabIndex = 26;
            this.txtTransactionDate.WordWrap = false;
            // 
            // Label9
            // 
            this.Label9.AutoSize = true;
            this.Label9.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label9.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.Label9.Location = new System.Drawing.Point(14, 85);
            this.Label9.Name = "Label9";
            this.Label9.Size = new System.Drawing.Size(104, 17);
            this.Label9.TabIndex = 25;
            this.Label9.Text = "Дата платежа:";
            // 
            // txtDocumentType
            // 
            this.txtDocumentType.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.txtDocumentType.Location = new System.Drawing.Point(171, 34);
            this.txtDocumentType.MaxLength = 50;
            this.txtDocumentType.Name = "txtDocumentType";
            this.txtDocumentType.Size = new System.Drawing.Size(433, 24);
            this.txtDocumentType.TabIndex = 2;
            this.txtDocumentType.WordWrap = false;
            // 
            // Label8
            // 
            this.Label8.AutoSize = true;
            this.Label8.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label8.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.Label8.Location = new System.Drawing.Point(14, 34);
            this.Label8.Name = "Label8";
            this.Label8.Size = new System.Drawing.Size(111, 17);
            this.Label8.TabIndex = 21;
            this.Label8.Text = "Тип документа:";
            // 
            // txtDoumentNumber
            // 
            this.txtDoumentNumber.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtDoumentNumber.Location = new System.Drawing.Point(508, 8);
            this.txtDoumentNumber.MaxLength = 50;
            this.txtDoumentNumber.Name = "txtDoumentNumber";
            this.txtDoumentNumber.Size = new System.Drawing.Size(96, 24);
            this.txtDoumentNumber.TabIndex = 1;
            this.txtDoumentNumber.WordWrap = false;
            // 
            // Label7
            // 
            this.Label7.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.Label7.AutoSize = true;
            this.Label7.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label7.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.Label7.Location = new System.Drawing.Point(372, 8);
            this.Label7.Name = "Label7";
            this.Label7.Size = new System.Drawing.Size(128, 17);
            this.Label7.TabIndex = 19;
            this.Label7.Text = "Номер документа:";
            // 
            // lblDeptorAccount
            // 
            this.lblDeptorAccount.AutoSize = true;
            this.lblDeptorAccount.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lblDeptorAccount.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.lblDeptorAccount.Location = new System.Drawing.Point(14, 214);
            this.lblDeptorAccount.Name = "lblDeptorAccount";
            this.lblDeptorAccount.Size = new System.Drawing.Size(122, 17);
            this.lblDeptorAccount.TabIndex = 15;
            this.lblDeptorAccount.Text = "Банковский счет:";
            // 
            // txtDocumentDate
            // 
            this.txtDocumentDate.Location = new System.Drawing.Point(171, 5);
            this.txtDocumentDate.MaxLength = 50;
            this.txtDocumentDate.Name = "txtDocumentDate";
            this.txtDocumentDate.Size = new System.Drawing.Size(96, 24);
            this.txtDocumentDate.TabIndex = 0;
            this.txtDocumentDate.WordWrap = false;
            // 
            // Label6
            // 
            this.Label6.AutoSize = true;
            this.Label6.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label6.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.Label6.Location = new System.Drawing.Point(14, 8);
            this.Label6.Name = "Label6";
            this.Label6.Size = new System.Drawing.Size(119, 17);
            this.Label6.TabIndex = 0;
            this.Label6.Text = "Дата документа:";
            // 
            // Label3
            // 
            this.Label3.AutoSize = true;
            this.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label3.ForeColor = System.Drawing.SystemColors.GrayText;
            this.Label3.Location = new System.Drawing.Point(380, 114);
            this.Label3.Name = "Label3";
            this.Label3.Size = new System.Drawing.Size(210, 17);
            this.Label3.TabIndex = 8;
            this.Label3.Text = "Откуда списываются средства";
            // 
            // txtNotes
            // 
            this.txtNotes.AcceptsReturn = true;
            this.txtNotes.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.txtNotes.Location = new System.Drawing.Point(171, 267);
            this.txtNotes.Multiline = true;
            this.txtNotes.Name = "txtNotes";
            this.txtNotes.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtNotes.Size = new System.Drawing.Size(427, 39);
            this.txtNotes.TabIndex = 9;
            // 
            // label10
            // 
            this.label10.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.label10.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.label10.Location = new System.Drawing.Point(14, 270);
            this.label10.Name = "label10";
            this.label10.Size = new System.Drawing.Size(84, 14);
            this.label10.TabIndex = 17;
            this.label10.Text = "Примечание:";
            // 
            // Label5
            // 
            this.Label5.AutoSize = true;
            this.Label5.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label5.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.Label5.Location = new System.Drawing.Point(14, 138);
            this.Label5.Name = "Label5";
            this.Label5.Size = new System.Drawing.Size(55, 17);
            this.Label5.TabIndex = 9;
            this.Label5.Text = "Сумма:";
            // 
            // txtAmount
            // 
            this.txtAmount.Location = new System.Drawing.Point(171, 135);
            this.txtAmount.MaxLength = 12;
            this.txtAmount.Name = "txtAmount";
            this.txtAmount.Size = new System.Drawing.Size(152, 24);
            this.txtAmount.TabIndex = 5;
            this.txtAmount.WordWrap = false;
            // 
            // cmbAccountTarget
            // 
            this.cmbAccountTarget.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbAccountTarget.ItemHeight = 17;
            this.cmbAccountTarget.Location = new System.Drawing.Point(171, 110);
            this.cmbAccountTarget.Name = "cmbAccountTarget";
            this.cmbAccountTarget.Size = new System.Drawing.Size(201, 25);
            this.cmbAccountTarget.TabIndex = 4;
            // 
            // Label4
            // 
            this.Label4.AutoSize = true;
            this.Label4.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label4.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.Label4.Location = new System.Drawing.Point(14, 110);
            this.Label4.Name = "Label4";
            this.Label4.Size = new System.Drawing.Size(71, 17);
            this.Label4.TabIndex = 6;
            this.Label4.Text = "Со счета:";
            // 
            // lblSubcategory
            // 
            this.lblSubcategory.AutoSize = true;
            this.lblSubcategory.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lblSubcategory.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.lblSubcategory.Location = new System.Drawing.Point(14, 188);
            this.lblSubcategory.Name = "lblSubcategory";
            this.lblSubcategory.Size = new System.Drawing.Size(161, 17);
            this.lblSubcategory.TabIndex = 13;
            this.lblSubcategory.Text = "Подкатегория расхода:";
            // 
            // lblCategory
            // 
            this.lblCategory.AutoSize = true;
            this.lblCategory.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lblCategory.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.lblCategory.Location = new System.Drawing.Point(14, 164);
            this.lblCategory.Name = "lblCategory";
            this.lblCategory.Size = new System.Drawing.Size(137, 17);
            this.lblCategory.TabIndex = 11;
            this.lblCategory.Text = "Категория расхода:";
            // 
            // txtBasePayment
            // 
            this.txtBasePayment.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.txtBasePayment.Location = new System.Drawing.Point(171, 239);
            this.txtBasePayment.MaxLength = 255;
            this.txtBasePayment.Name = "txtBasePayment";
            this.txtBasePayment.Size = new System.Drawing.Size(432, 24);
            this.txtBasePayment.TabIndex = 32;
            this.txtBasePayment.WordWrap = false;
            // 
            // label11
            // 
            this.label11.AutoSize = true;
            this.label11.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.label11.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.label11.Location = new System.Drawing.Point(13, 241);
            this.label11.Name = "label11";
            this.label11.Size = new System.Drawing.Size(142, 17);
            this.label11.TabIndex = 33;
            this.label11.Text = "Основание платежа:";
            // 
            // txtCategory
            // 
            this.txtCategory.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.txtCategory.Location = new System.Drawing.Point(171, 163);
            this.txtCategory.MaxLength = 255;
            this.txtCategory.Name = "txtCategory";
            this.txtCategory.Size = new System.Drawing.Size(350, 24);
            this.txtCategory.TabIndex = 44;
            this.txtCategory.WordWrap = false;
            // 
            // lnkCategory
            // 
            this.lnkCategory.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lnkCategory.AutoSize = true;
            this.lnkCategory.Location = new System.Drawing.Point(527, 166);
            this.lnkCategory.Name = "lnkCategory";
            this.lnkCategory.Size = new System.Drawing.Size(76, 17);
            this.lnkCategory.TabIndex = 45;
            this.lnkCategory.TabStop = true;
            this.lnkCategory.Text = "Выбрать...";
            // 
            // lnkDeptorAccount
            // 
            this.lnkDeptorAccount.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lnkDeptorAccount.AutoSize = true;
            this.lnkDeptorAccount.Location = new System.Drawing.Point(527, 216);
            this.lnkDeptorAccount.Name = "lnkDeptorAccount";
            this.lnkDeptorAccount.Size = new System.Drawing.Size(76, 17);
            this.lnkDeptorAccount.TabIndex = 47;
            this.lnkDeptorAccount.TabStop = true;
            this.lnkDeptorAccount.Text = "Выбрать...";
            // 
            // txtDeptorAccount
            // 
            this.txtDeptorAccount.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.txtDeptorAccount.Location = new System.Drawing.Point(171, 213);
            this.txtDeptorAccount.MaxLength = 255;
            this.txtDeptorAccount.Name = "txtDeptorAccount";
            this.txtDeptorAccount.ReadOnly = true;
            this.txtDeptorAccount.Size = new System.Drawing.Size(350, 24);
            this.txtDeptorAccount.TabIndex = 46;
            this.txtDeptorAccount.WordWrap = false;
            // 
            // lnkSubcategory
            // 
            this.lnkSubcategory.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lnkSubcategory.AutoSize = true;
            this.lnkSubcategory.Location = new System.Drawing.Point(527, 191);
            this.lnkSubcategory.Name = "lnkSubcategory";
            this.lnkSubcategory.Size = new System.Drawing.Size(76, 17);
            this.lnkSubcategory.TabIndex = 49;
            this.lnkSubcategory.TabStop = true;
            this.lnkSubcategory.Text = "Выбрать...";
            // 
            // txtSubcategory
            // 
            this.txtSubcategory.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.txtSubcategory.Location = new System.Drawing.Point(171, 188);
            this.txtSubcategory.MaxLength = 255;
            this.txtSubcategory.Name = "txtSubcategory";
            this.txtSubcategory.Size = new System.Drawing.Size(350, 24);
            this.txtSubcategory.TabIndex = 48;
            this.txtSubcategory.WordWrap = false;
            // 
            // UCOutcome
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 17F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.lnkSubcategory);
            this.Controls.Add(this.txtSubcategory);
            this.Controls.Add(this.lnkDeptorAccount);
            this.Controls.Add(this.txtDeptorAccount);
            this.Controls.Add(this.lnkCategory);
            this.Controls.Add(this.txtCategory);
            this.Controls.Add(this.datePicker1);
            this.Controls.Add(this.txtBasePayment);
            this.Controls.Add(this.label11);
            this.Controls.Add(this.lnkPayer);
            this.Controls.Add(this.lblPayer);
            this.Controls.Add(this.txtPayer);
            this.Controls.Add(this.txtTransactionDate);
            this.Controls.Add(this.Label9);
            this.Controls.Add(this.txtDocumentType);
            this.Controls.Add(this.Label8);
            this.Controls.Add(this.txtDoumentNumber);
            this.Controls.Add(this.Label7);
            this.Controls.Add(this.lblDeptorAccount);
            this.Controls.Add(this.txtDocumentDate);
            this.Controls.Add(this.Label6);
            this.Controls.Add(this.Label3);
            this.Controls.Add(this.txtNotes);
            this.Controls.Add(this.label10);
            this.Controls.Add(this.Label5);
            this.Controls.Add(this.txtAmount);
            this.Controls.Add(this.cmbAccountTarget);
            this.Controls.Add(this.Label4);
            this.Controls.Add(this.lblSubcategory);
            this.Controls.Add(this.lblCategory);
            this.Controls.Add(this.datePicker2);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.Name = "UCOutcome";
            this.Padding = new System.Windows.Forms.Padding(4);
            this.Size = new System.Drawing.Size(617, 314);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
