/*
 * Hosts three address editors (legal, actual and postal), stacked under bold captions. Every load,
 * save, validation, length-limit and read-only call is passed to all three in the order legal,
 * actual, postal. On the data object, LegalAddress goes to the legal editor, RealAddress to the
 * actual one and Address to the postal one. The copy links of every editor lead back to one
 * handler here, which fills the editor that owns the clicked link from one of its siblings.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using GALRIRIX.Common.Controls;
using GALRIRIX.Common;

namespace GALRIRIX.Economic.Subjects.UI
{
	public class AddressPickerModeless : System.Windows.Forms.UserControl, IAddressesControl
	{
		private System.Windows.Forms.Label lbAddressPost;
		private System.Windows.Forms.Label lbAddressLegal;
		private System.Windows.Forms.Label lbAddressFact;
		private AddressWithCopyingPicker2 actrAddressLegal;
		private AddressWithCopyingPicker2 actrAddressFact;
		private AddressWithCopyingPicker2 actrAddressPost;

		private System.ComponentModel.Container components = null;

		public AddressPickerModeless()
		{
			InitializeComponent();
		    
			// All three editors get the same handler. The handler tells the copy source apart by
			// the clicked link's Name, not by which editor registered it.
			actrAddressLegal.SetLinksDataUpdaterForLegal(new EventHandler(lnkSomething_LinkClicked));
			actrAddressFact.SetLinksDataUpdaterForFact(new EventHandler(lnkSomething_LinkClicked));
			actrAddressPost.SetLinksDataUpdaterForPost(new EventHandler(lnkSomething_LinkClicked));
		}
		//---
		public void InitializeValidation( EventHandler handler )
		{
			actrAddressLegal.InitializeValidation( handler );
			actrAddressFact.InitializeValidation( handler );
			actrAddressPost.InitializeValidation( handler );
		}
		//---
		public void ValidateControls( ValidationContext validator )
		{
			actrAddressLegal.ValidateControls( validator );
			actrAddressFact.ValidateControls( validator );
			actrAddressPost.ValidateControls( validator );
		}
		//-----------
		public void InitMaxLengthForControlsByChecker(AddressLengthFieldsChecker c)
		{
			actrAddressLegal.InitMaxLengthForControlsByChecker(c);
			actrAddressFact.InitMaxLengthForControlsByChecker(c);
			actrAddressPost.InitMaxLengthForControlsByChecker(c);
		}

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

		//---------------- Public interface
		public void SetFocusOnAddressType(AddressType atype)
		{
			// Post, Legal and Real select the postal, legal and actual editors. Any other value
			// leaves focus where it is.
			switch(atype)
			{
				case AddressType.Post : { actrAddressPost.Select(); break; }
				case AddressType.Legal : { actrAddressLegal.Select(); break; }
				case AddressType.Real : { actrAddressFact.Select(); break; }
			}
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.lbAddressPost = new System.Windows.Forms.Label();
			this.lbAddressLegal = new System.Windows.Forms.Label();
			this.lbAddressFact = new System.Windows.Forms.Label();
			this.actrAddressLegal = new GALRIRIX.Economic.Subjects.UI.AddressWithCopyingPicker2();
			this.actrAddressFact = new GALRIRIX.Economic.Subjects.UI.AddressWithCopyingPicker2();
			this.actrAddressPost = new GALRIRIX.Economic.Subjects.UI.AddressWithCopyingPicker2();
			this.SuspendLayout();
			// 
			// lbAddressPost
			// 
			this.lbAddressPost.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.lbAddressPost.Location = new System.Drawing.Point(0, 264);
			this.lbAddressPost.Name = "lbAddressPost";
			this.lbAddressPost.Size = new System.Drawing.Size(112, 16);
			this.lbAddressPost.TabIndex = 37;
			this.lbAddressPost.Text = "Почтовый адрес";
			// 
			// lbAddressLegal
			// 
			this.lbAddressLegal.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.lbAddressLegal.Location = new System.Drawing.Point(0, 0);
			this.lbAddressLegal.Name = "lbAddressLegal";
			this.lbAddressLegal.Size = new System.Drawing.Size(136, 16);
			this.lbAddressLegal.TabIndex = 36;
			this.lbAddressLegal.Text = "Юридический адрес";
			// 
			// lbAddressFact
			// 
			this.lbAddressFact.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.lbAddressFact.Location = new System.Drawing.Point(0, 128);
			this.lbAddressFact.Name = "lbAddressFact";
			this.lbAddressFact.Size = new System.Drawing.Size(120, 16);
			this.lbAddressFact.TabIndex = 35;
			this.lbAddressFact.Text = "Фактический адрес";
			// 
			// actrAddressLegal
			// 
			this.actrAddressLegal.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.actrAddressLegal.AutoScrollMinSize = new System.Drawing.Size(212, 80);
			this.actrAddressLegal.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.actrAddressLegal.IsRequired = false;
			this.actrAddressLegal.Location = new System.Drawing.Point(8, 24);
			this.actrAddressLegal.Name = "contactAddressLegal";
			this.actrAddressLegal.Size = new System.Drawing.Size(384, 88);
			this.actrAddressLegal.TabIndex = 0;
			// 
			// actrAddressFact
			// 
			this.actrAddressFact.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.actrAddressFact.AutoScrollMinSize = new System.Drawing.Size(212, 80);
			this.actrAddressFact.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.actrAddressFact.IsRequired = false;
			this.actrAddressFact.Location = new System.Drawing.Point(8, 152);
			this.actrAddressFact.Name = "contactAddressFact";
			this.actrAddressFact.Size = new System.Drawing.Size(384, 88);
			this.actrAddressFact.TabIndex = 1;
			// 
			// actrAddressPost
			// 
			this.actrAddressPost.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.actrAddressPost.AutoScrollMinSize = new System.Drawing.Size(212, 80);
			this.actrAddressPost.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.actrAddressPost.IsRequired = false;
			this.actrAddressPost.Location = new System.Drawing.Point(8, 288);
			this.actrAddressPost.Name = "contactAddressPost";
			this.actrAddressPost.Size = new System.Drawing.Size(384, 88);
			this.actrAddressPost.TabIndex = 2;
			// 
			// AddressPickerModeless
			// 
			this.Controls.Add(this.actrAddressPost);
			this.Controls.Add(this.actrAddressFact);
			this.Controls.Add(this.actrAddressLegal);
			this.Controls.Add(this.lbAddressPost);
			this.Controls.Add(this.lbAddressLegal);
			this.Controls.Add(this.lbAddressFact);
			this.Name = "AddressPickerModeless";
			this.Size = new System.Drawing.Size(395, 392);
			this.ResumeLayout(false);

		}
		#endregion

		public void DataLoad(IFullAddressed addresses)
		{
			actrAddressLegal.DataLoad(addresses.LegalAddress);
			actrAddressFact.DataLoad(addresses.RealAddress);
			actrAddressPost.DataLoad(addresses.Address);
		}
		
		//---
		public void DataSave(IFullAddressed addresses)
		{
			actrAddressLegal.DataSave(addresses.LegalAddress);
			actrAddressFact.DataSave(addresses.RealAddress);
			actrAddressPost.DataSave(addresses.Address);
		}

		//------
		public void DataLoad(IFullDefAddressed addresses)
		{
			// The cast makes overload resolution pick the IFullAddressed version. Without it the
			// call would bind to this same overload and recurse without end.
			DataLoad((IFullAddressed)addresses);
		}
		public void DataSave(IFullDefAddressed addresses)
		{
			DataSave((IFullAddressed)addresses);
		}

		private void lnkSomething_LinkClicked(object sender, System.EventArgs e)
		{
			// Only a LinkLabel whose direct Parent is an AddressWithCopyingPicker2 is handled; any
			// other sender is ignored. The copy target is that parent, so clicking "lnkFact"
			// inside the postal editor copies the actual address into the postal editor.
			LinkLabel lnk = sender as LinkLabel;
			if(lnk != null)
			{
				AddressWithCopyingPicker2 ctrlParent = lnk.Parent as AddressWithCopyingPicker2;
				if(ctrlParent != null)
				{
					switch(lnk.Name)
					{
						case "lnkLegal" :
						{
							ctrlParent.DataLoad(actrAddressLegal.GetAddress());
							break;
						}
						case "lnkFact" :
						{
							ctrlParent.DataLoad(actrAddressFact.GetAddress());
							break;
						}
						// Any link name other than "lnkLegal" and "lnkFact" copies from the postal
						// editor.
						default :
						{
							ctrlParent.DataLoad(actrAddressPost.GetAddress());
							break;
						}
					}
				}
			}
		}
		//---
		public bool ReadOnly
		{
			// Write-only. The value is pushed to all three editors and is not kept here.
			set
			{
				actrAddressLegal.ReadOnly = value;
				actrAddressFact.ReadOnly = value;
				actrAddressPost.ReadOnly = value;
			}
		}
	}
}
