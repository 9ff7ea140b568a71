/*
 * Edits the font name, the bold and italic flags, and the maximum (numX) and minimum (numY) font
 * heights of one specification. AttachSpecifiaction subscribes to the specification's OnChange and
 * copies its values into the editors, with mInUpdate set so the editors' change handlers ignore
 * that copy. Each user edit opens a History revision before writing the value back, and a key
 * press with both checked keys held rolls it back.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;

namespace GALRIRIX.PrintEnvelope.CustomBlank.UI
{
	/// <summary>
	/// Summary description for FieldProp.
	/// </summary>
	public class FieldProp : System.Windows.Forms.UserControl
	{
		private IFieldSpecification mSpec;
		private System.Windows.Forms.GroupBox gbName;
		private System.ComponentModel.Container components = null;
		private System.Windows.Forms.Label lNameY;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.NumericUpDown numY;
		private System.Windows.Forms.NumericUpDown numX;
		private System.Windows.Forms.CheckBox chBold;
		private System.Windows.Forms.CheckBox chItalic;
		private System.Windows.Forms.ComboBox cbFont;
		private bool mInUpdate = false;
		
		public FieldProp()
		{
			InitializeComponent();

			// The font list holds the names of all installed font families and is filled once,
			// here.
			foreach ( FontFamily family in FontFamily.Families )
				this.cbFont.Items.Add( family.Name );
		}

		/// <summary>
		/// Clean up any resources being used.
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
            this.gbName = new System.Windows.Forms.GroupBox();
            this.cbFont = new System.Windows.Forms.ComboBox();
            this.chItalic = new System.Windows.Forms.CheckBox();
            this.chBold = new System.Windows.Forms.CheckBox();
            this.label1 = new System.Windows.Forms.Label();
            this.numY = new System.Windows.Forms.NumericUpDown();
            this.numX = new System.Windows.Forms.NumericUpDown();
            this.lNameY = new System.Windows.Forms.Label();
            this.gbName.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numY)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numX)).BeginInit();
            this.SuspendLayout();
            // 
            // gbName
            // 
            this.gbName.Controls.Add(this.cbFont);
            this.gbName.Controls.Add(this.chItalic);
            this.gbName.Controls.Add(this.chBold);
            this.gbName.Controls.Add(this.label1);
            this.gbName.Controls.Add(this.numY);
            this.gbName.Controls.Add(this.numX);
            this.gbName.Controls.Add(this.lNameY);
            this.gbName.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gbName.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.gbName.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.gbName.Location = new System.Drawing.Point(0, 0);
            this.gbName.Name = "gbName";
            this.gbName.Size = new System.Drawing.Size(256, 136);
            this.gbName.TabIndex = 7;
            this.gbName.TabStop = false;
            this.gbName.Text = "Шрифт";
            // 
            // cbFont
            // 
            this.cbFont.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbFont.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.cbFont.Location = new System.Drawing.Point(8, 24);
            this.cbFont.Name = "cbFont";
            this.cbFont.Size = new System.Drawing.Size(228, 21);
            this.cbFont.TabIndex = 24;
            this.cbFont.SelectedIndexChanged += new System.EventHandler(this.cbFont_SelectedIndexChanged);
            // 
            // chItalic
            // 
            this.chItalic.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.chItalic.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.chItalic.Location = new System.Drawing.Point(84, 52);
            this.chItalic.Name = "chItalic";
            this.chItalic.Size = new System.Drawing.Size(76, 24);
            this.chItalic.TabIndex = 23;
            this.chItalic.Text = "Курсив";
            this.chItalic.CheckedChanged += new System.EventHandler(this.chItalic_CheckedChanged);
            // 
            // chBold
            // 
            this.chBold.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.chBold.Location = new System.Drawing.Point(8, 52);
            this.chBold.Name = "chBold";
            this.chBold.Size = new System.Drawing.Size(76, 24);
            this.chBold.TabIndex = 22;
            this.chBold.Text = "Жирный";
            this.chBold.CheckedChanged += new System.EventHandler(this.chBold_CheckedChanged);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.label1.Location = new System.Drawing.Point(4, 104);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(149, 16);
            this.label1.TabIndex = 17;
            this.label1.Text = "Минимальный размер (мм)";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // numY
            // 
            this.numY.DecimalPlaces = 2;
            this.numY.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.numY.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.numY.Increment = new decimal(new int[] {
            5,
            0,
            0,
            65536});
            this.numY.Location = new System.Drawing.Point(172, 104);
            this.numY.Maximum = new decimal(new int[] {
            99999,
            0,
            0,
            131072});
            this.numY.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.numY.Name = "numY";
            this.numY.Size = new System.Drawing.Size(64, 21);
            this.numY.TabIndex = 16;
            this.numY.Value = new decimal(new int[] {
            99999,
            0,
            0,
            131072});
            this.numY.KeyDown += new System.Windows.Forms.KeyEventHandler(this.numY_KeyDown);
            this.numY.ValueChanged += new System.EventHandler(this.numY_ValueChanged);
            this.numY.Leave += new System.EventHandler(this.numY_Leave);
            // 
            // numX
            // 
            this.numX.DecimalPlaces = 2;
            this.numX.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.numX.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.numX.Increment = new decimal(new int[] {
            5,
            0,
            0,
            65536});
            this.numX.Location = new System.Drawing.Point(172, 76);
            this.numX.Maximum = new decimal(new int[] {
            99999,
            0,
            0,
            131072});
            this.numX.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.numX.Name = "numX";
            this.numX.Size = new System.Drawing.Size(64, 21);
            this.numX.TabIndex = 15;
            this.numX.Value = new decimal(new int[] {
            99999,
            0,
            0,
            131072});
            this.numX.KeyDown += new System.Windows.Forms.KeyEventHandler(this.numX_KeyDown);
            this.numX.ValueChanged += new System.EventHandler(this.numX_ValueChanged);
            this.numX.Leave += new System.EventHandler(this.numX_Leave);
            // 
            // lNameY
            // 
            this.lNameY.AutoSize = true;
            this.lNameY.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lNameY.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.lNameY.Location = new System.Drawing.Point(4, 80);
            this.lNameY.Name = "lNameY";
            this.lNameY.Size = new System.Drawing.Size(154, 16);
            this.lNameY.TabIndex = 12;
            this.lNameY.Text = "Максимальный размер (мм)";
            this.lNameY.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // FieldProp
            // 
            this.Controls.Add(this.gbName);
            this.Name = "FieldProp";
            this.Size = new System.Drawing.Size(256, 136);
            this.gbName.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numY)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numX)).EndInit();
            this.ResumeLayout(false);

        }
		#endregion

		#region Properties
		public void AttachSpecifiaction( IFieldSpecification spec )
		{
			mSpec = spec;
            // The editors are hidden for PostIndexSpecification, but its values are still loaded
            // below.
            this.Visible = !(spec is PostIndexSpecification);

			// OnChange keeps the editors in step with changes made to the specification elsewhere.
			mSpec.OnChange += new EventHandler(OnPropChanged);
			OnPropChanged();
		}

		private void OnPropChanged()
		{
			mInUpdate = true;

			cbFont.Text = mSpec.FontName;
			chBold.Checked = mSpec.Bold;
			chItalic.Checked = mSpec.Italic;
			// NumericUpDown rejects a value outside the Minimum and Maximum set in
			// InitializeComponent, so a stored height outside that range makes this assignment
			// throw.
			numX.Value = (decimal)mSpec.MaxFontHeight;
			numY.Value = (decimal)mSpec.MinFontHeight;

			mInUpdate = false;
		}

		#endregion

		#region Event Handlers
		private void cbFont_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if ( mInUpdate )
				return;

			// Each handler opens a revision first and only then writes to the specification.
			History.Instance.BeginRevision();
			mSpec.FontName = cbFont.Text;
		}

		private void chBold_CheckedChanged(object sender, System.EventArgs e)
		{
			if ( mInUpdate )
				return;

			History.Instance.BeginRevision();
			mSpec.Bold = chBold.Checked;
		}

		private void chItalic_CheckedChanged(object sender, System.EventArgs e)
		{
			if ( mInUpdate )
				return;

			History.Instance.BeginRevision();
			mSpec.Italic = chItalic.Checked;
		}

		private void numX_ValueChanged(object sender, System.EventArgs e)
		{
			if ( mInUpdate )
				return;

			// Keeps the maximum no lower than the minimum: with numY at 5 and numX set to 3, numX
			// is raised to 5.
			if ( numY.Value > numX.Value )
				numX.Value = numY.Value;

			History.Instance.BeginRevision();
			mSpec.MaxFontHeight = (float)numX.Value;
		}

		private void numY_ValueChanged(object sender, System.EventArgs e)
		{
			if ( mInUpdate )
				return;

			// Keeps the minimum no higher than the maximum: with numX at 10 and numY set to 12,
			// numY drops to 10.
			if ( numY.Value > numX.Value )
				numY.Value = numX.Value;

			History.Instance.BeginRevision();
			mSpec.MinFontHeight = (float)numY.Value;
		}

		private void numX_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			// Enter writes the current value even when it has not changed, and without the
			// mInUpdate check.
			if ( e.KeyCode == Keys.Return )
			{
				History.Instance.BeginRevision();
				mSpec.MaxFontHeight = (float)numX.Value;
			}
		}

		private void numY_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if ( e.KeyCode == Keys.Return )
			{
				History.Instance.BeginRevision();
				mSpec.MinFontHeight = (float)numY.Value;
			}
		}

        /// <summary>
        /// Adapts the OnChange event signature to the parameterless refresh.
        /// </summary>
        private void OnPropChanged(object sender, EventArgs e)
        {
            this.OnPropChanged();
        }
		/// <summary>
		/// Обработка CTRL+Z производится только во время работы с вкладкой по заполнению строк и дополн. свойств
		/// </summary>
		protected override void OnKeyPress( KeyPressEventArgs e )
		{
			base.OnKeyPress(e);
			
			if ( CommonUtils.GetKeyState(17) < 0 && CommonUtils.GetKeyState(90) < 0 )
			{
				History.Instance.Rollback();
			}
		}

		/// <summary>
		/// Leaving the box writes the value again and opens a revision whether or not it changed.
		/// </summary>
		private void numY_Leave(object sender, System.EventArgs e)
		{
			History.Instance.BeginRevision();
			mSpec.MinFontHeight = (float)numY.Value;
		}

		private void numX_Leave(object sender, System.EventArgs e)
		{
			History.Instance.BeginRevision();
			mSpec.MaxFontHeight = (float)numX.Value;
		}
		#endregion
	}
}
