using System.ComponentModel;
using System.Windows.Forms;

namespace GALRIRIX.PrintEnvelope.CustomBlank.UI
{
	partial class UCPostLetterFields : System.Windows.Forms.UserControl
	{
        private IContainer components;
        protected TextBox txtSpecialNotes;
		private System.Windows.Forms.NumericUpDown nFeeForShipping;
		private System.Windows.Forms.NumericUpDown nAmountOfCOD;
		private System.Windows.Forms.NumericUpDown nPrice;
		private System.Windows.Forms.NumericUpDown nWeight;
		private System.Windows.Forms.Label lbSpecialNotes;
		private System.Windows.Forms.Label lbFeeForShipping;
		private System.Windows.Forms.Label lbCOD;
		private System.Windows.Forms.Label lbPrice;
		private System.Windows.Forms.Label lbWeight;
		#region Windows Form Designer generated code
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
		    if (disposing && this.components != null)
		    {
		        this.components.Dispose();
		    }
		    base.Dispose(disposing);
		}
        #endregion
        private void InitializeComponent()
        {
            this.txtSpecialNotes = new System.Windows.Forms.TextBox();
            this.nFeeForShipping = new System.Windows.Forms.NumericUpDown();
            this.nAmountOfCOD = new System.Windows.Forms.NumericUpDown();
            this.nPrice = new System.Windows.Forms.NumericUpDown();
            this.nWeight = new System.Windows.Forms.NumericUpDown();
            this.lbSpecialNotes = new System.Windows.Forms.Label();
            this.lbFeeForShipping = new System.Windows.Forms.Label();
            this.lbCOD = new System.Windows.Forms.Label();
            this.lbPrice = new System.Windows.Forms.Label();
            this.lbWeight = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.nFeeForShipping)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.nAmountOfCOD)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.nPrice)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.nWeight)).BeginInit();
            this.SuspendLayout();
            // 
            // txtSpecialNotes
            // 
            this.txtSpecialNotes.AcceptsReturn = true;
            this.txtSpecialNotes.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtSpecialNotes.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.txtSpecialNotes.Location = new System.Drawing.Point(3, 18);
            this.txtSpecialNotes.MaxLength = 32000;
            this.txtSpecialNotes.Multiline = true;
            this.txtSpecialNotes.Name = "txtSpecialNotes";
            this.txtSpecialNotes.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtSpecialNotes.Size = new System.Drawing.Size(227, 34);
            this.txtSpecialNotes.TabIndex = 0;
            // 
            // nFeeForShipping
            // 
            this.nFeeForShipping.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.nFeeForShipping.DecimalPlaces = 2;
            this.nFeeForShipping.Location = new System.Drawing.Point(169, 141);
            this.nFeeForShipping.Margin = new System.Windows.Forms.Padding(0);
            this.nFeeForShipping.Maximum = new decimal(new int[] {
            99999999,
            0,
            0,
            0});
            this.nFeeForShipping.Name = "nFeeForShipping";
            this.nFeeForShipping.Size = new System.Drawing.Size(61, 20);
            this.nFeeForShipping.TabIndex = 4;
            // 
            // nAmountOfCOD
            // 
            this.nAmountOfCOD.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.nAmountOfCOD.DecimalPlaces = 2;
            this.nAmountOfCOD.Location = new System.Drawing.Point(169, 113);
            this.nAmountOfCOD.Maximum = new decimal(new int[] {
            -1486618625,
            232830643,
            0,
            0});
            this.nAmountOfCOD.Name = "nAmountOfCOD";
            this.nAmountOfCOD.Size = new System.Drawing.Size(61, 20);
            this.nAmountOfCOD.TabIndex = 3;
            // 
            // nPrice
            // 
            this.nPrice.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.nPrice.DecimalPlaces = 2;
            this.nPrice.Location = new System.Drawing.Point(169, 86);
            this.nPrice.Maximum = new decimal(new int[] {
            -1486618625,
            232830643,
            0,
            0});
            this.nPrice.Name = "nPrice";
            this.nPrice.Size = new System.Drawing.Size(61, 20);
            this.nPrice.TabIndex = 2;
            // 
            // nWeight
            // 
            this.nWeight.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.nWeight.DecimalPlaces = 3;
            this.nWeight.Increment = new decimal(new int[] {
            1,
            0,
            0,
            196608});
            this.nWeight.Location = new System.Drawing.Point(169, 59);
            this.nWeight.Maximum = new decimal(new int[] {
            -1486618625,
            232830643,
            0,
            0});
            this.nWeight.Name = "nWeight";
            this.nWeight.Size = new System.Drawing.Size(61, 20);
            this.nWeight.TabIndex = 1;
            // 
            // lbSpecialNotes
            // 
            this.lbSpecialNotes.AutoSize = true;
            this.lbSpecialNotes.Location = new System.Drawing.Point(3, 0);
            this.lbSpecialNotes.Name = "lbSpecialNotes";
            this.lbSpecialNotes.Size = new System.Drawing.Size(95, 13);
            this.lbSpecialNotes.TabIndex = 51;
            this.lbSpecialNotes.Text = "Особые отметки:";
            // 
            // lbFeeForShipping
            // 
            this.lbFeeForShipping.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lbFeeForShipping.AutoSize = true;
            this.lbFeeForShipping.Location = new System.Drawing.Point(3, 144);
            this.lbFeeForShipping.Name = "lbFeeForShipping";
            this.lbFeeForShipping.Size = new System.Drawing.Size(114, 13);
            this.lbFeeForShipping.TabIndex = 50;
            this.lbFeeForShipping.Text = "Плата за пересылку:";
            // 
            // lbCOD
            // 
            this.lbCOD.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lbCOD.AutoSize = true;
            this.lbCOD.Location = new System.Drawing.Point(3, 117);
            this.lbCOD.Name = "lbCOD";
            this.lbCOD.Size = new System.Drawing.Size(160, 13);
            this.lbCOD.TabIndex = 49;
            this.lbCOD.Text = "Сумма наложенного платежа:";
            // 
            // lbPrice
            // 
            this.lbPrice.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lbPrice.AutoSize = true;
            this.lbPrice.Location = new System.Drawing.Point(3, 90);
            this.lbPrice.Name = "lbPrice";
            this.lbPrice.Size = new System.Drawing.Size(164, 13);
            this.lbPrice.TabIndex = 48;
            this.lbPrice.Text = "Сумма объявленной ценности:";
            // 
            // lbWeight
            // 
            this.lbWeight.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lbWeight.AutoSize = true;
            this.lbWeight.Location = new System.Drawing.Point(3, 63);
            this.lbWeight.Name = "lbWeight";
            this.lbWeight.Size = new System.Drawing.Size(29, 13);
            this.lbWeight.TabIndex = 47;
            this.lbWeight.Text = "Вес:";
            // 
            // UCPostLetterFields
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.txtSpecialNotes);
            this.Controls.Add(this.nFeeForShipping);
            this.Controls.Add(this.nAmountOfCOD);
            this.Controls.Add(this.nPrice);
            this.Controls.Add(this.nWeight);
            this.Controls.Add(this.lbSpecialNotes);
            this.Controls.Add(this.lbFeeForShipping);
            this.Controls.Add(this.lbCOD);
            this.Controls.Add(this.lbPrice);
            this.Controls.Add(this.lbWeight);
            this.Name = "UCPostLetterFields";
            this.Size = new System.Drawing.Size(232, 164);
            ((System.ComponentModel.ISupportInitialize)(this.nFeeForShipping)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.nAmountOfCOD)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.nPrice)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.nWeight)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
	}
}
