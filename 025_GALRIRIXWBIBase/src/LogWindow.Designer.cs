using System;
using System.Drawing;
using System.Windows.Forms;

namespace GALRIRIX.WBI.Base
{
  partial class LogWindow
  {

    /// <summary>
    /// Required designer variable.
    /// </summary>
    private System.ComponentModel.IContainer components = null; // designer

    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    /// <param name="disposing"></param>
    protected override void Dispose(bool disposing)
    {
      if (disposing && (components != null))
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    #region Windows Form Designer generated code
    private TextBox txtlogOutput;
    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
      this.txtlogOutput = new TextBox();
      this.SuspendLayout();
      // 
      // txtlogOutput
      // 
      this.txtlogOutput.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom)
                    | AnchorStyles.Left)
                    | AnchorStyles.Right)));
      this.txtlogOutput.ImeMode = System.Windows.Forms.ImeMode.On;
      this.txtlogOutput.Location = new System.Drawing.Point(-3, -3);
      this.txtlogOutput.Multiline = true;
      this.txtlogOutput.Name = "txtlogOutput";
      this.txtlogOutput.ScrollBars = ScrollBars.Vertical;
      this.txtlogOutput.Size = new System.Drawing.Size(548, 262);
      this.txtlogOutput.TabIndex = 0;
      this.txtlogOutput.WordWrap = false;
      this.txtlogOutput.TextChanged += new System.EventHandler(this.txtlogOutput_TextChanged);

      this.AutoScaleDimensions = new SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.ClientSize = new System.Drawing.Size(542, 259);
      this.Controls.Add(this.txtlogOutput);
      this.Name = "LogWindow";
      this.Text = "LogWindow";
      this.ResumeLayout(false);
      this.PerformLayout();

    }
  }

    #endregion
}
