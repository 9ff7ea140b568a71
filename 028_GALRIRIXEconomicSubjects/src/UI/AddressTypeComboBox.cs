/*
 * Wraps a drop-down list of three address-type captions and converts between the selected caption
 * and an AddressType value. Any change of selection, whether by the user or through the
 * AddressType setter, raises the parameterless ChangeEvent.
 */
using System;
using System.Windows.Forms;

namespace GALRIRIX.Economic.Subjects.UI
{
	public class AddressTypeComboBox : UserControl
	{
		/// <summary>
		/// These strings are both the visible items and the keys that the AddressType getter and
		/// setter switch on. They must stay identical across all three places.
		/// </summary>
		private const string cLegal    = "юридический";
		private const string cPost     = "почтовый";
		private const string cFactical = "фактический";

		public System.Windows.Forms.ComboBox comboBox;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public AddressTypeComboBox()
		{
			InitializeComponent();
			//---
			ComboBox.ObjectCollection coll = comboBox.Items;
			coll.Add( cLegal );
			coll.Add( cPost );
			coll.Add( cFactical );
			//---
			comboBox.SelectedItem = cLegal;
		}
		//-------------------------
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
			this.comboBox = new System.Windows.Forms.ComboBox();
			this.SuspendLayout();
			// 
			// comboBox
			// 
			this.comboBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.comboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboBox.Location = new System.Drawing.Point(0, 0);
			this.comboBox.Name = "comboBox";
			this.comboBox.Size = new System.Drawing.Size(121, 21);
			this.comboBox.TabIndex = 0;
			this.comboBox.SelectedIndexChanged += new System.EventHandler(this.comboBox_SelectedIndexChanged);
			// 
			// AddressTypeComboBox
			// 
			this.Controls.Add(this.comboBox);
			this.Name = "AddressTypeComboBox";
			this.Size = new System.Drawing.Size(121, 21);
			this.ResumeLayout(false);

		}
		#endregion

		private void comboBox_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			Changed();
		}

		public event ChangeHandler ChangeEvent;

		// а само событие генерируется в коде
		private void Changed()
		{
			// The event is null while nobody has subscribed, and the check skips invoking it in
			// that case.
			if(ChangeEvent!=null) ChangeEvent();
		}

		public AddressType AddressType
		{
			get
			{
				// Any caption other than the post and legal ones, including the actual one, maps
				// to Real.
				switch(comboBox.SelectedItem.ToString())
				{
					case cPost:    return AddressType.Post;
					case cLegal:   return AddressType.Legal;
					case cFactical:
					default:       return AddressType.Real;
				}
			}
			set
			{
				// Values other than Post, Legal and Real leave the selection unchanged.
				switch(value)
				{
					case AddressType.Post  :   comboBox.SelectedItem = cPost;    break;
					case AddressType.Legal :   comboBox.SelectedItem = cLegal;   break;
					case AddressType.Real  :   comboBox.SelectedItem = cFactical;break;
				}
			}
		}
		
		//---
		public delegate void ChangeHandler();
	}
}
