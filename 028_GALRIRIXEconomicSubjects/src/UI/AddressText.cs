/*
 * Shows one address as a captioned read-only line that can collapse into a "same as" note. Setting
 * TextValue fills the row and resets it, and SafeFixUsingPreviousAddress then compares the row
 * with an earlier one. Callers must therefore set the text of every row before running any
 * comparison.
 */
using System.Drawing;
using System.Windows.Forms;

namespace GALRIRIX.Economic.Subjects.UI
{
	public class AddressText : UserControl
	{
		private System.Windows.Forms.Label lTitle;
		private System.Windows.Forms.TextBox txtAddress;
		private System.Windows.Forms.Label lTheSameAs;
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// The title without the trailing colon that the label shows.
		/// </summary>
		private string fTitle="";
		/// <summary>
		/// The phrase a later row puts after "совпадает с" when its address matches this row.
		/// </summary>
		public string TitleForTheSameAs = "предыдущим";

		public AddressText()
		{
			InitializeComponent();
		}
		//---
		public string Title
		{
			get { return fTitle; }
			set 
			{
				fTitle=value;
				lTitle.Text = value+":";
			}
		}
		public void InitTitles(string t, string tForTheSameAs)
		{
			Title = t;
			TitleForTheSameAs = tForTheSameAs;
		}
		//---
		public string TextValue
		{
			get { return txtAddress.Text; }
			set
			{
				this.txtAddress.Text = value;
				// An empty address hides both the caption and the text box, so the row shows
				// nothing. Setting any text also clears an earlier "same as" state.
				this.lTitle.Visible = this.txtAddress.Visible = value!=string.Empty;
				this.lTheSameAs.Visible = false;
			}
		}

		public void SafeFixUsingPreviousAddress(string previous_address, string previous_name_text)
		{
			// A hidden box, whether empty or already collapsed, is never collapsed again, so the
			// first match wins. Example: previous text "X" and this text "X" hide the box, and the
			// label reads "совпадает с" followed by the previous row's phrase.
			if(txtAddress.Visible && txtAddress.Text == previous_address)
			{
				txtAddress.Visible = false;
				lTheSameAs.Visible = true;
				lTheSameAs.Text = "совпадает с "+previous_name_text;
			}
		}

		public void SafeFixUsingPreviousAddress(AddressText previous)
		{
			SafeFixUsingPreviousAddress(previous.TextValue, previous.TitleForTheSameAs);
		}

		#region Component Designer generated code
		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.lTitle = new System.Windows.Forms.Label();
			this.txtAddress = new System.Windows.Forms.TextBox();
			this.lTheSameAs = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// lTitle
			// 
			this.lTitle.Location = new System.Drawing.Point(0, 0);
			this.lTitle.Name = "lTitle";
			this.lTitle.Size = new System.Drawing.Size(88, 20);
			this.lTitle.TabIndex = 0;
			this.lTitle.Text = "Юридический:";
			this.lTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// txtAddress
			// 
			this.txtAddress.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.txtAddress.Location = new System.Drawing.Point(80, 0);
			this.txtAddress.Name = "txtAddress";
			this.txtAddress.ReadOnly = true;
			this.txtAddress.Size = new System.Drawing.Size(72, 20);
			this.txtAddress.TabIndex = 1;
			this.txtAddress.Text = "";
			// 
			// lTheSameAs
			// 
			this.lTheSameAs.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.lTheSameAs.Location = new System.Drawing.Point(80, 0);
			this.lTheSameAs.Name = "lTheSameAs";
			this.lTheSameAs.Size = new System.Drawing.Size(72, 20);
			this.lTheSameAs.TabIndex = 2;
			this.lTheSameAs.Text = "совпадает с";
			this.lTheSameAs.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// AddressText
			// 
			this.Controls.Add(this.lTheSameAs);
			this.Controls.Add(this.txtAddress);
			this.Controls.Add(this.lTitle);
			this.Name = "AddressText";
			this.Size = new System.Drawing.Size(153, 21);
			this.ResumeLayout(false);

		}
		#endregion
	}
}
