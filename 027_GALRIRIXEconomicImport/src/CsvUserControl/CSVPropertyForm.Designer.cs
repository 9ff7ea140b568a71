namespace GALRIRIX.Economic.Import.CsvUserControl
{
    partial class CSVPropertyForm
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.OkBtn = new System.Windows.Forms.Button();
            this.CancelBtn = new System.Windows.Forms.Button();
            this.ControlPanel = new System.Windows.Forms.Panel();
            this.panel2 = new System.Windows.Forms.Panel();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.ApplyBtn = new System.Windows.Forms.Button();
            this.Step_Import = new Import();
            this.import1 = new Import();
            this.import = new Import();
            this.ControlPanel.SuspendLayout();
            this.panel2.SuspendLayout();
            this.SuspendLayout();
            // 
            // OkBtn
            // 
            this.OkBtn.Anchor = System.Windows.Forms.AnchorStyles.Right;
            this.OkBtn.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.OkBtn.Location = new System.Drawing.Point(263, 3);
            this.OkBtn.Name = "OkBtn";
            this.OkBtn.Size = new System.Drawing.Size(75, 23);
            this.OkBtn.TabIndex = 1;
            this.OkBtn.Text = "ОК";
            this.OkBtn.UseVisualStyleBackColor = true;
            // 
            // CancelBtn
            // 
            this.CancelBtn.Anchor = System.Windows.Forms.AnchorStyles.Right;
            this.CancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.CancelBtn.Location = new System.Drawing.Point(344, 3);
            this.CancelBtn.Name = "CancelBtn";
            this.CancelBtn.Size = new System.Drawing.Size(75, 23);
            this.CancelBtn.TabIndex = 2;
            this.CancelBtn.Text = "Отмена";
            this.CancelBtn.UseVisualStyleBackColor = true;
            // 
            // ControlPanel
            // 
            this.ControlPanel.Controls.Add(this.ApplyBtn);
            this.ControlPanel.Controls.Add(this.OkBtn);
            this.ControlPanel.Controls.Add(this.CancelBtn);
            this.ControlPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.ControlPanel.Location = new System.Drawing.Point(0, 344);
            this.ControlPanel.Name = "ControlPanel";
            this.ControlPanel.Size = new System.Drawing.Size(511, 33);
            this.ControlPanel.TabIndex = 3;
            // 
            // panel2
            // 
            this.panel2.BackColor = System.Drawing.SystemColors.ButtonHighlight;
            this.panel2.Controls.Add(this.label2);
            this.panel2.Controls.Add(this.label1);
            this.panel2.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel2.Location = new System.Drawing.Point(0, 0);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(511, 56);
            this.panel2.TabIndex = 4;
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(47, 28);
            this.label2.Margin = new System.Windows.Forms.Padding(3);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(436, 13);
            this.label2.TabIndex = 1;
            this.label2.Text = "Выберите нужные свойства для того чтобы корректно отобразить данные из файла";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.label1.Location = new System.Drawing.Point(12, 9);
            this.label1.Margin = new System.Windows.Forms.Padding(3);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(285, 13);
            this.label1.TabIndex = 0;
            this.label1.Text = "Настройка параметров кодировки и разметки";
            // 
            // ApplyBtn
            // 
            this.ApplyBtn.Anchor = System.Windows.Forms.AnchorStyles.Right;
            this.ApplyBtn.Location = new System.Drawing.Point(425, 3);
            this.ApplyBtn.Name = "ApplyBtn";
            this.ApplyBtn.Size = new System.Drawing.Size(75, 23);
            this.ApplyBtn.TabIndex = 5;
            this.ApplyBtn.Text = "Применить";
            this.ApplyBtn.UseVisualStyleBackColor = true;
            this.ApplyBtn.Click += new System.EventHandler(this.ApplyBtn_Click);
            // 
            // Step_Import
            // 
            this.Step_Import.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.Step_Import.BegginingMax = 100;
            this.Step_Import.Beginning = 2;
            this.Step_Import.Delimiter = ',';
            this.Step_Import.Encoding = "65001: UTF-8";
            this.Step_Import.FloodDelimiter = false;
            this.Step_Import.LimiterString = '"';
            this.Step_Import.Location = new System.Drawing.Point(0, 53);
            this.Step_Import.Name = "Step_Import";
            this.Step_Import.Padding = new System.Windows.Forms.Padding(10);
            this.Step_Import.Preview = "";
            this.Step_Import.Size = new System.Drawing.Size(511, 289);
            this.Step_Import.TabIndex = 0;
            // 
            // import1
            // 
            this.import1.BegginingMax = 100;
            this.import1.Beginning = 2;
            this.import1.Delimiter = ',';
            this.import1.Encoding = "65001: UTF-8";
            this.import1.FloodDelimiter = false;
            this.import1.LimiterString = '"';
            this.import1.Location = new System.Drawing.Point(3, 3);
            this.import1.Name = "import1";
            this.import1.Padding = new System.Windows.Forms.Padding(10);
            this.import1.Preview = "";
            this.import1.Size = new System.Drawing.Size(490, 326);
            this.import1.TabIndex = 0;
            // 
            // import
            // 
            this.import.BegginingMax = 100;
            this.import.Beginning = 2;
            this.import.Delimiter = ',';
            this.import.Encoding = "65001: UTF-8";
            this.import.FloodDelimiter = false;
            this.import.LimiterString = '"';
            this.import.Location = new System.Drawing.Point(3, 3);
            this.import.Name = "Import";
            this.import.Padding = new System.Windows.Forms.Padding(10);
            this.import.Preview = "";
            this.import.Size = new System.Drawing.Size(490, 326);
            this.import.TabIndex = 0;
            // 
            // CSVPropertyForm
            // 
            this.AcceptButton = this.OkBtn;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.CancelBtn;
            this.ClientSize = new System.Drawing.Size(511, 377);
            this.Controls.Add(this.panel2);
            this.Controls.Add(this.ControlPanel);
            this.Controls.Add(this.Step_Import);
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(527, 414);
            this.Name = "CSVPropertyForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Свойства CSV файла";
            this.ControlPanel.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this.panel2.PerformLayout();
            this.ResumeLayout(false);
        }

        private Import Step_Import;
        private Import import1;
        private Import import;
        private System.Windows.Forms.Button OkBtn;
        private System.Windows.Forms.Button CancelBtn;
        private System.Windows.Forms.Panel ControlPanel;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Button ApplyBtn;
    }
}
