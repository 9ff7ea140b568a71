/*
 * Edits three addresses on tab pages and shows under the tabs a one-line summary of each, where a
 * row that repeats an earlier address becomes a "same as" note. The constructor sets each row's
 * titles and links the three editors to each other for copying. It also registers UpdateText as
 * the validation handler, so the summary is rebuilt whenever the editors raise it. DataLoad fills
 * the editors through their Original part and then rebuilds the summary, and DataSave writes back
 * through the same parts. AddressText() switches to a compact layout without copy buttons or
 * summary rows.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using GALRIRIX.Common;
using GALRIRIX.Common.Controls;

namespace GALRIRIX.Economic.Subjects.UI
{
	public class AddressesPicker : System.Windows.Forms.UserControl
	{
		private System.Windows.Forms.TabPage tabLegal;
		private System.Windows.Forms.TabPage tabReal;
		private System.Windows.Forms.TabPage tabPost;
		private System.Windows.Forms.TabControl tabAddresses;
		private AddressText addressTextLegal;
		private AddressText addressTextReal;
		private AddressText addressTextPost;
		private AddressWithCopyingPicker addressLegal;
		private AddressWithCopyingPicker addressReal;
		private AddressWithCopyingPicker addressPost;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public AddressesPicker()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
			//---
			addressTextLegal.InitTitles("Юридический","юридическим");
            // The second argument is the word form placed after "совпадает с" when a later summary
            // row matches this one.
            addressTextReal.InitTitles("Фактический", "фактическим");
            addressTextPost.InitTitles("Почтовый", "почтовым");

			// Captions and editors are passed as pairs, and InitThreeAddresses wires copying
			// between them.
			AddressWithCopyingPicker.InitThreeAddresses(
				"фактического",addressReal,
				"почтового",addressPost,
				"юридического",addressLegal
				);
			//---
			InitializeValidation( new EventHandler(u_SomeControlTextChanged) );
		}
		//---
		private void InitAddress(AddressPicker addpick)
		{
			addpick.Tag = addpick.Parent.Text.Remove(addpick.Parent.Text.Length-1,1).ToLower() + "м";
		}
		//---
		public void DataLoad(IFullAddressed addresses)
		{
			// The summary is rebuilt only after all three editors are filled, because UpdateText
			// compares the rows with each other.
			addressPost.Original.DataLoad(addresses.Address); //порядок
			addressLegal.Original.DataLoad(addresses.LegalAddress);
			addressReal.Original.DataLoad(addresses.RealAddress);
			//---
			UpdateText();
		}
		//---
		public void DataSave(IFullAddressed addresses)
		{
			addressPost.Original.DataSave(addresses.Address); //порядок
			addressLegal.Original.DataSave(addresses.LegalAddress);
			addressReal.Original.DataSave(addresses.RealAddress);
		}
		//---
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
		//---
		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.tabLegal = new System.Windows.Forms.TabPage();
			this.addressLegal = new GALRIRIX.Economic.Subjects.UI.AddressWithCopyingPicker();
			this.tabReal = new System.Windows.Forms.TabPage();
			this.addressReal = new GALRIRIX.Economic.Subjects.UI.AddressWithCopyingPicker();
			this.tabPost = new System.Windows.Forms.TabPage();
			this.addressPost = new GALRIRIX.Economic.Subjects.UI.AddressWithCopyingPicker();
			this.tabAddresses = new System.Windows.Forms.TabControl();
			this.addressTextLegal = new GALRIRIX.Economic.Subjects.UI.AddressText();
			this.addressTextReal = new GALRIRIX.Economic.Subjects.UI.AddressText();
			this.addressTextPost = new GALRIRIX.Economic.Subjects.UI.AddressText();
			this.tabLegal.SuspendLayout();
			this.tabReal.SuspendLayout();
			this.tabPost.SuspendLayout();
			this.tabAddresses.SuspendLayout();
			this.SuspendLayout();
			// 
			// tabLegal
			// 
			this.tabLegal.Controls.Add(this.addressLegal);
			this.tabLegal.Location = new System.Drawing.Point(4, 25);
			this.tabLegal.Name = "tabLegal";
			this.tabLegal.Size = new System.Drawing.Size(320, 107);
			this.tabLegal.TabIndex = 0;
			this.tabLegal.Text = "Юридический";
			// 
			// addressLegal
			// 
			this.addressLegal.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.addressLegal.AutoScroll = true;
			this.addressLegal.AutoScrollMinSize = new System.Drawing.Size(311, 0);
			this.addressLegal.Location = new System.Drawing.Point(0, 0);
			this.addressLegal.Name = "addressLegal";
			this.addressLegal.Size = new System.Drawing.Size(320, 104);
			this.addressLegal.TabIndex = 0;
			// 
			// tabReal
			// 
			this.tabReal.Controls.Add(this.addressReal);
			this.tabReal.Location = new System.Drawing.Point(4, 25);
			this.tabReal.Name = "tabReal";
			this.tabReal.Size = new System.Drawing.Size(312, 107);
			this.tabReal.TabIndex = 1;
			this.tabReal.Text = "Фактический";
			this.tabReal.Visible = false;
			// 
			// addressReal
			// 
			this.addressReal.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.addressReal.AutoScroll = true;
			this.addressReal.AutoScrollMinSize = new System.Drawing.Size(311, 0);
			this.addressReal.Location = new System.Drawing.Point(0, 0);
			this.addressReal.Name = "addressReal";
			this.addressReal.Size = new System.Drawing.Size(312, 104);
			this.addressReal.TabIndex = 0;
			// 
			// tabPost
			// 
			this.tabPost.Controls.Add(this.addressPost);
			this.tabPost.Location = new System.Drawing.Point(4, 25);
			this.tabPost.Name = "tabPost";
			this.tabPost.Size = new System.Drawing.Size(312, 107);
			this.tabPost.TabIndex = 2;
			this.tabPost.Text = "Почтовый";
			this.tabPost.Visible = false;
			// 
			// addressPost
			// 
			this.addressPost.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.addressPost.AutoScroll = true;
			this.addressPost.AutoScrollMinSize = new System.Drawing.Size(311, 0);
			this.addressPost.Location = new System.Drawing.Point(0, 0);
			this.addressPost.Name = "addressPost";
			this.addressPost.Size = new System.Drawing.Size(312, 104);
			this.addressPost.TabIndex = 0;
			// 
			// tabAddresses
			// 
			this.tabAddresses.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.tabAddresses.Appearance = System.Windows.Forms.TabAppearance.FlatButtons;
			this.tabAddresses.Controls.Add(this.tabLegal);
			this.tabAddresses.Controls.Add(this.tabReal);
			this.tabAddresses.Controls.Add(this.tabPost);
			this.tabAddresses.ItemSize = new System.Drawing.Size(80, 21);
			this.tabAddresses.Location = new System.Drawing.Point(0, 0);
			this.tabAddresses.Multiline = true;
			this.tabAddresses.Name = "tabAddresses";
			this.tabAddresses.SelectedIndex = 0;
			this.tabAddresses.Size = new System.Drawing.Size(328, 136);
			this.tabAddresses.TabIndex = 5;
			// 
			// addressTextLegal
			// 
			this.addressTextLegal.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.addressTextLegal.Location = new System.Drawing.Point(40, 136);
			this.addressTextLegal.Name = "addressTextLegal";
			this.addressTextLegal.Size = new System.Drawing.Size(280, 21);
			this.addressTextLegal.TabIndex = 6;
			this.addressTextLegal.TextValue = "";
			this.addressTextLegal.Title = "";
			// 
			// addressTextReal
			// 
			this.addressTextReal.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.addressTextReal.Location = new System.Drawing.Point(40, 160);
			this.addressTextReal.Name = "addressTextReal";
			this.addressTextReal.Size = new System.Drawing.Size(280, 21);
			this.addressTextReal.TabIndex = 7;
			this.addressTextReal.TextValue = "";
			this.addressTextReal.Title = "";
			// 
			// addressTextPost
			// 
			this.addressTextPost.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.addressTextPost.Location = new System.Drawing.Point(40, 184);
			this.addressTextPost.Name = "addressTextPost";
			this.addressTextPost.Size = new System.Drawing.Size(280, 21);
			this.addressTextPost.TabIndex = 8;
			this.addressTextPost.TextValue = "";
			this.addressTextPost.Title = "";
			// 
			// AddressesPicker
			// 
			this.AutoScroll = true;
			this.AutoScrollMinSize = new System.Drawing.Size(328, 216);
			this.Controls.Add(this.addressTextPost);
			this.Controls.Add(this.addressTextReal);
			this.Controls.Add(this.addressTextLegal);
			this.Controls.Add(this.tabAddresses);
			this.Name = "AddressesPicker";
			this.Size = new System.Drawing.Size(328, 216);
			this.Enter += new System.EventHandler(this.AddressDetector_Enter);
			this.tabLegal.ResumeLayout(false);
			this.tabReal.ResumeLayout(false);
			this.tabPost.ResumeLayout(false);
			this.tabAddresses.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion
		//-------------------------
		private void AddressDetector_Enter(object sender, EventArgs e)
		{
			// Entering the control moves focus straight to the postal editor, whichever tab is
			// showing.
			addressPost.Original.Focus();
		}
		//---
		private void linkText_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			Control ctr = (Control)sender; //гиперссылка
			byte index = Convert.ToByte(ctr.Tag.ToString()); 
			ArrayList arr = ((AddressPicker)this.tabAddresses.TabPages[(int)index].Tag).GetAddressFormatString();
			((AddressPicker)ctr.Parent.Tag).SetAddressControlText( arr );
		}
		//---
		public void UpdateText()
		{
			// All three texts are set first, because each TextValue assignment resets its row and
			// the comparisons below read the other rows' texts.
			addressTextLegal.TextValue = addressLegal.GetAddressString();
			addressTextReal.TextValue = addressReal.GetAddressString();
			addressTextPost.TextValue = addressPost.GetAddressString();
			//
			addressTextReal.SafeFixUsingPreviousAddress( addressTextLegal );
			addressTextPost.SafeFixUsingPreviousAddress( addressTextLegal );
			addressTextPost.SafeFixUsingPreviousAddress( addressTextReal );
		}
		//---
		private void u_SomeControlTextChanged(object sender, EventArgs e)
		{
			UpdateText();
		}
		//--------- Validation
		public void InitializeValidation(EventHandler handler)
		{
			addressPost.InitializeValidation( handler );
			addressLegal.InitializeValidation( handler );
			addressReal.InitializeValidation( handler );
		}
		//---
		public void ValidateControls(ValidationContext m_Validator)
		{
			addressPost.ValidateControls( m_Validator );
			addressLegal.ValidateControls( m_Validator );
			addressReal.ValidateControls( m_Validator );
		}
		//--------
		public void AddressText()
		{
			// The gap in pixels added below the editor.
			const int btnlinkvsgap = 4;
	
			addressLegal.InvisibleCopyAddress();
			addressPost.InvisibleCopyAddress();
			addressReal.InvisibleCopyAddress();
	
			//уже для контейнера
			addressTextLegal.Visible = false;
			addressTextReal.Visible = false;
			addressTextPost.Visible = false;
	
			// For an editor height of 104, the tab control becomes 108 high, the scroll minimum
			// 287 by 108 and the control 294 by 112.
			tabAddresses.Size = new Size( tabAddresses.Size.Width,  addressLegal.Size.Height+btnlinkvsgap );
			AutoScrollMinSize = new Size(287,tabAddresses.Size.Height);
			Size = new Size(294,tabAddresses.Size.Height+btnlinkvsgap);
		}
	}
}
