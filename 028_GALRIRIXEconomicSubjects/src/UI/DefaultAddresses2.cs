/*
 * A user control that shows an entity's main address in a picker. Its type appears as a label in
 * the group box header, next to a change link. Changing the type is left to the host through
 * lnkChangeDefaultEvent, and the label itself is set only by DataLoad. The type is saved by
 * turning the label text back into an AddressType, so the Russian names act as the stored form
 * between DataLoad and DataSave. ReadOnly locks the picker and the change link together.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using GALRIRIX.Common;
using GALRIRIX.Common.Controls;

namespace GALRIRIX.Economic.Subjects.UI
{
	/// <summary>
	/// Summary description for DefaultAddresses2.
	/// </summary>
	public class DefaultAddresses2 : System.Windows.Forms.UserControl, IAddressesControl
	{
        private System.Windows.Forms.GroupBox groupBox;
        private System.Windows.Forms.LinkLabel lnkChangeDefault;
        public GALRIRIX.Common.Controls.AddressPicker addressPicker;
        private System.Windows.Forms.Label lbaddressTypeDefault;
        private System.Windows.Forms.Label lbaddressTypeLabel;
        private System.Windows.Forms.Label lbLeft;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        public DefaultAddresses2()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Unlike the picker subclass, this control passes its inner picker to the checker, because
        /// the address fields live there.
        /// </summary>
        public void InitMaxLengthForControlsByChecker( AddressLengthFieldsChecker  c)
        {
            c.SetMaxLengthForControls(addressPicker );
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

        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.groupBox = new System.Windows.Forms.GroupBox();
            this.lbaddressTypeLabel = new System.Windows.Forms.Label();
            this.lbLeft = new System.Windows.Forms.Label();
            this.lbaddressTypeDefault = new System.Windows.Forms.Label();
            this.addressPicker = new GALRIRIX.Common.Controls.AddressPicker();
            this.lnkChangeDefault = new System.Windows.Forms.LinkLabel();
            this.groupBox.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBox
            // 
            this.groupBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
                | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBox.Controls.Add(this.lbaddressTypeLabel);
            this.groupBox.Controls.Add(this.lbLeft);
            this.groupBox.Controls.Add(this.addressPicker);
            this.groupBox.Controls.Add(this.lnkChangeDefault);
            this.groupBox.Controls.Add(this.lbaddressTypeDefault);
            this.groupBox.Location = new System.Drawing.Point(-1, 1);
            this.groupBox.Name = "groupBox";
            this.groupBox.Size = new System.Drawing.Size(318, 116);
            this.groupBox.TabIndex = 0;
            this.groupBox.TabStop = false;
            this.groupBox.Text = "Основной адрес:";
            // 
            // lbaddressTypeLabel
            // 
            this.lbaddressTypeLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lbaddressTypeLabel.Location = new System.Drawing.Point(247, -2);
            this.lbaddressTypeLabel.Name = "lbLeft";
            this.lbaddressTypeLabel.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.lbaddressTypeLabel.Size = new System.Drawing.Size(6, 13);
            this.lbaddressTypeLabel.TabIndex = 6;
            this.lbaddressTypeLabel.Text = ")";
            this.lbaddressTypeLabel.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lbRight
            // 
            this.lbLeft.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lbLeft.BackColor = System.Drawing.SystemColors.Control;
            this.lbLeft.Location = new System.Drawing.Point(306, -2);
            this.lbLeft.Name = "lbRight";
            this.lbLeft.Size = new System.Drawing.Size(6, 13);
            this.lbLeft.TabIndex = 5;
            this.lbLeft.Text = ")";
            this.lbLeft.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // addressPicker
            // 
            this.addressPicker.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
                | System.Windows.Forms.AnchorStyles.Right)));
            this.addressPicker.AutoScroll = true;
            this.addressPicker.AutoScrollMinSize = new System.Drawing.Size(212, 80);
            this.addressPicker.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.addressPicker.IsRequired = false;
            this.addressPicker.Location = new System.Drawing.Point(8, 26);
            this.addressPicker.Name = "addressPicker";
            this.addressPicker.Size = new System.Drawing.Size(301, 80);
            this.addressPicker.TabIndex = 3;
            // 
            // lnkChangeDefault
            // 
            this.lnkChangeDefault.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lnkChangeDefault.Location = new System.Drawing.Point(252, -2);
            this.lnkChangeDefault.Name = "lnkChangeDefault";
            this.lnkChangeDefault.Size = new System.Drawing.Size(57, 17);
            this.lnkChangeDefault.TabIndex = 1;
            this.lnkChangeDefault.TabStop = true;
            this.lnkChangeDefault.Text = "Изменить..";
            this.lnkChangeDefault.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkChangeDefault_LinkClicked);
            // 
            // lbaddressTypeDefault
            // 
            this.lbaddressTypeDefault.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lbaddressTypeDefault.AutoSize = true;
            this.lbaddressTypeDefault.Location = new System.Drawing.Point(172, -2);
            this.lbaddressTypeDefault.Name = "lbaddressTypeDefault";
            this.lbaddressTypeDefault.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.lbaddressTypeDefault.Size = new System.Drawing.Size(75, 13);
            this.lbaddressTypeDefault.TabIndex = 4;
            this.lbaddressTypeDefault.Text = "Юридический";
            // 
            // DefaultAddresses2
            // 
            this.Controls.Add(this.groupBox);
            this.Name = "DefaultAddresses2";
            this.Size = new System.Drawing.Size(318, 125);
            this.Load += new System.EventHandler(this.DefaultAddresses_Load);
            this.groupBox.ResumeLayout(false);
            this.groupBox.PerformLayout();
            this.ResumeLayout(false);

        }
        #endregion

        public event System.EventHandler lnkChangeDefaultEvent;
        private void lnkChangeDefault_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            // The link's own sender and event arguments are forwarded. If no host has subscribed,
            // a click does nothing.
            if(lnkChangeDefaultEvent != null)
                lnkChangeDefaultEvent(sender,e);
        }

        public event System.EventHandler lnkChangeNotifyEvent;
        private void addressPicker_linkLabel1_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
        if (lnkChangeNotifyEvent != null)
          lnkChangeNotifyEvent(sender, e);
        }


        private string GetAddressTypeName(AddressType type)
        {
            // Gives the label text for each of the three known types. Any other value gives an
            // empty string.
            switch (type)
            {
                case AddressType.Legal:
                    return "Юридический";
                case AddressType.Post:
                    return "Почтовый";
                case AddressType.Real:
                    return "Фактический";
                default:
                    return string.Empty;
            }
        }

        private AddressType ParseAddressTypeName(string Name)
        {
            // This is the inverse of GetAddressTypeName. Any text other than the three names,
            // including the empty string, comes back as Real. For example, a type outside the
            // three is shown as "" and is then saved as Real.
            switch (Name)
            {
                case "Юридический":
                    return AddressType.Legal;
                case "Почтовый":
                    return AddressType.Post;
                case "Фактический":
                    return AddressType.Real;
                    default:
                    return AddressType.Real;
            }
        }

        public void DataLoad(IFullAddressed addressed)
        {
            IFullDefAddressed mds = addressed as IFullDefAddressed;
            if (mds != null)
            {
                lbaddressTypeDefault.Text = GetAddressTypeName(mds.DefaultAddressType);
                // Keeps the name right-aligned against the ")" label. With AutoSize on, Width
                // follows the new text, so X = 247 - 75 = 172 for "Юридический", and a shorter
                // name moves further right.
                lbaddressTypeDefault.Location = new Point(lbaddressTypeLabel.Location.X - lbaddressTypeDefault.Width, lbaddressTypeDefault.Location.Y);
                addressPicker.DataLoad(mds.DefaultAddress);
            }
        }
        public void DataSave(IFullAddressed addressed)
        {
            IFullDefAddressed mds = addressed as IFullDefAddressed;
            if (mds != null)
            {
                // The saved type is whatever DataLoad last put in the label, because nothing else
                // in this class writes that text.
                mds.DefaultAddressType = ParseAddressTypeName(lbaddressTypeDefault.Text);
                addressPicker.DataSave(mds.DefaultAddress);
            }
        }
        public bool ReadOnly
        {
            set
            {
                // The picker and the change link are switched together, so a read-only view cannot
                // start a type change.
                this.addressPicker.ReadOnly = value;
                if (value == true)
                {
                    this.lnkChangeDefault.Enabled = false;
                }
                else
                {
                    this.lnkChangeDefault.Enabled = true;
                }
            }
        }

        public void ValidateControls(ValidationContext validator)
        {
            addressPicker.ValidateControls(validator);
        }

        public void InitializeValidation(EventHandler handler)
        {
            addressPicker.InitializeValidation(handler);
        }

        private void DefaultAddresses_Load(object sender, EventArgs e)
        {
            // This overrides the designer's TabStop = true when the control loads, so Tab moves
            // past the change link.
            lnkChangeDefault.TabStop = false;
        }
	}
}
