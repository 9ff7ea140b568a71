/*
 * Edits one numbering setup: a template string, the current sequence number, and a read-only time
 * of the last numbering. DataLoad copies an INumberingSettings into the boxes, and DataSave writes
 * them back. An empty template becomes "%NN%" in both directions. DataSave parses the number
 * without checking it, so the owner wires InitializeValidation and lets ValidateControls pass
 * before saving.
 */
#region Using directives

using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using GALRIRIX.Common;
using GALRIRIX.Common.UI;

#endregion

namespace GALRIRIX.Economic.Subjects.UI
{
	public class NumberingSettings : System.Windows.Forms.UserControl
	{
		private System.Windows.Forms.Label lblTemplate;
		private System.Windows.Forms.Label lblLastNumber;
		private System.Windows.Forms.TextBox txtTemplate;
		private System.Windows.Forms.TextBox txtLastNumber;
		private System.Windows.Forms.Label lDate;
		private System.Windows.Forms.TextBox txtDate;

		public NumberingSettings()
		{
			InitializeComponent();
			// These defaults show until DataLoad replaces them; "%NN%" is the same fallback that
			// DataLoad and DataSave use for an empty template.
			txtLastNumber.Text = "0";
			txtTemplate.Text = "%NN%";
		}
		
		public void SetCurrentDateTime( DateTime d )
		{
			LastGenerationTime = d;
		}

		/// <summary>
		/// Write-only. DateTime.MinValue shows as an empty box, and any other value is shown with
		/// the current culture's default ToString format.
		/// </summary>
		private DateTime LastGenerationTime
		{
			set
			{
				txtDate.Text = ( value == DateTime.MinValue ) ? "" : ( value.ToString() );
			}
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.lblTemplate = new System.Windows.Forms.Label();
			this.lblLastNumber = new System.Windows.Forms.Label();
			this.txtTemplate = new System.Windows.Forms.TextBox();
			this.txtLastNumber = new System.Windows.Forms.TextBox();
			this.lDate = new System.Windows.Forms.Label();
			this.txtDate = new System.Windows.Forms.TextBox();
			this.SuspendLayout();
			// 
			// lblTemplate
			// 
			this.lblTemplate.Location = new System.Drawing.Point(0, 5);
			this.lblTemplate.Name = "lblTemplate";
			this.lblTemplate.Size = new System.Drawing.Size(172, 16);
			this.lblTemplate.TabIndex = 0;
			this.lblTemplate.Text = "Шаблон для генерации номера:";
			this.lblTemplate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblLastNumber
			// 
			this.lblLastNumber.Location = new System.Drawing.Point(0, 32);
			this.lblLastNumber.Name = "lblLastNumber";
			this.lblLastNumber.Size = new System.Drawing.Size(160, 16);
			this.lblLastNumber.TabIndex = 1;
			this.lblLastNumber.Text = "Текущий порядковый номер:";
			this.lblLastNumber.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// txtTemplate
			// 
			this.txtTemplate.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.txtTemplate.Location = new System.Drawing.Point(172, 3);
			this.txtTemplate.Name = "txtTemplate";
			this.txtTemplate.RightToLeft = System.Windows.Forms.RightToLeft.No;
			this.txtTemplate.Size = new System.Drawing.Size(130, 20);
			this.txtTemplate.TabIndex = 3;
			this.txtTemplate.Click += new System.EventHandler(this.txtTemplate_Click);
			this.txtTemplate.Enter += new System.EventHandler(this.textBox1_Enter);
			// 
			// txtLastNumber
			// 
			this.txtLastNumber.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.txtLastNumber.Location = new System.Drawing.Point(172, 30);
			this.txtLastNumber.Name = "txtLastNumber";
			this.txtLastNumber.Size = new System.Drawing.Size(130, 20);
			this.txtLastNumber.TabIndex = 4;
			this.txtLastNumber.Click += new System.EventHandler(this.txtLastNumber_Click);
			this.txtLastNumber.Enter += new System.EventHandler(this.txtLastNumber_Enter);
			// 
			// lDate
			// 
			this.lDate.AutoSize = true;
			this.lDate.Location = new System.Drawing.Point(0, 63);
			this.lDate.Name = "lDate";
			this.lDate.Size = new System.Drawing.Size(158, 13);
			this.lDate.TabIndex = 5;
			this.lDate.Text = "Время последней нумерации:";
			// 
			// txtDate
			// 
			this.txtDate.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.txtDate.Location = new System.Drawing.Point(172, 60);
			this.txtDate.Name = "txtDate";
			this.txtDate.ReadOnly = true;
			this.txtDate.Size = new System.Drawing.Size(130, 20);
			this.txtDate.TabIndex = 6;
			// 
			// NumberingSettings
			// 
			this.Controls.Add(this.txtDate);
			this.Controls.Add(this.lDate);
			this.Controls.Add(this.txtLastNumber);
			this.Controls.Add(this.txtTemplate);
			this.Controls.Add(this.lblLastNumber);
			this.Controls.Add(this.lblTemplate);
			this.Name = "NumberingSettings";
			this.Size = new System.Drawing.Size(304, 84);
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion Component Designer generated code

		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Enter and Click both select the whole text, so typing replaces the value whether focus
		/// comes by Tab or by mouse; the Click handler repeats the selection because the click can
		/// move the caret after Enter.
		/// </summary>
		private void textBox1_Enter(object sender, EventArgs e)
		{
			txtTemplate.SelectAll();
		}

		private void txtLastNumber_Enter(object sender, EventArgs e)
		{
			txtLastNumber.SelectAll();
		}

		private void txtLastNumber_Click(object sender, EventArgs e)
		{
			txtLastNumber.SelectAll();
		}

		private void txtTemplate_Click(object sender, EventArgs e)
		{
			txtTemplate.SelectAll();
		}
		
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Setter only: true shows the incoming label text and false the outgoing one; the number
		/// box itself is unaffected.
		/// </summary>
		public bool IsInconimg
		{
			set
			{
				lblLastNumber.Text = value ? "Последний входящий номер:" : "Последний исходящий номер:";
			}
		}

		public void DataLoad( INumberingSettings ns )
		{
			// A null or empty stored template loads as "%NN%", so the box never starts empty.
			txtTemplate.Text = ( ns.Template != null && ns.Template != string.Empty ) ? ns.Template : "%NN%";
			txtLastNumber.Text = ns.LastNumber.ToString();
			LastGenerationTime = ns.LastGenerationTime;
		}

		public void DataSave( INumberingSettings ns )
		{
			ns.Template = ( txtTemplate.Text != null && txtTemplate.Text != string.Empty ) ? txtTemplate.Text : "%NN%";
			// For example " 12,7 " is trimmed to "12,7", read as 12.7, and stored as 12.
			string s = txtLastNumber.Text.Trim();
			// Read as ValidateControls reads it, a comma standing for the decimal point, so
			// validation has to pass first; a fractional part is dropped when the value is stored
			// as an int.
			ns.LastNumber = Decimal.ToInt32( Decimal.Parse( s.Replace( ',', '.' ), System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture ) );
		}

		/// <summary>
		/// Locks only the template and number; txtDate is always read-only from the designer code.
		/// </summary>
		public bool ReadOnly
		{
			set
			{
				txtTemplate.ReadOnly = value;
				txtLastNumber.ReadOnly = value;
			}
		}

		public void ValidateControls( ValidationContext validator )
		{
			validator.ValidateRequired( txtTemplate );
			validator.ValidateRequired( txtLastNumber );
			// The range 0 to Int32.MaxValue matches what Decimal.ToInt32 in DataSave can convert.
			validator.ValidateDecimal( txtLastNumber, 0, Int32.MaxValue );
		}

		/// <summary>
		/// Each edit in either editable box raises the handler; txtDate is not wired because only
		/// code changes it.
		/// </summary>
		public void InitializeValidation( EventHandler handler )
		{
			txtTemplate.TextChanged += handler;
			txtLastNumber.TextChanged += handler;
		}
	}
}
