namespace GALRIRIX.EfirLib
{
    partial class BrowserForm
    {
        /// <summary>
        /// Контейнер компонентов формы
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Освобождение ресурсов
        /// </summary>
        /// <param name="disposing">освобождать ли управляемые ресурсы</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Создание элементов формы
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BrowserForm));
            this.loadingMessage_label = new System.Windows.Forms.Label();
            this.infoBox = new System.Windows.Forms.TextBox();
            this.webBrowser = new System.Windows.Forms.WebBrowser();
            this.SuspendLayout();
            // 
            // loadingMessage_label
            // 
            this.loadingMessage_label.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.loadingMessage_label.AutoSize = true;
            this.loadingMessage_label.BackColor = System.Drawing.Color.White;
            this.loadingMessage_label.Font = new System.Drawing.Font("Segoe UI", 15.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.loadingMessage_label.Location = new System.Drawing.Point(357, 366);
            this.loadingMessage_label.Name = "loadingMessage_label";
            this.loadingMessage_label.Size = new System.Drawing.Size(391, 30);
            this.loadingMessage_label.TabIndex = 7;
            this.loadingMessage_label.Text = "Идет загрузка. Пожалуйста, подождите";
            this.loadingMessage_label.Visible = false;
            // 
            // infoBox
            // 
            this.infoBox.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.infoBox.Location = new System.Drawing.Point(12, 12);
            this.infoBox.Name = "infoBox";
            this.infoBox.Size = new System.Drawing.Size(1081, 20);
            this.infoBox.TabIndex = 10;
            // 
            // webBrowser
            // 
            this.webBrowser.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.webBrowser.Location = new System.Drawing.Point(12, 38);
            this.webBrowser.MinimumSize = new System.Drawing.Size(20, 20);
            this.webBrowser.Name = "Browser_";
            this.webBrowser.Size = new System.Drawing.Size(1081, 712);
            this.webBrowser.TabIndex = 11;
            // 
            // BrowserForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.MediumSeaGreen;
            this.ClientSize = new System.Drawing.Size(1105, 762);
            this.Controls.Add(this.webBrowser);
            this.Controls.Add(this.infoBox);
            this.Controls.Add(this.loadingMessage_label);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimumSize = new System.Drawing.Size(810, 800);
            this.Name = "BrowserForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Заполнение полей на сайтах данными из программы ПАУ";
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        private System.Windows.Forms.Label loadingMessage_label;
        private System.Windows.Forms.TextBox infoBox;
        private System.Windows.Forms.WebBrowser webBrowser;
    }
}
