/*
 * A user control for editing an entity's main address. It pairs an address type combo box with an
 * address picker inside one group box. DataLoad and DataSave act only when the given object also
 * implements IFullDefAddressed, and they move both the type and the address between that object
 * and the two controls.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using GALRIRIX.Common;
using GALRIRIX.Common.Controls;

namespace GALRIRIX.Economic.Subjects.UI
{
    public class DefaultAddress : System.Windows.Forms.UserControl, IAddressesControl
    {
        private System.Windows.Forms.GroupBox groupBox;

        public AddressTypeComboBox addressTypeComboBox;
        public GALRIRIX.Common.Controls.AddressPicker addressPicker;
        private System.ComponentModel.Container components = null;
        /// <summary>
        /// Holds the type that was last loaded, or last chosen in the combo. DataSave reads the
        /// combo directly, not this field.
        /// </summary>
        private AddressType fDefaultType;

        public DefaultAddress()
        {
            InitializeComponent();
            // The subscription must come after InitializeComponent, because the combo box does not
            // exist until then.
            addressTypeComboBox.ChangeEvent += new AddressTypeComboBox.ChangeHandler(OnTypeComboBoxChanged);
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
        #endregion

        public void DataLoad(IFullAddressed addressed)
        {
            // A null argument, or one that lacks the default-address interface, makes the cast
            // yield null. In that case nothing is loaded and the controls keep their current
            // contents.
            IFullDefAddressed mds = addressed as IFullDefAddressed;
            if (mds != null)
            {
                fDefaultType = mds.DefaultAddressType;
                addressTypeComboBox.AddressType = fDefaultType;
                addressPicker.DataLoad(mds.DefaultAddress);
            }
        }

        public void DataSave(IFullAddressed addressed)
        {
            IFullDefAddressed mds = addressed as IFullDefAddressed;
            if (mds != null)
            {
                // The type is taken from the combo at save time. Whatever the user last selected
                // is what gets stored.
                mds.DefaultAddressType = addressTypeComboBox.AddressType;
                addressPicker.DataSave(mds.DefaultAddress);
            }
        }

        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.groupBox = new System.Windows.Forms.GroupBox();
            this.addressPicker = new GALRIRIX.Common.Controls.AddressPicker();
            this.addressTypeComboBox = new GALRIRIX.Economic.Subjects.UI.AddressTypeComboBox();
            this.groupBox.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBox
            // 
            this.groupBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
                | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBox.Controls.Add(this.addressPicker);
            this.groupBox.Controls.Add(this.addressTypeComboBox);
            this.groupBox.Location = new System.Drawing.Point(4, 4);
            this.groupBox.Name = "groupBox";
            this.groupBox.Size = new System.Drawing.Size(248, 120);
            this.groupBox.TabIndex = 0;
            this.groupBox.TabStop = false;
            this.groupBox.Text = "Основной адрес: ";
            // 
            // addressPicker
            // 
            this.addressPicker.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
                | System.Windows.Forms.AnchorStyles.Right)));
            this.addressPicker.AutoScroll = true;
            this.addressPicker.AutoScrollMinSize = new System.Drawing.Size(212, 80);
            this.addressPicker.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.addressPicker.IsRequired = false;
            this.addressPicker.Location = new System.Drawing.Point(8, 32);
            this.addressPicker.Name = "addressPicker";
            this.addressPicker.Size = new System.Drawing.Size(232, 80);
            this.addressPicker.TabIndex = 9;
            // 
            // addressTypeComboBox
            // 
            this.addressTypeComboBox.AddressType = GALRIRIX.Economic.Subjects.UI.AddressType.Legal;
            this.addressTypeComboBox.Location = new System.Drawing.Point(117, 0);
            this.addressTypeComboBox.Name = "addressTypeComboBox";
            this.addressTypeComboBox.Size = new System.Drawing.Size(121, 21);
            this.addressTypeComboBox.TabIndex = 0;
            // 
            // DefaultAddress
            // 
            this.Controls.Add(this.groupBox);
            this.Name = "DefaultAddress";
            this.Size = new System.Drawing.Size(256, 130);
            this.groupBox.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

        private void OnTypeComboBoxChanged()
        {
            fDefaultType = addressTypeComboBox.AddressType;
        }
    }
}
