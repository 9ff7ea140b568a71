/*
 * Shows, inside a bold group box, one LineAlign row per text line location of the attached
 * specification: the extra lines first, numbered with negative indices, then the normal lines
 * numbered from 1. AttachSpecifiaction stores the specification and rebuilds the rows, resizing
 * the control to fit them and hiding it when there are none. A key press with both checked keys
 * held rolls back the shared History.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using Xceed.SmartUI;
using Xceed.SmartUI.Graphics;

namespace GALRIRIX.PrintEnvelope.CustomBlank.UI
{
	/// <summary>
	/// Summary description for FieldLines.
	/// </summary>
	public class FieldLines : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.Windows.Forms.GroupBox gbName;
		private System.Windows.Forms.Panel PColor;
		private System.ComponentModel.Container components = null;

		private System.Windows.Forms.Label lNameOther;	
		private System.Windows.Forms.Label lNameX;
		private System.Windows.Forms.Label lNameY;

		private IFieldSpecification mSpecification;

		public FieldLines()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
					components.Dispose();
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
            this.gbName = new System.Windows.Forms.GroupBox();
            this.lNameOther = new System.Windows.Forms.Label();
            this.lNameX = new System.Windows.Forms.Label();
            this.lNameY = new System.Windows.Forms.Label();
            this.PColor = new System.Windows.Forms.Panel();
            this.gbName.SuspendLayout();
            this.SuspendLayout();
            // 
            // gbName
            // 
            this.gbName.Controls.Add(this.lNameOther);
            this.gbName.Controls.Add(this.lNameX);
            this.gbName.Controls.Add(this.lNameY);
            this.gbName.Controls.Add(this.PColor);
            this.gbName.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gbName.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.gbName.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.gbName.Location = new System.Drawing.Point(0, 0);
            this.gbName.Name = "gbName";
            this.gbName.Size = new System.Drawing.Size(242, 138);
            this.gbName.TabIndex = 7;
            this.gbName.TabStop = false;
            this.gbName.Text = "  Строки \"От кого\"";
            // 
            // lNameOther
            // 
            this.lNameOther.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.lNameOther.Location = new System.Drawing.Point(172, 14);
            this.lNameOther.Name = "lNameOther";
            this.lNameOther.Size = new System.Drawing.Size(64, 14);
            this.lNameOther.TabIndex = 14;
            this.lNameOther.Text = "длина (мм)";
            this.lNameOther.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lNameX
            // 
            this.lNameX.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.lNameX.Location = new System.Drawing.Point(40, 14);
            this.lNameX.Name = "lNameX";
            this.lNameX.Size = new System.Drawing.Size(62, 14);
            this.lNameX.TabIndex = 13;
            this.lNameX.Text = "слева (мм)";
            this.lNameX.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lNameY
            // 
            this.lNameY.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.lNameY.Location = new System.Drawing.Point(104, 14);
            this.lNameY.Name = "lNameY";
            this.lNameY.Size = new System.Drawing.Size(68, 14);
            this.lNameY.TabIndex = 12;
            this.lNameY.Text = "сверху (мм)";
            this.lNameY.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // PColor
            // 
            this.PColor.Location = new System.Drawing.Point(8, 4);
            this.PColor.Name = "PColor";
            this.PColor.Size = new System.Drawing.Size(6, 6);
            this.PColor.TabIndex = 11;
            // 
            // FieldLines
            // 
            this.Controls.Add(this.gbName);
            this.Name = "FieldLines";
            this.Size = new System.Drawing.Size(242, 138);
            this.gbName.ResumeLayout(false);
            this.ResumeLayout(false);

        }
		#endregion

		public void AttachSpecifiaction( IFieldSpecification spec )
		{
			mSpecification = spec;
			OnPropChanged();
		}

		private void OnPropChanged()
		{
			// The small PColor panel acts as a swatch of the specification's colour.
			PColor.BackColor = mSpecification.Color;
			gbName.Text = string.Format( "   Строки" );

            int top = 30;
			this.Height = 30;

			// Iterates over a copy because removing from gbName.Controls while enumerating it
			// directly would change the collection mid-loop; only old LineAlign rows are removed,
			// while the labels and the swatch stay.
			foreach ( Control item in new System.Collections.ArrayList(this.gbName.Controls) )
			{
				if ( item is LineAlign )
				{
                    this.gbName.Controls.Remove(item);
				}
			}

			LineAlign lastControl = null;
			foreach ( ITextLineLocation line in mSpecification.ExtraLocation.Lines )
			{
				int count = mSpecification.ExtraLocation.Lines.IndexOf(line);

				// Extra lines get indices counting up to -1: with 2 extra lines, the first gets -2
				// and the second -1.
				lastControl = new LineAlign(-mSpecification.ExtraLocation.Lines.Count + count, mSpecification, line);
				lastControl.Left = 8;
				lastControl.Top = count * lastControl.Height + top;
				
				this.gbName.Controls.Add(lastControl);
				// Set after adding the row so it does not keep the bold font it would otherwise
				// take from gbName.
				lastControl.Font = new System.Drawing.Font(lastControl.Font.Name, lastControl.Font.Size, System.Drawing.FontStyle.Regular);

			}
			foreach ( ITextLineLocation line in this.mSpecification.NormalLocation.Lines )
			{
				int count = this.mSpecification.NormalLocation.Lines.IndexOf(line);
				
				lastControl = new LineAlign(count + 1, mSpecification, line);
				lastControl.Left = 8;
				// Normal rows sit below every extra row: with 2 extra lines, the first normal row
				// lands at (2 + 0) * height + 30.
				lastControl.Top = (mSpecification.ExtraLocation.Lines.Count + count) * lastControl.Height + top;
				
				this.gbName.Controls.Add(lastControl);
				lastControl.Font = new System.Drawing.Font(lastControl.Font.Name, lastControl.Font.Size, System.Drawing.FontStyle.Regular);

				this.Height = lastControl.Top + lastControl.Height + top;
			}

            // Null here means both line collections were empty, so there is nothing to show.
            if (lastControl == null)
            {
                this.Visible = false;
            }
            else
            {
                this.Height = lastControl.Top + lastControl.Height + 5;
                this.Visible = true;
            }

		}

		/// <summary>
		/// Обработка CTRL+Z производится только во время работы с вкладкой по заполнению строк и дополн. свойств
		/// </summary>
		protected override void OnKeyPress( KeyPressEventArgs e )
		{
			base.OnKeyPress(e);
			
			if ( CommonUtils.GetKeyState(17) < 0 && CommonUtils.GetKeyState(90) < 0 )
			{
				History.Instance.Rollback();
			}
		}

	}
}
