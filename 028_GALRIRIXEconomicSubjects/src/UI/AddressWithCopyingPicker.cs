/*
 * A user control that puts an address picker under a header row with two links, each of which
 * copies the formatted address from another instance of this control into its own picker. The copy
 * targets are set through SetCopySource1 and SetCopySource2, or for all three controls at once
 * through InitThreeAddresses. Validation, address text and the inner picker itself are passed
 * straight through to that picker. InvisibleCopyAddress drops the header row for forms that need
 * no copying.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

using GALRIRIX.Common;
using GALRIRIX.Common.Controls;

namespace GALRIRIX.Economic.Subjects.UI
{
    public class AddressWithCopyingPicker : System.Windows.Forms.UserControl
    {
        private GALRIRIX.Common.Controls.AddressPicker mAddressPicker2;
        private System.Windows.Forms.LinkLabel linklblCopyFrom2;
        private System.Windows.Forms.Label lOr;
        private System.Windows.Forms.LinkLabel linklblCopyFrom1;
        private System.Windows.Forms.Label lCopyFrom;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// These are the controls the first and second links copy from. They are set only by
        /// SetCopySource1 and SetCopySource2, and the click handlers do not check them for null, so
        /// they must be assigned before a link can be clicked.
        /// </summary>
        AddressWithCopyingPicker source1;
        AddressWithCopyingPicker source2;
        public AddressWithCopyingPicker()
        {
            // This call is required by the Windows.Forms Designer.
            InitializeComponent();

        }

        /// <summary>
        /// The inner picker. The click handlers use it on both sides of a copy: they read the
        /// source control's Original and write to this control's Original.
        /// </summary>
        public GALRIRIX.Common.Controls.AddressPicker Original
        {
            get
            {
                return mAddressPicker2;
            }
        }

        public string GetAddressString()
        {
            return Original.GetAddressString();
        }

        public void InitializeValidation(EventHandler handler)
        {
            Original.InitializeValidation(handler);
        }

        public void ValidateControls(GALRIRIX.Common.ValidationContext validator)
        {
            Original.ValidateControls(validator);
        }

        /// <summary>
        /// The caption and the source are set together so that the link text always names the
        /// control that the click copies from.
        /// </summary>
        public void SetCopySource1(string txt, AddressWithCopyingPicker source)
        {
            linklblCopyFrom1.Text = txt;
            source1 = source;
        }

        public void SetCopySource2(string txt, AddressWithCopyingPicker source)
        {
            linklblCopyFrom2.Text = txt;
            source2 = source;
        }

        /// <summary>
        /// Each control gets the other two, in argument order. For example, a1's first link shows
        /// t2 and copies from a2, its second shows t3 and copies from a3, and a2 gets (t1, a1) and
        /// (t3, a3).
        /// </summary>
        public static void InitThreeAddresses(string t1, AddressWithCopyingPicker a1,
            string t2, AddressWithCopyingPicker a2,
            string t3, AddressWithCopyingPicker a3)
        {
            a1.SetCopySource1(t2, a2);
            a1.SetCopySource2(t3, a3);
            a2.SetCopySource1(t1, a1);
            a2.SetCopySource2(t3, a3);
            a3.SetCopySource1(t1, a1);
            a3.SetCopySource2(t2, a2);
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
            this.linklblCopyFrom2 = new System.Windows.Forms.LinkLabel();
            this.lOr = new System.Windows.Forms.Label();
            this.linklblCopyFrom1 = new System.Windows.Forms.LinkLabel();
            this.lCopyFrom = new System.Windows.Forms.Label();
            this.mAddressPicker2 = new GALRIRIX.Common.Controls.AddressPicker();
            this.SuspendLayout();
            // 
            // linklblCopyFrom2
            // 
            this.linklblCopyFrom2.Location = new System.Drawing.Point(232, 0);
            this.linklblCopyFrom2.Name = "linklblCopyFrom2";
            this.linklblCopyFrom2.Size = new System.Drawing.Size(80, 24);
            this.linklblCopyFrom2.TabIndex = 12;
            this.linklblCopyFrom2.TabStop = true;
            this.linklblCopyFrom2.Tag = "2";
            this.linklblCopyFrom2.Text = "почтового";
            this.linklblCopyFrom2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.linklblCopyFrom2.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linklblCopyFrom2_LinkClicked);
            // 
            // lOr
            // 
            this.lOr.Location = new System.Drawing.Point(208, 0);
            this.lOr.Name = "lOr";
            this.lOr.Size = new System.Drawing.Size(24, 24);
            this.lOr.TabIndex = 11;
            this.lOr.Text = "или";
            this.lOr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // linklblCopyFrom1
            // 
            this.linklblCopyFrom1.Location = new System.Drawing.Point(128, 0);
            this.linklblCopyFrom1.Name = "linklblCopyFrom1";
            this.linklblCopyFrom1.Size = new System.Drawing.Size(80, 24);
            this.linklblCopyFrom1.TabIndex = 10;
            this.linklblCopyFrom1.TabStop = true;
            this.linklblCopyFrom1.Tag = "1";
            this.linklblCopyFrom1.Text = "фактического";
            this.linklblCopyFrom1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.linklblCopyFrom1.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linklblCopyFrom1_LinkClicked);
            // 
            // lCopyFrom
            // 
            this.lCopyFrom.Location = new System.Drawing.Point(0, 0);
            this.lCopyFrom.Name = "lCopyFrom";
            this.lCopyFrom.Size = new System.Drawing.Size(128, 24);
            this.lCopyFrom.TabIndex = 9;
            this.lCopyFrom.Text = "Скопировать адрес из";
            this.lCopyFrom.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mAddressPicker2
            // 
            this.mAddressPicker2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
                | System.Windows.Forms.AnchorStyles.Right)));
            this.mAddressPicker2.AutoScroll = true;
            this.mAddressPicker2.AutoScrollMinSize = new System.Drawing.Size(212, 80);
            this.mAddressPicker2.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.mAddressPicker2.IsRequired = false;
            this.mAddressPicker2.Location = new System.Drawing.Point(0, 24);
            this.mAddressPicker2.Name = "addressPicker";
            this.mAddressPicker2.Size = new System.Drawing.Size(314, 80);
            this.mAddressPicker2.TabIndex = 8;
            // 
            // AddressWithCopyingPicker
            // 
            this.AutoScroll = true;
            this.AutoScrollMinSize = new System.Drawing.Size(320, 112);
            this.Controls.Add(this.linklblCopyFrom2);
            this.Controls.Add(this.lOr);
            this.Controls.Add(this.linklblCopyFrom1);
            this.Controls.Add(this.lCopyFrom);
            this.Controls.Add(this.mAddressPicker2);
            this.Name = "AddressWithCopyingPicker";
            this.Size = new System.Drawing.Size(320, 112);
            this.ResumeLayout(false);

        }

        #endregion

        private void linklblCopyFrom1_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            // Takes the source picker's formatted address string and loads it as this picker's
            // text, replacing whatever was typed here.
            Original.SetAddressControlText(source1.Original.GetAddressFormatString());
        }

        private void linklblCopyFrom2_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            Original.SetAddressControlText(source2.Original.GetAddressFormatString());
        }

        public void InvisibleCopyAddress()
        {
            // With the 24-pixel header row hidden, the minimum scroll size shrinks from 320x112 to
            // 274x80. The picker then moves from y=24 to y=0 so that no blank strip is left above
            // it.
            this.AutoScrollMinSize = new Size(274, 80);
            lCopyFrom.Visible = false;
            lOr.Visible = false;
            linklblCopyFrom1.Visible = false;
            linklblCopyFrom2.Visible = false;
            this.mAddressPicker2.Location = new Point(0, 0);
        }
    }
}
