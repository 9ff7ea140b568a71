/*
 * A user control that edits a width and height pair, exposed through IUCSize as float X and Y with
 * settable captions and per-field enabling. Values written through X or Y are clamped to each
 * field's range instead of throwing. A value change or a key press in either field raises
 * ChangeEvent, so a host can read X and Y back.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;

namespace GALRIRIX.PrintEnvelope
{

	/// <inheritdoc cref="IUCSize"/>
	public class UCSize : System.Windows.Forms.UserControl, IUCSize
	{
		public delegate void ChangeHandler();
		public event ChangeHandler ChangeEvent;

		private System.Windows.Forms.Label lSize;
		private System.Windows.Forms.NumericUpDown txtHeight;
		private System.Windows.Forms.NumericUpDown txtWidth;
		private System.Windows.Forms.Label lHeight;
		private System.Windows.Forms.Label lWidth;

		private System.ComponentModel.Container components = null;

		public UCSize()
		{
			this.InitializeComponent();
		}

		#region IUCSize

		/// <summary>
		/// Write-only; it sets the caption label above both fields.
		/// </summary>
		public string Title
		{
			set	{ this.lSize.Text = value; }
		}

		public string TitleX
		{
			set { this.lWidth.Text = value; }
		}

		public string TitleY
		{
			set { this.lHeight.Text = value; }
		}

		/// <summary>
		/// Clamps v into nud's Minimum..Maximum because assigning Value outside that range throws;
		/// e.g. with Maximum 100, v = 150 stores 100.
		/// </summary>
		private void SetValue(NumericUpDown nud, decimal v)
		{
			if( v < nud.Minimum )
				nud.Value = nud.Minimum;
			else if( v > nud.Maximum )
				nud.Value = nud.Maximum;
			else
				nud.Value = v;
		}

		public float X
		{
			get	{ return (float)this.txtWidth.Value; }
			// The float-to-decimal cast throws OverflowException for NaN, infinity or values
			// beyond decimal's range, before SetValue can clamp.
			set { this.SetValue(this.txtWidth, (decimal)value); }
		}

		public float Y
		{
			get { return (float)this.txtHeight.Value; }
			set { this.SetValue(this.txtHeight, (decimal)value); }
		}

		/// <summary>
		/// Hides Control.Enabled, so it toggles only the two numeric fields and the labels stay
		/// enabled; get is true only when both fields are enabled. Code holding a Control reference
		/// reaches the base property instead.
		/// </summary>
		public bool Enabled
		{
			get { return this.txtHeight.Enabled && this.txtWidth.Enabled; }
			set
			{
				this.txtHeight.Enabled = value;
				this.txtWidth.Enabled = value;
			}
		}

		/// <summary>
		/// Toggles the width field alone; Enabled then reports false.
		/// </summary>
		public bool EnableX
		{
			get	{ return this.txtWidth.Enabled; }
			set	{ this.txtWidth.Enabled = value; }
		}

		public bool EnableY
		{
			get { return this.txtHeight.Enabled; }
			set { this.txtHeight.Enabled = value; }
		}

		#endregion


		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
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
			this.lSize = new System.Windows.Forms.Label();
			this.txtHeight = new System.Windows.Forms.NumericUpDown();
			this.txtWidth = new System.Windows.Forms.NumericUpDown();
			this.lHeight = new System.Windows.Forms.Label();
			this.lWidth = new System.Windows.Forms.Label();
			((System.ComponentModel.ISupportInitialize)(this.txtHeight)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.txtWidth)).BeginInit();
			this.SuspendLayout();
			// 
			// lSize
			// 
			this.lSize.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.lSize.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lSize.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.lSize.Location = new System.Drawing.Point(4, 4);
			this.lSize.Name = "lSize";
			this.lSize.Size = new System.Drawing.Size(124, 23);
			this.lSize.TabIndex = 9;
			this.lSize.Text = "Размер (мм) :";
			this.lSize.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// txtHeight
			// 
			this.txtHeight.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.txtHeight.DecimalPlaces = 2;
			this.txtHeight.Location = new System.Drawing.Point(68, 60);
			this.txtHeight.Maximum = new decimal(new int[] {
															   99999,
															   0,
															   0,
															   131072});
			this.txtHeight.Minimum = new decimal(new int[] {
															   99999,
															   0,
															   0,
															   -2147352576});
			this.txtHeight.Name = "txtHeight";
			this.txtHeight.Size = new System.Drawing.Size(56, 20);
			this.txtHeight.TabIndex = 8;
			this.txtHeight.Value = new decimal(new int[] {
															 99999,
															 0,
															 0,
															 131072});
			this.txtHeight.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
			this.txtHeight.ValueChanged += new System.EventHandler(this.OnControlChanged);
			// 
			// txtWidth
			// 
			this.txtWidth.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.txtWidth.DecimalPlaces = 2;
			this.txtWidth.Location = new System.Drawing.Point(68, 32);
			this.txtWidth.Maximum = new decimal(new int[] {
															  99999,
															  0,
															  0,
															  131072});
			this.txtWidth.Minimum = new decimal(new int[] {
															  99999,
															  0,
															  0,
															  -2147352576});
			this.txtWidth.Name = "txtWidth";
			this.txtWidth.Size = new System.Drawing.Size(56, 20);
			this.txtWidth.TabIndex = 7;
			this.txtWidth.Value = new decimal(new int[] {
															99999,
															0,
															0,
															131072});
			this.txtWidth.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
			this.txtWidth.ValueChanged += new System.EventHandler(this.OnControlChanged);
			// 
			// lHeight
			// 
			this.lHeight.Location = new System.Drawing.Point(12, 60);
			this.lHeight.Name = "lHeight";
			this.lHeight.Size = new System.Drawing.Size(52, 20);
			this.lHeight.TabIndex = 6;
			this.lHeight.Text = "Высота:";
			this.lHeight.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lWidth
			// 
			this.lWidth.Location = new System.Drawing.Point(12, 32);
			this.lWidth.Name = "lWidth";
			this.lWidth.Size = new System.Drawing.Size(52, 20);
			this.lWidth.TabIndex = 5;
			this.lWidth.Text = "Ширина:";
			this.lWidth.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// UCSize
			// 
			this.Controls.Add(this.lSize);
			this.Controls.Add(this.txtHeight);
			this.Controls.Add(this.txtWidth);
			this.Controls.Add(this.lHeight);
			this.Controls.Add(this.lWidth);
			this.Name = "UCSize";
			this.Size = new System.Drawing.Size(128, 88);
			((System.ComponentModel.ISupportInitialize)(this.txtHeight)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.txtWidth)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		private void OnControlChanged(object sender, System.EventArgs e)
		{
			this.ChangeEventRise();
		}

		/// <summary>
		/// Fires for any key, including keys that leave the value unchanged.
		/// </summary>
		private void OnKeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			this.ChangeEventRise();
		}

		private void ChangeEventRise()
		{
			if( this.ChangeEvent != null )
				this.ChangeEvent();
		}

	}
}
