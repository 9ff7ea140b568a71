/*
 * A user control that edits the border-printing flag and the four page margins kept in the shared
 * Settings instance. DataLoad copies the settings into the check box and the four numeric fields,
 * and DataSave writes them back as floats. The control calls neither method itself, so the host
 * must call DataLoad before showing it and DataSave to keep the edits. A check change, a value
 * change or a key press in a numeric field raises ChangeEvent.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;

namespace GALRIRIX.PrintEnvelope
{
	public class UCPrintSomeEnv : System.Windows.Forms.UserControl
	{
		public delegate void ChangeHandler();
		/// <summary>
		/// Raised with no arguments, so subscribers must read the values back themselves.
		/// </summary>
		public event ChangeHandler ChangeEvent;

		private System.Windows.Forms.Label lblBottom;
		private System.Windows.Forms.Label lblTop;
		private System.Windows.Forms.Label lblRight;
		private System.Windows.Forms.Label lblLeft;
		private System.Windows.Forms.Label lblMargin;
		private System.Windows.Forms.CheckBox checkPrintBorder;
		private System.Windows.Forms.NumericUpDown nMarginLeft;
		private System.Windows.Forms.NumericUpDown nMarginRight;
		private System.Windows.Forms.NumericUpDown nMagrinTop;
		private System.Windows.Forms.NumericUpDown nMarginBottom;

		private System.ComponentModel.IContainer components;

		public UCPrintSomeEnv()
		{
			this.InitializeComponent();
		}

		public void DataLoad()
		{
			Settings settings = Settings.GetInstance();
			// Assigning these programmatically fires CheckedChanged or ValueChanged when the value
			// differs, so DataLoad itself can raise ChangeEvent.
			this.checkPrintBorder.Checked	= settings.APrintBorder;
			// NumericUpDown.Value throws ArgumentOutOfRangeException outside Minimum..Maximum, so
			// a stored margin beyond the designer limits makes DataLoad fail.
			this.nMarginLeft.Value			= (decimal)settings.AMarginLeft;
			this.nMagrinTop.Value			= (decimal)settings.AMarginTop;
			this.nMarginRight.Value			= (decimal)settings.AMarginRight;
			this.nMarginBottom.Value		= (decimal)settings.AMarginBottom;
		}

		public void DataSave()
		{
			Settings settings = Settings.GetInstance();
			settings.APrintBorder = this.checkPrintBorder.Checked;
			settings.AMarginLeft = (float)this.nMarginLeft.Value;
			settings.AMarginTop = (float)this.nMagrinTop.Value;
			settings.AMarginRight = (float)this.nMarginRight.Value;
			settings.AMarginBottom = (float)this.nMarginBottom.Value;
		}

		/// <summary>
		/// InitializeComponent never assigns components, so it stays null and the check skips it.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.lblBottom = new System.Windows.Forms.Label();
			this.lblTop = new System.Windows.Forms.Label();
			this.lblRight = new System.Windows.Forms.Label();
			this.lblLeft = new System.Windows.Forms.Label();
			this.lblMargin = new System.Windows.Forms.Label();
			this.checkPrintBorder = new System.Windows.Forms.CheckBox();
			this.nMarginLeft = new System.Windows.Forms.NumericUpDown();
			this.nMarginRight = new System.Windows.Forms.NumericUpDown();
			this.nMagrinTop = new System.Windows.Forms.NumericUpDown();
			this.nMarginBottom = new System.Windows.Forms.NumericUpDown();
			((System.ComponentModel.ISupportInitialize)(this.nMarginLeft)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.nMarginRight)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.nMagrinTop)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.nMarginBottom)).BeginInit();
			this.SuspendLayout();
			// 
			// lblBottom
			// 
			this.lblBottom.AutoSize = true;
			this.lblBottom.Location = new System.Drawing.Point(166, 84);
			this.lblBottom.Name = "lblBottom";
			this.lblBottom.Size = new System.Drawing.Size(41, 13);
			this.lblBottom.TabIndex = 11;
			this.lblBottom.Text = "Снизу:";
			// 
			// lblTop
			// 
			this.lblTop.AutoSize = true;
			this.lblTop.Location = new System.Drawing.Point(166, 57);
			this.lblTop.Name = "lblTop";
			this.lblTop.Size = new System.Drawing.Size(48, 13);
			this.lblTop.TabIndex = 10;
			this.lblTop.Text = "Сверху:";
			// 
			// lblRight
			// 
			this.lblRight.AutoSize = true;
			this.lblRight.Location = new System.Drawing.Point(23, 84);
			this.lblRight.Name = "lblRight";
			this.lblRight.Size = new System.Drawing.Size(48, 13);
			this.lblRight.TabIndex = 9;
			this.lblRight.Text = "Справа:";
			// 
			// lblLeft
			// 
			this.lblLeft.AutoSize = true;
			this.lblLeft.Location = new System.Drawing.Point(23, 57);
			this.lblLeft.Name = "lblLeft";
			this.lblLeft.Size = new System.Drawing.Size(42, 13);
			this.lblLeft.TabIndex = 8;
			this.lblLeft.Text = "Слева:";
			// 
			// lblMargin
			// 
			this.lblMargin.AutoSize = true;
			this.lblMargin.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.lblMargin.Location = new System.Drawing.Point(4, 32);
			this.lblMargin.Name = "lblMargin";
			this.lblMargin.Size = new System.Drawing.Size(68, 13);
			this.lblMargin.TabIndex = 7;
			this.lblMargin.Text = "Поля (мм):";
			this.lblMargin.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// checkPrintBorder
			// 
			this.checkPrintBorder.AutoSize = true;
			this.checkPrintBorder.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.checkPrintBorder.Location = new System.Drawing.Point(3, 5);
			this.checkPrintBorder.Name = "checkPrintBorder";
			this.checkPrintBorder.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
			this.checkPrintBorder.Size = new System.Drawing.Size(189, 17);
			this.checkPrintBorder.TabIndex = 6;
			this.checkPrintBorder.Text = "Печатать границы бланков";
			this.checkPrintBorder.UseVisualStyleBackColor = true;
			this.checkPrintBorder.CheckedChanged += new System.EventHandler(this.CheckedChanged);
			// 
			// nMarginLeft
			// 
			this.nMarginLeft.DecimalPlaces = 2;
			this.nMarginLeft.Location = new System.Drawing.Point(78, 55);
			this.nMarginLeft.Maximum = new decimal(new int[] {
            99999,
            0,
            0,
            131072});
			this.nMarginLeft.Minimum = new decimal(new int[] {
            99999,
            0,
            0,
            -2147352576});
			this.nMarginLeft.Name = "nMarginLeft";
			this.nMarginLeft.Size = new System.Drawing.Size(56, 21);
			this.nMarginLeft.TabIndex = 12;
			this.nMarginLeft.ValueChanged += new System.EventHandler(this.ValueChanged);
			this.nMarginLeft.KeyDown += new System.Windows.Forms.KeyEventHandler(this.KeyDown);
			// 
			// nMarginRight
			// 
			this.nMarginRight.DecimalPlaces = 2;
			this.nMarginRight.Location = new System.Drawing.Point(78, 82);
			this.nMarginRight.Maximum = new decimal(new int[] {
            99999,
            0,
            0,
            131072});
			this.nMarginRight.Minimum = new decimal(new int[] {
            99999,
            0,
            0,
            -2147352576});
			this.nMarginRight.Name = "nMarginRight";
			this.nMarginRight.Size = new System.Drawing.Size(56, 21);
			this.nMarginRight.TabIndex = 13;
			this.nMarginRight.ValueChanged += new System.EventHandler(this.ValueChanged);
			this.nMarginRight.KeyDown += new System.Windows.Forms.KeyEventHandler(this.KeyDown);
			// 
			// nMagrinTop
			// 
			this.nMagrinTop.DecimalPlaces = 2;
			this.nMagrinTop.Location = new System.Drawing.Point(221, 55);
			this.nMagrinTop.Maximum = new decimal(new int[] {
            99999,
            0,
            0,
            131072});
			this.nMagrinTop.Minimum = new decimal(new int[] {
            99999,
            0,
            0,
            -2147352576});
			this.nMagrinTop.Name = "nMagrinTop";
			this.nMagrinTop.Size = new System.Drawing.Size(56, 21);
			this.nMagrinTop.TabIndex = 14;
			this.nMagrinTop.ValueChanged += new System.EventHandler(this.ValueChanged);
			this.nMagrinTop.KeyDown += new System.Windows.Forms.KeyEventHandler(this.KeyDown);
			// 
			// nMarginBottom
			// 
			this.nMarginBottom.DecimalPlaces = 2;
			this.nMarginBottom.Location = new System.Drawing.Point(221, 82);
			this.nMarginBottom.Maximum = new decimal(new int[] {
            99999,
            0,
            0,
            131072});
			this.nMarginBottom.Minimum = new decimal(new int[] {
            99999,
            0,
            0,
            -2147352576});
			this.nMarginBottom.Name = "nMarginBottom";
			this.nMarginBottom.Size = new System.Drawing.Size(56, 21);
			this.nMarginBottom.TabIndex = 15;
			this.nMarginBottom.ValueChanged += new System.EventHandler(this.ValueChanged);
			this.nMarginBottom.KeyDown += new System.Windows.Forms.KeyEventHandler(this.KeyDown);
			// 
			// UCPrintSomeEnv
			// 
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
			this.Controls.Add(this.nMarginBottom);
			this.Controls.Add(this.nMagrinTop);
			this.Controls.Add(this.nMarginRight);
			this.Controls.Add(this.nMarginLeft);
			this.Controls.Add(this.lblBottom);
			this.Controls.Add(this.lblTop);
			this.Controls.Add(this.lblRight);
			this.Controls.Add(this.lblLeft);
			this.Controls.Add(this.lblMargin);
			this.Controls.Add(this.checkPrintBorder);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.Name = "UCPrintSomeEnv";
			this.Size = new System.Drawing.Size(285, 109);
			((System.ComponentModel.ISupportInitialize)(this.nMarginLeft)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.nMarginRight)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.nMagrinTop)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.nMarginBottom)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		private void CheckedChanged(object sender, System.EventArgs e)
		{
			this.ChangeEventRise();
		}

		private void ValueChanged(object sender, System.EventArgs e)
		{
			this.ChangeEventRise();
		}

		/// <summary>
		/// Fires for any key, including keys that leave the value unchanged.
		/// </summary>
		private void KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			this.ChangeEventRise();
		}

		private void ChangeEventRise()
		{
			// Invoking an event that has no subscribers would throw NullReferenceException, hence
			// the check.
			if( this.ChangeEvent != null )
				this.ChangeEvent();
		}

	}
}
