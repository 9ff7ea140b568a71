using System.Windows.Forms;

namespace GALRIRIX.Economic.Subjects.UI
{
	partial class UCCustomFields
	{
		private System.ComponentModel.IContainer components;

		private Button btnAdd;
		private Button btnDel;
		private DataGridViewWithValidate dgvCustomFields;
		private Label lblCustomFieldName;
		private GroupBox groupBox1;
		private Label lblCustomFieldValue;
		private DataGridViewTextBoxColumn colName;
		private DataGridViewTextBoxColumn colValue;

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
			this.btnAdd = new System.Windows.Forms.Button();
			this.btnDel = new System.Windows.Forms.Button();
			this.lblCustomFieldName = new System.Windows.Forms.Label();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.lblCustomFieldValue = new System.Windows.Forms.Label();
			this.dgvCustomFields = new DataGridViewWithValidate();
			this.colName = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.colValue = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.groupBox1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.dgvCustomFields)).BeginInit();
			this.SuspendLayout();
			// 
			// btnAdd
			// 
			this.btnAdd.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.btnAdd.Location = new System.Drawing.Point(3, 550);
			this.btnAdd.Name = "btnAdd";
			this.btnAdd.Size = new System.Drawing.Size(75, 23);
			this.btnAdd.TabIndex = 1;
			this.btnAdd.Text = "Добавить";
			this.btnAdd.UseVisualStyleBackColor = true;
			this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
			// 
			// btnDel
			// 
			this.btnDel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.btnDel.Location = new System.Drawing.Point(84, 550);
			this.btnDel.Name = "btnDel";
			this.btnDel.Size = new System.Drawing.Size(75, 23);
			this.btnDel.TabIndex = 2;
			this.btnDel.Text = "Удалить";
			this.btnDel.UseVisualStyleBackColor = true;
			this.btnDel.Click += new System.EventHandler(this.btnDel_Click);
			// 
			// lblCustomFieldName
			// 
			this.lblCustomFieldName.Anchor = System.Windows.Forms.AnchorStyles.Left;
			this.lblCustomFieldName.AutoSize = true;
			this.lblCustomFieldName.Location = new System.Drawing.Point(6, 16);
			this.lblCustomFieldName.Name = "lblCustomFieldName";
			this.lblCustomFieldName.Size = new System.Drawing.Size(0, 13);
			this.lblCustomFieldName.TabIndex = 3;
			// 
			// groupBox1
			// 
			this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
			| System.Windows.Forms.AnchorStyles.Right)));
			this.groupBox1.Controls.Add(this.lblCustomFieldValue);
			this.groupBox1.Controls.Add(this.lblCustomFieldName);
			this.groupBox1.Location = new System.Drawing.Point(6, 484);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new System.Drawing.Size(274, 60);
			this.groupBox1.TabIndex = 4;
			this.groupBox1.TabStop = false;
			this.groupBox1.Text = "Подробнее";
			// 
			// lblCustomFieldValue
			// 
			this.lblCustomFieldValue.Anchor = System.Windows.Forms.AnchorStyles.Left;
			this.lblCustomFieldValue.AutoSize = true;
			this.lblCustomFieldValue.Location = new System.Drawing.Point(6, 37);
			this.lblCustomFieldValue.Name = "lblCustomFieldValue";
			this.lblCustomFieldValue.Size = new System.Drawing.Size(0, 13);
			this.lblCustomFieldValue.TabIndex = 4;
			// 
			// dgvCustomFields
			// 
			this.dgvCustomFields.AllowUserToResizeRows = false;
			this.dgvCustomFields.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
			| System.Windows.Forms.AnchorStyles.Left) 
			| System.Windows.Forms.AnchorStyles.Right)));
			this.dgvCustomFields.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.dgvCustomFields.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.colName,
            this.colValue});
			this.dgvCustomFields.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
			this.dgvCustomFields.Location = new System.Drawing.Point(6, 3);
			this.dgvCustomFields.MultiSelect = false;
			this.dgvCustomFields.Name = "dgvCustomFields";
			this.dgvCustomFields.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
			this.dgvCustomFields.Size = new System.Drawing.Size(274, 475);
			this.dgvCustomFields.TabIndex = 0;
			this.dgvCustomFields.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvCustomFields_CellEndEdit);
			this.dgvCustomFields.EditingControlShowing += new System.Windows.Forms.DataGridViewEditingControlShowingEventHandler(this.dgvCustomFields_EditingControlShowing);
			this.dgvCustomFields.SelectionChanged += new System.EventHandler(this.dgvCustomFields_SelectionChanged);
			// 
			// colName
			// 
			this.colName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
			this.colName.HeaderText = "Название";
			this.colName.MaxInputLength = 255;
			this.colName.Name = "colName";
			// 
			// colValue
			// 
			this.colValue.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
			this.colValue.HeaderText = "Значение";
			this.colValue.MaxInputLength = 255;
			this.colValue.Name = "colValue";
			// 
			// UCCustomFields
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.BackColor = System.Drawing.SystemColors.Control;
			this.Controls.Add(this.groupBox1);
			this.Controls.Add(this.btnDel);
			this.Controls.Add(this.btnAdd);
			this.Controls.Add(this.dgvCustomFields);
			this.Name = "UCCustomFields";
			this.Size = new System.Drawing.Size(283, 576);
			this.groupBox1.ResumeLayout(false);
			this.groupBox1.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.dgvCustomFields)).EndInit();
			this.ResumeLayout(false);
		}
	}
}
