/*
 * Shows, under a fixed caption, the Blocker text of an IBlocked object in a read-only, borderless,
 * multiline box. DataLoad replaces the box's designer default text.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace GALRIRIX.Economic.Subjects.UI
{
	/// <summary>
	/// Summary description for Blocker.
	/// </summary>
	public class Blocker : System.Windows.Forms.UserControl
	{
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Label lTitle;
		private System.Windows.Forms.TextBox txtBlocker;

		public Blocker()
		{
			InitializeComponent();
		}
		
		/// <summary>
		/// Copies b.Blocker as is and reads b without a null check, so the caller must pass an
		/// object.
		/// </summary>
		public void DataLoad(IBlocked b){
			this.txtBlocker.Text = b.Blocker;
		}
		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Child components are released only on an explicit Dispose, not from the finalizer
			// path.
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		
		#region Windows Form Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.lTitle = new System.Windows.Forms.Label();
			this.txtBlocker = new System.Windows.Forms.TextBox();
			this.SuspendLayout();
			// 
			// lTitle
			// 
			this.lTitle.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right))));
			this.lTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.lTitle.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
			this.lTitle.Location = new System.Drawing.Point(17, 21);
			this.lTitle.Name = "lTitle";
			this.lTitle.Size = new System.Drawing.Size(264, 72);
			this.lTitle.TabIndex = 0;
			this.lTitle.Text = "Данный объект создан и заблокирован на прямое редактирование программой:";
			this.lTitle.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
			// 
			// txtBlocker
			// 
			this.txtBlocker.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.txtBlocker.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.txtBlocker.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.txtBlocker.ForeColor = System.Drawing.SystemColors.Highlight;
			this.txtBlocker.Location = new System.Drawing.Point(50, 107);
			this.txtBlocker.Multiline = true;
			this.txtBlocker.Name = "txtBlocker";
			this.txtBlocker.ReadOnly = true;
			this.txtBlocker.Size = new System.Drawing.Size(231, 97);
			this.txtBlocker.TabIndex = 1;
			this.txtBlocker.Text = "СРО-Автоматизация";
			// 
			// Blocker
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.txtBlocker);
			this.Controls.Add(this.lTitle);
			this.Name = "Blocker";
			this.Size = new System.Drawing.Size(299, 242);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

	}
}
