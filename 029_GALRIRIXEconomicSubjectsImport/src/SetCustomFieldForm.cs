/*
 * A small dialog for entering one or more custom field names separated by commas. As text is
 * typed, the handler checks it against the pattern shared with UCCustomFields and looks for
 * repeated names. While the text is invalid it tints the box and disables OK. OK and Cancel close
 * with their dialog results, and the caller reads the names back through CustomFieldCollection or
 * CustomFieldName.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using GALRIRIX.Economic.Subjects.UI;
using System.Text.RegularExpressions;
namespace GALRIRIX.Economic.Subjects.Import
{
    public class SetCustomFieldForm : Form
    {
        private System.ComponentModel.IContainer components = null;
        private Button btnOk;
        private Button btnCancel;
        private Label lblCustomFieldName;
        private TextBox txtCustomFieldName;
        private Label lblHelp;
        private Label label2;
        /// <summary>
        /// Конструктор
        /// </summary>
        public SetCustomFieldForm()
        {
            InitializeComponent();
            // Focus starts in the name box so typing can begin at once.
            ActiveControl = txtCustomFieldName;
        }
        /// <summary>
        /// Splits the raw text on commas without trimming, so "a, b" gives "a" and " b". Empty text
        /// gives an empty list rather than one empty string.
        /// </summary>
        public IList<string> CustomFieldCollection
        {
            get
            {
                if (!string.IsNullOrEmpty(txtCustomFieldName.Text))
                {
                    string customFieldName = txtCustomFieldName.Text;
                    return customFieldName.Split(',');
                }
                else
                    return new List<string>();
            }
        }
        /// <summary>
        /// Имя пользовательского поля (Get, Set)
        /// </summary>
        public string CustomFieldName
        {
            get { return txtCustomFieldName.Text; }
            set { txtCustomFieldName.Text = value; }
        }
        /// <summary>
        /// Текстовое представление объекта
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            return CustomFieldName;
        }
        /// <summary>
        /// Метод обрабатывает событие, когда изменяется текст имени 
        /// пользовательского поля
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void txtCustomFieldName_TextChanged(object sender, EventArgs e)
        {
            // Empty text counts as valid and keeps OK enabled. Non-empty text must first match the
            // pattern; after that, the duplicate check can still mark it invalid but never makes
            // it valid again.
            string sText = txtCustomFieldName.Text;
            if (!string.IsNullOrEmpty(sText))
            {
                if (Regex.IsMatch(sText, UCCustomFields.CustomFieldNamePattern))
                {
                    txtCustomFieldName.BackColor = Color.White;
                    btnOk.Enabled = true;
                }
                else
                {
                    txtCustomFieldName.BackColor = Color.Wheat;
                    btnOk.Enabled = false;
                }
                /////Проверяем повтор пользовательских полей!!
                string[] arrCustomFieldName = sText.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                // Every pair of positions is compared with exact, case-sensitive equality, and
                // empty pieces were dropped by the split. So "a,,a" is caught as a repeat, while
                // "a, a" is not, because " a" differs from "a".
                for (int i = 0; i < arrCustomFieldName.Length; i++)
                {
                    for (int j = 0; j < arrCustomFieldName.Length; j++)
                    {
                        if (arrCustomFieldName[i] == arrCustomFieldName[j] && i != j)
                        {
                            txtCustomFieldName.BackColor = Color.Wheat;
                            btnOk.Enabled = false;
                        }
                    }
                }
            }
            else
            {
                txtCustomFieldName.BackColor = Color.White;
                btnOk.Enabled = true;
            }
        }  
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        private void InitializeComponent()
        {
            this.btnOk = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.lblCustomFieldName = new System.Windows.Forms.Label();
            this.txtCustomFieldName = new System.Windows.Forms.TextBox();
            this.lblHelp = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // btnOk
            // 
            this.btnOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOk.Location = new System.Drawing.Point(297, 71);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(75, 23);
            this.btnOk.TabIndex = 0;
            this.btnOk.Text = "ОК";
            this.btnOk.UseVisualStyleBackColor = true;
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(378, 71);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 1;
            this.btnCancel.Text = "Отмена";
            this.btnCancel.UseVisualStyleBackColor = true;
            // 
            // lblCustomFieldName
            // 
            this.lblCustomFieldName.AutoSize = true;
            this.lblCustomFieldName.Location = new System.Drawing.Point(12, 18);
            this.lblCustomFieldName.Name = "lblCustomFieldName";
            this.lblCustomFieldName.Size = new System.Drawing.Size(60, 13);
            this.lblCustomFieldName.TabIndex = 2;
            this.lblCustomFieldName.Text = "Название:";
            // 
            // txtCustomFieldName
            // 
            this.txtCustomFieldName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.txtCustomFieldName.Location = new System.Drawing.Point(78, 15);
            this.txtCustomFieldName.Name = "txtCustomFieldName";
            this.txtCustomFieldName.Size = new System.Drawing.Size(375, 20);
            this.txtCustomFieldName.TabIndex = 3;
            this.txtCustomFieldName.TextChanged += new System.EventHandler(this.txtCustomFieldName_TextChanged);
            // 
            // lblHelp
            // 
            this.lblHelp.AutoSize = true;
            this.lblHelp.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lblHelp.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
            this.lblHelp.Location = new System.Drawing.Point(12, 38);
            this.lblHelp.Name = "lblHelp";
            this.lblHelp.Size = new System.Drawing.Size(434, 13);
            this.lblHelp.TabIndex = 4;
            this.lblHelp.Text = "Для того чтобы ввести несколько названий Вы должны их записать через запятую";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.label2.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
            this.label2.Location = new System.Drawing.Point(12, 51);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(343, 13);
            this.label2.TabIndex = 29;
            this.label2.Text = "Разрешенными для ввода символами являются буквы и пробелы";
            // 
            // SetCustomFieldForm
            // 
            this.AcceptButton = this.btnOk;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(465, 106);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.lblHelp);
            this.Controls.Add(this.txtCustomFieldName);
            this.Controls.Add(this.lblCustomFieldName);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOk);
            this.Name = "SetCustomFieldForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Ввести пользовательское поле";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
