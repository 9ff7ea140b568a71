/*
 * Combines the three-address editor with two type pickers, one for the main address and one for
 * notifications. Loading and saving go through the address editor first. The pickers are then read
 * or written only when the data object also implements the matching interface. Validation and
 * length limits are passed to the address editor alone.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using GALRIRIX.Common;

namespace GALRIRIX.Economic.Subjects.UI
{
	public class AddressesWithDefaults : UserControl, IAddressesControl
	{
		public AddressTypeComboBox cboxAddressDefault;
		public AddressTypeComboBox cboxAddressNotify;
		private System.Windows.Forms.Label lDefaultAddress;
		private System.Windows.Forms.Label lNotifyAddress;
		public AddressPickerModeless addressPickerModeless;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public AddressesWithDefaults()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}
		public void InitMaxLengthForControlsByChecker(AddressLengthFieldsChecker c)
		{
			addressPickerModeless.InitMaxLengthForControlsByChecker(c);
		}

		//---
		public void DataLoad(IFullAddressed addressed)
		{
			this.addressPickerModeless.DataLoad(addressed);
			//---
			IFullDefAddressed tt1 = addressed as IFullDefAddressed;
			// An object without IFullDefAddressed leaves the main-type picker at whatever it
			// showed before. At first that is Legal, as set in InitializeComponent.
			if(tt1!=null)
				cboxAddressDefault.AddressType = tt1.DefaultAddressType;
			//---
			IFullDefNotifyAddressed tt2 = addressed as IFullDefNotifyAddressed;
			// The same rule applies to the notification picker and IFullDefNotifyAddressed.
			if(tt2!=null)
				cboxAddressNotify.AddressType = tt2.AddressTypeForNotify;
		}
		//---
		public void DataSave(IFullAddressed addressed)
		{
			this.addressPickerModeless.DataSave(addressed);
			//---
			IFullDefAddressed tt1 = addressed as IFullDefAddressed;
			// The picker's choice is written back only when the interface is present; otherwise it
			// is dropped.
			if(tt1!=null)
				tt1.DefaultAddressType = cboxAddressDefault.AddressType;
			//---
			IFullDefNotifyAddressed tt2 = addressed as IFullDefNotifyAddressed;
			if(tt2!=null)
				tt2.AddressTypeForNotify = cboxAddressNotify.AddressType;
		}
		//-------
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
		//-------------------------
		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.addressPickerModeless = new GALRIRIX.Economic.Subjects.UI.AddressPickerModeless();
			this.cboxAddressDefault = new GALRIRIX.Economic.Subjects.UI.AddressTypeComboBox();
			this.cboxAddressNotify = new GALRIRIX.Economic.Subjects.UI.AddressTypeComboBox();
			this.lDefaultAddress = new System.Windows.Forms.Label();
			this.lNotifyAddress = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// addressPickerModeless
			// 
			this.addressPickerModeless.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.addressPickerModeless.Location = new System.Drawing.Point(0, 64);
			this.addressPickerModeless.Name = "addressPickerModeless";
			this.addressPickerModeless.Size = new System.Drawing.Size(395, 392);
			this.addressPickerModeless.TabIndex = 2;
			// 
			// cboxAddressDefault
			// 
			this.cboxAddressDefault.AddressType = GALRIRIX.Economic.Subjects.UI.AddressType.Legal;
			this.cboxAddressDefault.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.cboxAddressDefault.Location = new System.Drawing.Point(168, 0);
			this.cboxAddressDefault.Name = "cboxAddressDefault";
			this.cboxAddressDefault.Size = new System.Drawing.Size(224, 21);
			this.cboxAddressDefault.TabIndex = 0;
			// 
			// cboxAddressNotify
			// 
			this.cboxAddressNotify.AddressType = GALRIRIX.Economic.Subjects.UI.AddressType.Legal;
			this.cboxAddressNotify.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.cboxAddressNotify.Location = new System.Drawing.Point(168, 24);
			this.cboxAddressNotify.Name = "cboxAddressNotify";
			this.cboxAddressNotify.Size = new System.Drawing.Size(224, 21);
			this.cboxAddressNotify.TabIndex = 1;
			// 
			// lDefaultAddress
			// 
			this.lDefaultAddress.Location = new System.Drawing.Point(0, 0);
			this.lDefaultAddress.Name = "lDefaultAddress";
			this.lDefaultAddress.Size = new System.Drawing.Size(96, 21);
			this.lDefaultAddress.TabIndex = 3;
			this.lDefaultAddress.Text = "Основной адрес:";
			this.lDefaultAddress.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lNotifyAddress
			// 
			this.lNotifyAddress.Location = new System.Drawing.Point(0, 24);
			this.lNotifyAddress.Name = "lNotifyAddress";
			this.lNotifyAddress.Size = new System.Drawing.Size(136, 21);
			this.lNotifyAddress.TabIndex = 4;
			this.lNotifyAddress.Text = "Адрес для уведомлений:";
			this.lNotifyAddress.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// AddressesWithDefaults
			// 
			this.Controls.Add(this.lNotifyAddress);
			this.Controls.Add(this.lDefaultAddress);
			this.Controls.Add(this.cboxAddressNotify);
			this.Controls.Add(this.cboxAddressDefault);
			this.Controls.Add(this.addressPickerModeless);
			this.Name = "AddressesWithDefaults";
			this.Size = new System.Drawing.Size(400, 448);
			this.ResumeLayout(false);

		}
		#endregion
		public bool ReadOnly
		{
			set
			{
				// The pickers are disabled rather than made read-only, so they also stop taking
				// focus. The address editor receives the flag itself.
				cboxAddressDefault.Enabled = !value;
				cboxAddressNotify.Enabled = !value;
				addressPickerModeless.ReadOnly = value;
			}
		}

		public void InitializeValidation(EventHandler handler)
		{
			addressPickerModeless.InitializeValidation(handler);
		}

		public void ValidateControls(ValidationContext validator)
		{
			addressPickerModeless.ValidateControls(validator);
		}

	}
}
