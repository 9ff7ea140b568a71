/*
 * Lets a user keep named column settings for one grid and edit the selected one: which columns are
 * visible and in what order, up to three grouping columns and up to three further sort columns.
 * The left list holds copies of the stored non-default settings. Picking one fills the checked
 * list and six combo boxes with that setting's own ColumnSettings objects, so DataSave writes the
 * form's choices straight into the setting. Adding, renaming, deleting, closing and switching the
 * selection first save the form into the setting, then rewrite all of this grid's and user's
 * stored settings from the list. The flags isFormLoad and isLBSelect keep change handlers quiet
 * while the form fills itself or reinserts a list item.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using GALRIRIX.Common;
using GALRIRIX.Common.UI.Grids;
using GALRIRIX.Common.UI.Helpers;
using GALRIRIX.Common.USettings;
using Xceed.Grid;
using Xceed.SmartUI.Controls.CheckedListBox;

namespace GALRIRIX.Commons.Grid
{
	/// <summary>
	/// Форма для настройки столбцов таблицы.
	/// </summary>
	public class FormEditGridInfo : Form
	{
		/// <summary>
		/// Limit on entries in lbSettings; btnAdd refuses only when the count equals this value,
		/// and default settings are never in that list.
		/// </summary>
		private const int OPTIONSCOUNT = 15;
		private IContainer components;

		private Panel panelNames;
		private Panel panelProperties;
		private Panel panel2;
		private TabControl tabControl1;
		private TabPage tabPage1;
		private Button buttonDown;
		private Button buttonUp;
		private SmartCheckedListBox list;
		private TabPage tabPage2;
		private Button buttonClear;
		private Label label8;
		private Panel panelG3;
		private RadioButton radioButtonGD3;
		private RadioButton radioButtonGA3;
		private ComboBox comboBoxG3;
		private Label label1;
		private Panel panelG2;
		private RadioButton radioButtonGD2;
		private RadioButton radioButtonGA2;
		private ComboBox comboBoxG2;
		private Label label2;
		private Panel panelG1;
		private RadioButton radioButtonGD1;
		private RadioButton radioButtonGA1;
		private ComboBox comboBoxG1;
		private Label label3;
		private Label label7;
		private TabPage tabPage3;
		private Label label9;
		private Panel panelS3;
		private RadioButton radioButtonD3;
		private RadioButton radioButtonA3;
		private ComboBox comboBoxS3;
		private Label label6;
		private Panel panelS2;
		private RadioButton radioButtonD2;
		private RadioButton radioButtonA2;
		private ComboBox comboBoxS2;
		private Label label5;
		private Panel panelS1;
		private RadioButton radioButtonD1;
		private RadioButton radioButtonA1;
		private ComboBox comboBoxS1;
		private Label label4;
		private Panel panelBottom;
		private ListBox lbSettings;
		private Button btnAdd;
		private Panel panel3;
		private Button btnDefault;
		private Button btnOK;
		private Button btnChange;
		private Button btnDelete;

		/// <summary>
		/// Инициализация формы.
		/// </summary>
		private FormEditGridInfo()
		{
            // Жесткая привязка лицензий
            Xceed.Grid.Licenser.LicenseKey = "<XCEED_GRID_LICENSE_KEY>";
            Xceed.SmartUI.Licenser.LicenseKey = "<XCEED_SMARTUI_LICENSE_KEY>";

			InitializeComponent();

			// Needs the list control that InitializeComponent has just created.
			StyleHelper.ApplyStyleHooks( list );
		}

		/// <summary>
		/// Освобождение ресурсов.
		/// </summary>
		/// <param name="disposing"><see langword="true"/> - освободить управляемые ресурсы,
		/// иначе<see langword="false"/>.</param>
		protected override void Dispose( bool disposing )
		{
			if (disposing && (components != null))
			{
				components.Dispose();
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
			this.components = new Container();
            this.panelNames = new Panel();
            this.btnChange = new Button();
            this.btnDelete = new Button();
            this.btnAdd = new Button();
            this.lbSettings = new ListBox();
            this.panelProperties = new Panel();
            this.panel2 = new Panel();
            this.tabControl1 = new TabControl();
            this.tabPage1 = new TabPage();
            this.buttonDown = new Button();
            this.buttonUp = new Button();
            this.list = new SmartCheckedListBox(this.components);
            this.tabPage2 = new TabPage();
            this.buttonClear = new Button();
            this.label8 = new Label();
            this.panelG3 = new Panel();
            this.radioButtonGD3 = new RadioButton();
            this.radioButtonGA3 = new RadioButton();
            this.comboBoxG3 = new ComboBox();
            this.label1 = new Label();
            this.panelG2 = new Panel();
            this.radioButtonGD2 = new RadioButton();
            this.radioButtonGA2 = new RadioButton();
            this.comboBoxG2 = new ComboBox();
            this.label2 = new Label();
            this.panelG1 = new Panel();
            this.radioButtonGD1 = new RadioButton();
            this.radioButtonGA1 = new RadioButton();
            this.comboBoxG1 = new ComboBox();
            this.label3 = new Label();
            this.label7 = new Label();
            this.tabPage3 = new TabPage();
            this.label9 = new Label();
            this.panelS3 = new Panel();
            this.radioButtonD3 = new RadioButton();
            this.radioButtonA3 = new RadioButton();
            this.comboBoxS3 = new ComboBox();
            this.label6 = new Label();
            this.panelS2 = new Panel();
            this.radioButtonD2 = new RadioButton();
            this.radioButtonA2 = new RadioButton();
            this.comboBoxS2 = new ComboBox();
            this.label5 = new Label();
            this.panelS1 = new Panel();
            this.radioButtonD1 = new RadioButton();
            this.radioButtonA1 = new RadioButton();
            this.comboBoxS1 = new ComboBox();
            this.label4 = new Label();
            this.panelBottom = new Panel();
            this.btnOK = new Button();
            this.btnDefault = new Button();
            this.panel3 = new Panel();
            this.panelNames.SuspendLayout();
            this.panelProperties.SuspendLayout();
            this.panel2.SuspendLayout();
            this.tabControl1.SuspendLayout();
            this.tabPage1.SuspendLayout();
            ((ISupportInitialize)(this.list)).BeginInit();
            this.tabPage2.SuspendLayout();
            this.panelG3.SuspendLayout();
            this.panelG2.SuspendLayout();
            this.panelG1.SuspendLayout();
            this.tabPage3.SuspendLayout();
            this.panelS3.SuspendLayout();
            this.panelS2.SuspendLayout();
            this.panelS1.SuspendLayout();
            this.panelBottom.SuspendLayout();
            this.SuspendLayout();
            // 
            // panelNames
            // 
            this.panelNames.Controls.Add(this.btnChange);
            this.panelNames.Controls.Add(this.btnDelete);
            this.panelNames.Controls.Add(this.btnAdd);
            this.panelNames.Controls.Add(this.lbSettings);
            this.panelNames.Dock = DockStyle.Left;
            this.panelNames.Location = new Point(0, 0);
            this.panelNames.Name = "panelNames";
            this.panelNames.Size = new Size(160, 323);
            this.panelNames.TabIndex = 0;
            // 
            // btnChange
            // 
            this.btnChange.FlatStyle = FlatStyle.System;
            this.btnChange.Location = new Point(10, 257);
            this.btnChange.Name = "btnChange";
            this.btnChange.RightToLeft = RightToLeft.No;
            this.btnChange.Size = new Size(142, 24);
            this.btnChange.TabIndex = 5;
            this.btnChange.Text = "Переименовать";
            this.btnChange.Click += this.btnChange_Click;
            // 
            // btnDelete
            // 
            this.btnDelete.FlatStyle = FlatStyle.System;
            this.btnDelete.Location = new Point(10, 287);
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Size = new Size(142, 24);
            this.btnDelete.TabIndex = 4;
            this.btnDelete.Text = "Удалить";
            this.btnDelete.Click += this.btnDelete_Click;
            // 
            // btnAdd
            // 
            this.btnAdd.FlatStyle = FlatStyle.System;
            this.btnAdd.Location = new Point(10, 227);
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new Size(142, 24);
            this.btnAdd.TabIndex = 1;
            this.btnAdd.Text = "Добавить";
            this.btnAdd.Click += this.btnAdd_Click;
            // 
            // lbSettings
            // 
            this.lbSettings.Location = new Point(10, 10);
            this.lbSettings.Name = "lbSettings";
            this.lbSettings.Size = new Size(140, 212);
            this.lbSettings.TabIndex = 0;
            this.lbSettings.DoubleClick += this.lbSettings_DoubleClick;
            this.lbSettings.SelectedIndexChanged += this.lbSettings_SelectedIndexChanged;
            // 
            // panelProperties
            // 
            this.panelProperties.Controls.Add(this.panel2);
            this.panelProperties.Controls.Add(this.panelBottom);
            this.panelProperties.Controls.Add(this.panel3);
            this.panelProperties.Dock = DockStyle.Fill;
            this.panelProperties.Location = new Point(160, 0);
            this.panelProperties.Name = "panelProperties";
            this.panelProperties.Size = new Size(522, 323);
            this.panelProperties.TabIndex = 1;
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.tabControl1);
            this.panel2.Dock = DockStyle.Fill;
            this.panel2.Location = new Point(0, 0);
            this.panel2.Name = "panel2";
            this.panel2.Size = new Size(410, 313);
            this.panel2.TabIndex = 7;
            // 
            // tabControl1
            // 
            this.tabControl1.Controls.Add(this.tabPage1);
            this.tabControl1.Controls.Add(this.tabPage2);
            this.tabControl1.Controls.Add(this.tabPage3);
            this.tabControl1.Dock = DockStyle.Fill;
            this.tabControl1.ItemSize = new Size(102, 20);
            this.tabControl1.Location = new Point(0, 0);
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.Size = new Size(410, 313);
            this.tabControl1.TabIndex = 3;
            // 
            // tabPage1
            // 
            this.tabPage1.Controls.Add(this.buttonDown);
            this.tabPage1.Controls.Add(this.buttonUp);
            this.tabPage1.Controls.Add(this.list);
            this.tabPage1.Location = new Point(4, 24);
            this.tabPage1.Name = "tabPage1";
            this.tabPage1.Size = new Size(402, 285);
            this.tabPage1.TabIndex = 0;
            this.tabPage1.Text = "Видимые колонки";
            // 
            // buttonDown
            // 
            this.buttonDown.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.buttonDown.FlatStyle = FlatStyle.System;
            this.buttonDown.Location = new Point(320, 40);
            this.buttonDown.Name = "buttonDown";
            this.buttonDown.TabIndex = 5;
            this.buttonDown.Text = "Ниже";
            this.buttonDown.Click += this.buttonDown_Click;
            // 
            // buttonUp
            // 
            this.buttonUp.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.buttonUp.FlatStyle = FlatStyle.System;
            this.buttonUp.Location = new Point(320, 12);
            this.buttonUp.Name = "buttonUp";
            this.buttonUp.TabIndex = 4;
            this.buttonUp.Text = "Выше";
            this.buttonUp.Click += this.buttonUp_Click;
            // 
            // list
            // 
            this.list.Anchor = (((AnchorStyles.Top | AnchorStyles.Bottom)
            | AnchorStyles.Left)
            | AnchorStyles.Right);
            this.list.Location = new Point(5, 9);
            this.list.Name = "list";
            this.list.Size = new Size(309, 270);
            this.list.TabIndex = 3;
            this.list.UIStyle = Xceed.SmartUI.UIStyle.UIStyle.Office2007;
            this.list.SelectedItemChanged += this.list_SelectedItemChanged;
            // 
            // tabPage2
            // 
            this.tabPage2.Controls.Add(this.buttonClear);
            this.tabPage2.Controls.Add(this.label8);
            this.tabPage2.Controls.Add(this.panelG3);
            this.tabPage2.Controls.Add(this.panelG2);
            this.tabPage2.Controls.Add(this.panelG1);
            this.tabPage2.Location = new Point(4, 24);
            this.tabPage2.Name = "tabPage2";
            this.tabPage2.Size = new Size(402, 285);
            this.tabPage2.TabIndex = 1;
            this.tabPage2.Text = "Группировка";
            this.tabPage2.Visible = false;
            // 
            // buttonClear
            // 
            this.buttonClear.FlatStyle = FlatStyle.System;
            this.buttonClear.Location = new Point(15, 233);
            this.buttonClear.Name = "buttonClear";
            this.buttonClear.Size = new Size(132, 23);
            this.buttonClear.TabIndex = 27;
            this.buttonClear.Text = "Снять группировку";
            this.buttonClear.Click += this.buttonClear_Click;
            // 
            // label8
            // 
            this.label8.AutoSize = true;
            this.label8.FlatStyle = FlatStyle.System;
            this.label8.Location = new Point(8, 4);
            this.label8.Name = "label8";
            this.label8.Size = new Size(223, 17);
            this.label8.TabIndex = 26;
            this.label8.Text = "Порядок группировки записей в таблице:";
            // 
            // panelG3
            // 
            this.panelG3.Controls.Add(this.radioButtonGD3);
            this.panelG3.Controls.Add(this.radioButtonGA3);
            this.panelG3.Controls.Add(this.comboBoxG3);
            this.panelG3.Controls.Add(this.label1);
            this.panelG3.Location = new Point(8, 160);
            this.panelG3.Name = "panelG3";
            this.panelG3.Size = new Size(388, 64);
            this.panelG3.TabIndex = 5;
            // 
            // radioButtonGD3
            // 
            this.radioButtonGD3.FlatStyle = FlatStyle.System;
            this.radioButtonGD3.Location = new Point(284, 40);
            this.radioButtonGD3.Name = "radioButtonGD3";
            this.radioButtonGD3.Size = new Size(108, 16);
            this.radioButtonGD3.TabIndex = 31;
            this.radioButtonGD3.Text = "По убыванию";
            // 
            // radioButtonGA3
            // 
            this.radioButtonGA3.Checked = true;
            this.radioButtonGA3.FlatStyle = FlatStyle.System;
            this.radioButtonGA3.Location = new Point(284, 20);
            this.radioButtonGA3.Name = "radioButtonGA3";
            this.radioButtonGA3.Size = new Size(108, 16);
            this.radioButtonGA3.TabIndex = 30;
            this.radioButtonGA3.TabStop = true;
            this.radioButtonGA3.Text = "По возрастанию";
            // 
            // comboBoxG3
            // 
            this.comboBoxG3.DropDownStyle = ComboBoxStyle.DropDownList;
            this.comboBoxG3.Location = new Point(6, 20);
            this.comboBoxG3.Name = "comboBoxG3";
            this.comboBoxG3.Size = new Size(270, 21);
            this.comboBoxG3.TabIndex = 27;
            this.comboBoxG3.SelectedIndexChanged += this.comboBoxG3_SelectedIndexChanged;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.FlatStyle = FlatStyle.System;
            this.label1.Location = new Point(6, 4);
            this.label1.Name = "label1";
            this.label1.Size = new Size(111, 17);
            this.label1.TabIndex = 25;
            this.label1.Text = "И затем по колонке:";
            // 
            // panelG2
            // 
            this.panelG2.Controls.Add(this.radioButtonGD2);
            this.panelG2.Controls.Add(this.radioButtonGA2);
            this.panelG2.Controls.Add(this.comboBoxG2);
            this.panelG2.Controls.Add(this.label2);
            this.panelG2.Location = new Point(8, 92);
            this.panelG2.Name = "panelG2";
            this.panelG2.Size = new Size(388, 64);
            this.panelG2.TabIndex = 4;
            // 
            // radioButtonGD2
            // 
            this.radioButtonGD2.FlatStyle = FlatStyle.System;
            this.radioButtonGD2.Location = new Point(284, 40);
            this.radioButtonGD2.Name = "radioButtonGD2";
            this.radioButtonGD2.Size = new Size(108, 16);
            this.radioButtonGD2.TabIndex = 31;
            this.radioButtonGD2.Text = "По убыванию";
            // 
            // radioButtonGA2
            // 
            this.radioButtonGA2.Checked = true;
            this.radioButtonGA2.FlatStyle = FlatStyle.System;
            this.radioButtonGA2.Location = new Point(284, 20);
            this.radioButtonGA2.Name = "radioButtonGA2";
            this.radioButtonGA2.Size = new Size(108, 16);
            this.radioButtonGA2.TabIndex = 30;
            this.radioButtonGA2.TabStop = true;
            this.radioButtonGA2.Text = "По возрастанию";
            // 
            // comboBoxG2
            // 
            this.comboBoxG2.DropDownStyle = ComboBoxStyle.DropDownList;
            this.comboBoxG2.Location = new Point(6, 20);
            this.comboBoxG2.Name = "comboBoxG2";
            this.comboBoxG2.Size = new Size(270, 21);
            this.comboBoxG2.TabIndex = 27;
            this.comboBoxG2.SelectedIndexChanged += new EventHandler(this.comboBoxG2_SelectedIndexChanged);
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.FlatStyle = FlatStyle.System;
            this.label2.Location = new Point(6, 4);
            this.label2.Name = "label2";
            this.label2.TabIndex = 25;
            this.label2.Text = "Затем по колонке:";
            // 
            // panelG1
            // 
            this.panelG1.Controls.Add(this.radioButtonGD1);
            this.panelG1.Controls.Add(this.radioButtonGA1);
            this.panelG1.Controls.Add(this.comboBoxG1);
            this.panelG1.Controls.Add(this.label3);
            this.panelG1.Controls.Add(this.label7);
            this.panelG1.Location = new Point(8, 24);
            this.panelG1.Name = "panelG1";
            this.panelG1.Size = new Size(388, 64);
            this.panelG1.TabIndex = 3;
            // 
            // radioButtonGD1
            // 
            this.radioButtonGD1.FlatStyle = FlatStyle.System;
            this.radioButtonGD1.Location = new Point(284, 40);
            this.radioButtonGD1.Name = "radioButtonGD1";
            this.radioButtonGD1.Size = new Size(108, 16);
            this.radioButtonGD1.TabIndex = 31;
            this.radioButtonGD1.Text = "По убыванию";
            // 
            // radioButtonGA1
            // 
            this.radioButtonGA1.Checked = true;
            this.radioButtonGA1.FlatStyle = FlatStyle.System;
            this.radioButtonGA1.Location = new Point(284, 20);
            this.radioButtonGA1.Name = "radioButtonGA1";
            this.radioButtonGA1.Size = new Size(108, 16);
            this.radioButtonGA1.TabIndex = 30;
            this.radioButtonGA1.TabStop = true;
            this.radioButtonGA1.Text = "По возрастанию";
            // 
            // comboBoxG1
            // 
            this.comboBoxG1.DropDownStyle = ComboBoxStyle.DropDownList;
            this.comboBoxG1.Location = new Point(6, 20);
            this.comboBoxG1.Name = "comboBoxG1";
            this.comboBoxG1.Size = new Size(270, 21);
            this.comboBoxG1.TabIndex = 27;
            this.comboBoxG1.SelectedIndexChanged += new EventHandler(this.comboBoxG1_SelectedIndexChanged);
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.FlatStyle = FlatStyle.System;
            this.label3.Location = new Point(6, 4);
            this.label3.Name = "label3";
            this.label3.Size = new Size(113, 17);
            this.label3.TabIndex = 25;
            this.label3.Text = "Сначала по колонке:";
            // 
            // label7
            // 
            this.label7.AutoSize = true;
            this.label7.FlatStyle = FlatStyle.System;
            this.label7.Location = new Point(284, 4);
            this.label7.Name = "label7";
            this.label7.Size = new Size(84, 17);
            this.label7.TabIndex = 25;
            this.label7.Text = "С сортировкой:";
            // 
            // tabPage3
            // 
            this.tabPage3.Controls.Add(this.label9);
            this.tabPage3.Controls.Add(this.panelS3);
            this.tabPage3.Controls.Add(this.panelS2);
            this.tabPage3.Controls.Add(this.panelS1);
            this.tabPage3.Location = new Point(4, 24);
            this.tabPage3.Name = "tabPage3";
            this.tabPage3.Size = new Size(402, 285);
            this.tabPage3.TabIndex = 2;
            this.tabPage3.Text = "Сортировка";
            this.tabPage3.Visible = false;
            // 
            // label9
            // 
            this.label9.AutoSize = true;
            this.label9.FlatStyle = FlatStyle.System;
            this.label9.Location = new Point(8, 4);
            this.label9.Name = "label9";
            this.label9.Size = new Size(216, 17);
            this.label9.TabIndex = 27;
            this.label9.Text = "Порядок сортировки записей в таблице:";
            // 
            // panelS3
            // 
            this.panelS3.Controls.Add(this.radioButtonD3);
            this.panelS3.Controls.Add(this.radioButtonA3);
            this.panelS3.Controls.Add(this.comboBoxS3);
            this.panelS3.Controls.Add(this.label6);
            this.panelS3.Location = new Point(8, 160);
            this.panelS3.Name = "panelS3";
            this.panelS3.Size = new Size(388, 64);
            this.panelS3.TabIndex = 2;
            // 
            // radioButtonD3
            // 
            this.radioButtonD3.FlatStyle = FlatStyle.System;
            this.radioButtonD3.Location = new Point(284, 40);
            this.radioButtonD3.Name = "radioButtonD3";
            this.radioButtonD3.Size = new Size(108, 16);
            this.radioButtonD3.TabIndex = 29;
            this.radioButtonD3.Text = "По убыванию";
            // 
            // radioButtonA3
            // 
            this.radioButtonA3.Checked = true;
            this.radioButtonA3.FlatStyle = FlatStyle.System;
            this.radioButtonA3.Location = new Point(284, 20);
            this.radioButtonA3.Name = "radioButtonA3";
            this.radioButtonA3.Size = new Size(108, 16);
            this.radioButtonA3.TabIndex = 28;
            this.radioButtonA3.TabStop = true;
            this.radioButtonA3.Text = "По возрастанию";
            // 
            // comboBoxS3
            // 
            this.comboBoxS3.DropDownStyle = ComboBoxStyle.DropDownList;
            this.comboBoxS3.Location = new Point(6, 20);
            this.comboBoxS3.Name = "comboBoxS3";
            this.comboBoxS3.Size = new Size(270, 21);
            this.comboBoxS3.TabIndex = 27;
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.FlatStyle = FlatStyle.System;
            this.label6.Location = new Point(6, 6);
            this.label6.Name = "label6";
            this.label6.Size = new Size(51, 17);
            this.label6.TabIndex = 25;
            this.label6.Text = "Затем по";
            // 
            // panelS2
            // 
            this.panelS2.Controls.Add(this.radioButtonD2);
            this.panelS2.Controls.Add(this.radioButtonA2);
            this.panelS2.Controls.Add(this.comboBoxS2);
            this.panelS2.Controls.Add(this.label5);
            this.panelS2.Location = new Point(8, 92);
            this.panelS2.Name = "panelS2";
            this.panelS2.Size = new Size(388, 64);
            this.panelS2.TabIndex = 1;
            // 
            // radioButtonD2
            // 
            this.radioButtonD2.FlatStyle = FlatStyle.System;
            this.radioButtonD2.Location = new Point(284, 40);
            this.radioButtonD2.Name = "radioButtonD2";
            this.radioButtonD2.Size = new Size(108, 16);
            this.radioButtonD2.TabIndex = 29;
            this.radioButtonD2.Text = "По убыванию";
            // 
            // radioButtonA2
            // 
            this.radioButtonA2.Checked = true;
            this.radioButtonA2.FlatStyle = FlatStyle.System;
            this.radioButtonA2.Location = new Point(284, 20);
            this.radioButtonA2.Name = "radioButtonA2";
            this.radioButtonA2.Size = new Size(108, 16);
            this.radioButtonA2.TabIndex = 28;
            this.radioButtonA2.TabStop = true;
            this.radioButtonA2.Text = "По возрастанию";
            // 
            // comboBoxS2
            // 
            this.comboBoxS2.DropDownStyle = ComboBoxStyle.DropDownList;
            this.comboBoxS2.Location = new Point(6, 20);
            this.comboBoxS2.Name = "comboBoxS2";
            this.comboBoxS2.Size = new Size(270, 21);
            this.comboBoxS2.TabIndex = 27;
            this.comboBoxS2.SelectedIndexChanged += new EventHandler(this.comboBoxS2_SelectedIndexChanged);
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.FlatStyle = FlatStyle.System;
            this.label5.Location = new Point(6, 6);
            this.label5.Name = "label5";
            this.label5.Size = new Size(51, 17);
            this.label5.TabIndex = 25;
            this.label5.Text = "Затем по";
            // 
            // panelS1
            // 
            this.panelS1.Controls.Add(this.radioButtonD1);
            this.panelS1.Controls.Add(this.radioButtonA1);
            this.panelS1.Controls.Add(this.comboBoxS1);
            this.panelS1.Controls.Add(this.label4);
            this.panelS1.Location = new Point(8, 24);
            this.panelS1.Name = "panelS1";
            this.panelS1.Size = new Size(388, 64);
            this.panelS1.TabIndex = 0;
            // 
            // radioButtonD1
            // 
            this.radioButtonD1.FlatStyle = FlatStyle.System;
            this.radioButtonD1.Location = new Point(284, 40);
            this.radioButtonD1.Name = "radioButtonD1";
            this.radioButtonD1.Size = new Size(108, 16);
            this.radioButtonD1.TabIndex = 29;
            this.radioButtonD1.Text = "По убыванию";
            // 
            // radioButtonA1
            // 
            this.radioButtonA1.Checked = true;
            this.radioButtonA1.FlatStyle = FlatStyle.System;
            this.radioButtonA1.Location = new Point(284, 20);
            this.radioButtonA1.Name = "radioButtonA1";
            this.radioButtonA1.Size = new Size(108, 16);
            this.radioButtonA1.TabIndex = 28;
            this.radioButtonA1.TabStop = true;
            this.radioButtonA1.Text = "По возрастанию";
            // 
            // comboBoxS1
            // 
            this.comboBoxS1.DropDownStyle = ComboBoxStyle.DropDownList;
            this.comboBoxS1.Location = new Point(6, 20);
            this.comboBoxS1.Name = "comboBoxS1";
            this.comboBoxS1.Size = new Size(270, 21);
            this.comboBoxS1.TabIndex = 27;
            this.comboBoxS1.SelectedIndexChanged += new EventHandler(this.comboBoxS1_SelectedIndexChanged);
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.FlatStyle = FlatStyle.System;
            this.label4.Location = new Point(6, 4);
            this.label4.Name = "label4";
            this.label4.Size = new Size(64, 17);
            this.label4.TabIndex = 25;
            this.label4.Text = "Сначала по";
            // 
            // panelBottom
            // 
            this.panelBottom.Controls.Add(this.btnOK);
            this.panelBottom.Controls.Add(this.btnDefault);
            this.panelBottom.Dock = DockStyle.Right;
            this.panelBottom.DockPadding.All = 4;
            this.panelBottom.Location = new Point(410, 0);
            this.panelBottom.Name = "panelBottom";
            this.panelBottom.Size = new Size(112, 313);
            this.panelBottom.TabIndex = 5;
            // 
            // btnOK
            // 
            this.btnOK.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.btnOK.DialogResult = DialogResult.OK;
            this.btnOK.FlatStyle = FlatStyle.System;
            this.btnOK.Location = new Point(10, 282);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new Size(92, 30);
            this.btnOK.TabIndex = 1;
            this.btnOK.Text = "Закрыть";
            // 
            // btnDefault
            // 
            this.btnDefault.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.btnDefault.FlatStyle = FlatStyle.System;
            this.btnDefault.Location = new Point(10, 24);
            this.btnDefault.Name = "btnDefault";
            this.btnDefault.Size = new Size(92, 72);
            this.btnDefault.TabIndex = 0;
            this.btnDefault.Text = "Вернуться к настройкам по умолчанию";
            this.btnDefault.Click += new EventHandler(this.btnDefault_Click);
            // 
            // panel3
            // 
            this.panel3.Dock = DockStyle.Bottom;
            this.panel3.Location = new Point(0, 313);
            this.panel3.Name = "panel3";
            this.panel3.Size = new Size(522, 10);
            this.panel3.TabIndex = 8;
            // 
            // FormEditGridInfo
            // 
            this.AcceptButton = this.btnOK;
            this.AutoScaleBaseSize = new Size(5, 14);
            this.ClientSize = new Size(682, 323);
            this.Controls.Add(this.panelProperties);
            this.Controls.Add(this.panelNames);
            this.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point,
            ((Byte)(204)));
            this.FormBorderStyle = FormBorderStyle.FixedToolWindow;
            this.Name = "FormEditGridInfo";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Closing += new CancelEventHandler(this.FormEditGridInfo_Closing);
            this.Load += new EventHandler(this.FormEditGridInfo_Load);
            this.panelNames.ResumeLayout(false);
            this.panelProperties.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this.tabControl1.ResumeLayout(false);
            this.tabPage1.ResumeLayout(false);
            ((ISupportInitialize)(this.list)).EndInit();
            this.tabPage2.ResumeLayout(false);
            this.panelG3.ResumeLayout(false);
            this.panelG2.ResumeLayout(false);
            this.panelG1.ResumeLayout(false);
            this.tabPage3.ResumeLayout(false);
            this.panelS3.ResumeLayout(false);
            this.panelS2.ResumeLayout(false);
            this.panelS1.ResumeLayout(false);
            this.panelBottom.ResumeLayout(false);
            this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Настройки грида. С этими настройками происходит работа на форме.
		/// </summary>
		public GridSettings CurrentSetting { get { return mSetting; } }

		/// <summary>
		/// Конструктор.
		/// </summary>
		public FormEditGridInfo( GridSettings settings )
			: this()
		{
			// Grid, user and default setting are read before mSetting may be set to null below,
			// because the list and the reset button still need them.
			mSetting = settings;
			mDefSetting = settings.DefaultSettings;
			mGrid = settings.Grid;
			mUser = settings.User;

			// A default setting is not edited here; null makes DisplayAllSettings and DataLoad
			// pick the first user setting instead, and the title shows no name.
			if (mSetting.IsDefault) mSetting = null;

			Text = "Редактирование настроек таблиц" + (mSetting == null ? string.Empty : " – " + mSetting.Name);
		}

		/// <summary>
		/// Отобразить список настроек пользователя.
		/// </summary>
		private void DisplayAllSettings()
		{
			lbSettings.Items.Clear();
			// Each stored setting gets the default bound and is updated before the IsDefault
			// check; clones are listed, so edits on the form change the clones until
			// SaveSettingsToStorage writes them back.
			foreach (GridSettings setting in UserSettings.Instance.GetUserGridSettings( mGrid, mUser, false ))
			{
				setting.DefaultSettings = mDefSetting;
				setting.Update();

				if (!setting.IsDefault)
				{
					lbSettings.Items.Add( setting.Clone() );
				}
			}
			// Setting the selection raises lbSettings_SelectedIndexChanged, which saves and loads
			// the chosen setting.
			if (mSetting == null && lbSettings.Items.Count > 0)
			{
				lbSettings.SelectedIndex = 0;
			}
			else
			{
                // Matches by Name because the list holds clones, not the object passed to the
                // constructor.
                foreach (GridSettings setting in lbSettings.Items)
                {
                    if (mSetting != null && setting.Name == mSetting.Name)
                    {
                        lbSettings.SelectedItem = setting;
                        break;
                    }
                }
			}
		}

		/// <summary>
		/// Загрузка данных о столбцах.
		/// </summary>
		public void DataLoad()
		{
			// When nothing is chosen yet, the first list entry becomes the edited setting; with an
			// empty list mSetting stays null and FormLoad does nothing.
			if (mSetting == null)
			{
				if (lbSettings.Items.Count > 0)
				{
					mSetting = lbSettings.Items[0] as GridSettings;
					lbSettings.SelectedItem = lbSettings.Items[0];
				}
			}

			// Stops list_SelectedItemChanged from running Enable while the columns are refilled.
			isFormLoad = true;

			// Clearing the first grouping and sort boxes before Enable makes it clear the
			// dependent boxes and disable their panels, so no choice of the previous setting
			// survives.
			comboBoxG1.Text = ""; comboBoxS1.Text = "";
			Enable();
			FormLoad();
			EnableBySelection();

			isFormLoad = false;
		}

		/// <summary>
		/// Returns the position of the column in the combo items, skipping the leading empty entry;
		/// for items "", A, B, C and column B it skips "", counts A as 1 and returns 2. Items are
		/// compared by ToString against Title, and -1 comes back when nothing matches, which leaves
		/// the box with no selection.
		/// </summary>
		private int FindIndex( ColumnSettings column, ComboBox.ObjectCollection items )
		{
			IEnumerator enumerator = items.GetEnumerator();
			enumerator.MoveNext();

			int index = 0;
            while (enumerator.MoveNext())
            {
                index++;
                if (enumerator.Current.ToString() == column.Title)
                {
                    return index;
                }
            }

			return -1;
		}

		/// <summary>
		/// Each checked item carries its ColumnSettings in Tag, which DataSave reads back together
		/// with the item's position and check state.
		/// </summary>
		private void LoadDataList()
		{
			list.Items.Clear();
			ArrayList lcoll = new ArrayList();
			CheckedListBoxItem item;
			foreach (ColumnSettings column in mSetting.Columns)
			{
				item = new CheckedListBoxItem( column.Title );
				item.Checked = column.Visible;
				item.Tag = column;
				lcoll.Add( item );
			}
			list.Items.AddRange( lcoll.ToArray() );
		}

		private void FormLoad()
		{
			if (mSetting == null) return;
			mColumnsP.Clear();
			// The empty string is the "no column" choice; DataSave skips it because it is not a
			// ColumnSettings.
			mColumnsP.Add( "" );
			mColumnsP.AddRange( mSetting.Columns );

			LoadDataList();

			// Grouping must load before sorting: LoadDataSort removes the grouped columns from the
			// sort choices.
			LoadDataGrouping();
			LoadDataSort();
		}

		private void LoadDataGrouping()
		{
			comboBoxG1.Items.Clear();
			comboBoxG1.Items.AddRange( mColumnsP.ToArray() );
			if (mSetting.GetGroupedColumns().Count > 0)
			{
				// Selecting in comboBoxG1 raises its change handler, which fills comboBoxG2 and
				// comboBoxS1 with the remaining columns; the second and third grouping boxes are
				// only searched after that has happened.
				ColumnSettings column = mSetting.GetGroupedColumns()[0] as ColumnSettings;
				//Вычисление индекса elemind. Нумерация с 1.
				int elemind = FindIndex( column, comboBoxG1.Items );
				comboBoxG1.SelectedIndex = elemind;
				switch (column.SortDirection)
				{
					case SortDirection.Ascending:
						radioButtonGA1.Checked = true;
                        break;
					case SortDirection.Descending:
						radioButtonGD1.Checked = true;
                        break;
				}

			}
			if (mSetting.GetGroupedColumns().Count > 1)
			{
				ColumnSettings column = mSetting.GetGroupedColumns()[1] as ColumnSettings;
				//Вычисление индекса elemind. Нумерация с 1.
				int elemind = FindIndex( column, comboBoxG2.Items );
				comboBoxG2.SelectedIndex = elemind ;
				switch (column.SortDirection)
				{
					case SortDirection.Ascending:
						radioButtonGA2.Checked = true;
                        break;
					case SortDirection.Descending:
						radioButtonGD2.Checked = true;
                        break;
				}

			}
			if (mSetting.GetGroupedColumns().Count > 2)
			{
				ColumnSettings column = mSetting.GetGroupedColumns()[2] as ColumnSettings;
				//Вычисление индекса elemind. Нумерация с 1.
				int elemind = FindIndex( column, comboBoxG3.Items );
				comboBoxG3.SelectedIndex = elemind;
				switch (column.SortDirection)
				{
					case SortDirection.Ascending:
						radioButtonGA3.Checked = true;
                        break;
					case SortDirection.Descending:
						radioButtonGD3.Checked = true;
                        break;
				}
			}
		}

		private void LoadDataSort()
		{
			comboBoxS1.Items.Clear();
			// Sort choices are all columns except the grouped ones, so a column cannot be both
			// grouped and sorted here; comboBoxS1 is rebuilt even though the grouping handlers
			// filled it already.
			ArrayList sortColumns = new ArrayList( mColumnsP );
			foreach (ColumnSettings grouped in mSetting.GetGroupedColumns())
				sortColumns.Remove( grouped );
			comboBoxS1.Items.AddRange( sortColumns.ToArray() );

			// Only sorted columns that are not grouped are shown; grouped columns carry their
			// direction on the grouping tab.
			if (CurrentSetting.GetSortedNoGroupedColumns().Count > 0)
			{
				ColumnSettings column = CurrentSetting.GetSortedNoGroupedColumns()[0] as ColumnSettings;
				//Вычисление индекса elemind. Нумерация с 1.
				int elemind = FindIndex( column, comboBoxS1.Items );
				comboBoxS1.SelectedIndex = elemind;
				switch (column.SortDirection)
				{
					case SortDirection.Ascending:
						radioButtonA1.Checked = true;
                        break;
					case SortDirection.Descending:
						radioButtonD1.Checked = true;
                        break;
				}
			}
			if (CurrentSetting.GetSortedNoGroupedColumns().Count > 1)
			{
				ColumnSettings column = CurrentSetting.GetSortedNoGroupedColumns()[1] as ColumnSettings;
				//Вычисление индекса elemind. Нумерация с 1.
				int elemind = FindIndex( column, comboBoxS2.Items );
				comboBoxS2.SelectedIndex = elemind;
				switch (column.SortDirection)
				{
					case SortDirection.Ascending:
						radioButtonA2.Checked = true;
                        break;
					case SortDirection.Descending:
						radioButtonD2.Checked = true;
                        break;
				}

			}
			if (CurrentSetting.GetSortedNoGroupedColumns().Count > 2)
			{
				ColumnSettings column = CurrentSetting.GetSortedNoGroupedColumns()[2] as ColumnSettings;
				//Вычисление индекса elemind. Нумерация с 1.
				int elemind = FindIndex( column, comboBoxS3.Items );
				comboBoxS3.SelectedIndex = elemind;
				switch (column.SortDirection)
				{
					case SortDirection.Ascending:
						radioButtonA3.Checked = true;
                        break;
					case SortDirection.Descending:
						radioButtonD3.Checked = true;
                        break;
				}
			}
		}

		/// <summary>
		/// Установка доступности элементов в зависимости от выбранной настройки.
		/// </summary>
		private void EnableBySelection()
		{
			// Tabs and the delete, reset and rename buttons need both an edited setting and a
			// selected list entry.
			bool okSelect = CurrentSetting != null && lbSettings.SelectedItem != null;
			EnableTabs( okSelect );
			EnableButtons( okSelect );
		}

		private void EnableTabs( bool okSelect )
		{
			tabControl1.Enabled = okSelect;
		}

		private void EnableButtons( bool okSelect )
		{
			btnDelete.Enabled = okSelect;
			btnDefault.Enabled = okSelect;
			btnChange.Enabled = okSelect;
		}

		/// <summary>
		/// Установка доступности используемых элементов.
		/// </summary>
		private void Enable()
		{
			if (list.SelectedItem != null)
			{
				// Up is unavailable on the first item and Down on the last, so moving never leaves
				// the list range.
				buttonUp.Enabled = list.SelectedItem.Index > 0;
				buttonDown.Enabled = list.SelectedItem.Index < list.Items.Count - 1;

				list.SelectedItem.EnsureVisible();
			}
			else
			{
				buttonUp.Enabled = false;
				buttonDown.Enabled = false;
			}

			// A cleared level clears every level below it, so grouping or sorting never has a gap
			// such as level 3 set without level 2.
			if (comboBoxG1.Text == "") { comboBoxG2.Text = ""; comboBoxG3.Text = ""; }
			if (comboBoxG2.Text == "") { comboBoxG3.Text = ""; }
			if (comboBoxS1.Text == "") { comboBoxS2.Text = ""; comboBoxS3.Text = ""; }
			if (comboBoxS2.Text == "") { comboBoxS3.Text = ""; }

			// A lower level is editable only while the level above has a column.
			panelG2.Enabled = comboBoxG1.Text != "";
			panelG3.Enabled = comboBoxG2.Text != "";
			panelS2.Enabled = comboBoxS1.Text != "";
			panelS3.Enabled = comboBoxS2.Text != "";
		}

		/// <summary>
		/// Перенос информации о столбцах с формы в настройки.
		/// </summary>
		public bool DataSave()
		{
			// Resets grouping and sort on every column first, so only the choices now on the form
			// survive; VisibleIndex takes the item's current position after any Up/Down moves.
			foreach (CheckedListBoxItem item in list.Items)
			{
				(item.Tag as ColumnSettings).Visible = item.Checked;
				(item.Tag as ColumnSettings).VisibleIndex = item.Index;
				(item.Tag as ColumnSettings).GroupIndex = -1;
				(item.Tag as ColumnSettings).SortIndex = -1;
				(item.Tag as ColumnSettings).SortDirection = SortDirection.None;
			}
			// Enabled is false when the combo's panel is disabled, so a hidden lower level is
			// ignored; an empty selection is a string and is skipped as well.
			if (comboBoxG1.Enabled && comboBoxG1.SelectedItem is ColumnSettings)
			{
				(comboBoxG1.SelectedItem as ColumnSettings).GroupIndex = 0;
				(comboBoxG1.SelectedItem as ColumnSettings).SortIndex = 0;
				if (radioButtonGA1.Checked)
					(comboBoxG1.SelectedItem as ColumnSettings).SortDirection = SortDirection.Ascending;
				if (radioButtonGD1.Checked)
					(comboBoxG1.SelectedItem as ColumnSettings).SortDirection = SortDirection.Descending;
			}
			if (comboBoxG2.Enabled && comboBoxG2.SelectedItem is ColumnSettings)
			{
				(comboBoxG2.SelectedItem as ColumnSettings).GroupIndex = 1;
				(comboBoxG2.SelectedItem as ColumnSettings).SortIndex = 1;
				if (radioButtonGA2.Checked)
					(comboBoxG2.SelectedItem as ColumnSettings).SortDirection = SortDirection.Ascending;
				if (radioButtonGD2.Checked)
					(comboBoxG2.SelectedItem as ColumnSettings).SortDirection = SortDirection.Descending;
			}
			if (comboBoxG3.Enabled && comboBoxG3.SelectedItem is ColumnSettings)
			{
				(comboBoxG3.SelectedItem as ColumnSettings).GroupIndex = 2;
				(comboBoxG3.SelectedItem as ColumnSettings).SortIndex = 2;
				if (radioButtonGA3.Checked)
					(comboBoxG3.SelectedItem as ColumnSettings).SortDirection = SortDirection.Ascending;
				if (radioButtonGD3.Checked)
					(comboBoxG3.SelectedItem as ColumnSettings).SortDirection = SortDirection.Descending;
			}
			if (comboBoxS1.Enabled && comboBoxS1.SelectedItem is ColumnSettings)
			{
				(comboBoxS1.SelectedItem as ColumnSettings).SortIndex = CurrentSetting.GetGroupedColumns().Count;
				if (radioButtonA1.Checked)
					(comboBoxS1.SelectedItem as ColumnSettings).SortDirection = SortDirection.Ascending;
				if (radioButtonD1.Checked)
					(comboBoxS1.SelectedItem as ColumnSettings).SortDirection = SortDirection.Descending;
			}
			if (comboBoxS2.Enabled && comboBoxS2.SelectedItem is ColumnSettings)
			{
				(comboBoxS2.SelectedItem as ColumnSettings).SortIndex = CurrentSetting.GetGroupedColumns().Count + 1;
				if (radioButtonA2.Checked)
					(comboBoxS2.SelectedItem as ColumnSettings).SortDirection = SortDirection.Ascending;
				if (radioButtonD2.Checked)
					(comboBoxS2.SelectedItem as ColumnSettings).SortDirection = SortDirection.Descending;
			}
			if (comboBoxS3.Enabled && comboBoxS3.SelectedItem is ColumnSettings)
			{
				(comboBoxS3.SelectedItem as ColumnSettings).SortIndex = CurrentSetting.GetGroupedColumns().Count + 2;
				if (radioButtonA3.Checked)
					(comboBoxS3.SelectedItem as ColumnSettings).SortDirection = SortDirection.Ascending;
				if (radioButtonD3.Checked)
					(comboBoxS3.SelectedItem as ColumnSettings).SortDirection = SortDirection.Descending;
			}
			// Always reports success; callers ignore the result.
			return true;
		}

		private void btnDefault_Click( object sender, EventArgs e )
		{
			// The default setting is bound again before the reset so SetDefault has something to
			// copy from; DataLoad then shows the reset columns.
			mSetting.DefaultSettings = mDefSetting;
            mSetting.SetDefault();
			Enable();
			DataLoad();
		}

		private void list_SelectedItemChanged( object sender, EventArgs e )
		{
			// Suppressed during DataLoad, which calls Enable itself.
			if (!isFormLoad) Enable();
		}

		private void buttonUp_Click( object sender, EventArgs e )
		{
			if (list.SelectedItem != null)
			{
				// Changing Index moves the item within the list; Enable then updates the Up/Down
				// states for its new position.
				list.SelectedItem.Index = list.SelectedItem.Index - 1;
				Enable();
			}
		}

		private void buttonDown_Click( object sender, EventArgs e )
		{
			if (list.SelectedItem != null)
			{
				list.SelectedItem.Index = list.SelectedItem.Index + 1;
				Enable();
			}
		}

		private void comboBoxG1_SelectedIndexChanged( object sender, EventArgs e )
		{
			Enable();
			if (panelG2.Enabled)
			{
				// The second grouping box and the first sort box get every column except the one
				// chosen for the first group.
				EditComboBox( comboBoxG1, comboBoxG2 );
				EditComboBox( comboBoxG1, comboBoxS1 );
			}
		}

		private void comboBoxG2_SelectedIndexChanged( object sender, EventArgs e )
		{
			Enable();
			if (panelG3.Enabled)
			{
				EditComboBox( comboBoxG2, comboBoxG3 );
				EditComboBox( comboBoxG2, comboBoxS1 );
			}
		}

		private void comboBoxG3_SelectedIndexChanged( object sender, EventArgs e )
		{
			// The third grouping box has no level below it, so only the sort choices are narrowed.
			EditComboBox( comboBoxG3, comboBoxS1 );
		}

		private void comboBoxS1_SelectedIndexChanged( object sender, EventArgs e )
		{
			Enable();
			if (panelS2.Enabled)
			{
				EditComboBox( comboBoxS1, comboBoxS2 );
			}
		}

		private void comboBoxS2_SelectedIndexChanged( object sender, EventArgs e )
		{
			Enable();
			if (panelS3.Enabled)
			{
				EditComboBox( comboBoxS2, comboBoxS3 );
			}
		}

		/// <summary>
		/// Управление элементами выбора колонок сортриовки и группировки.
		/// </summary>
		private void EditComboBox( ComboBox comboBox1, ComboBox comboBox2 )
		{
			// Source items minus the source's selection; when the selection is the empty entry
			// nothing is removed.
			ArrayList arr = new ArrayList( comboBox1.Items );
			if (!(comboBox1.SelectedItem is string))
				arr.Remove( comboBox1.SelectedItem );

			object s = "";
			s = comboBox2.SelectedItem;
			comboBox2.Items.Clear();
			comboBox2.Items.AddRange( arr.ToArray() );
			// Keeps the target's previous choice if it is still offered; for source items "", A,
			// B, C with B chosen, a target that held B falls back to the empty entry and offers
			// "", A, C. Setting SelectedItem can raise the target's own change handler, which
			// carries the narrowing on to the next level.
			if (arr.IndexOf( s ) != -1)
			{
				comboBox2.SelectedItem = s;
			}
			else
			{	//Ноль в элементе comboBox. Если значение в comboBox такое же, как в колонке, 
				//удаляем это значение из comboBox, а в него ноль.
				comboBox2.SelectedItem = "";
			}
		}

		private void buttonClear_Click( object sender, EventArgs e )
		{
			// Enable clears the second and third grouping levels whenever the first is empty.
			comboBoxG1.Text = "";
		}

    #region События формы

        private void btnAdd_Click(object sender, EventArgs e)
        {
            // The current count is checked before the name dialog opens.
            if (lbSettings.Items.Count == OPTIONSCOUNT)
            {
                Alert.Warning(this, "Количество пользовательских настроек не может быть больше " + OPTIONSCOUNT);
                return;
            }

            // The dialog receives every stored setting name for this grid and user.
            FormChangeName gTName = new FormChangeName(string.Empty, UserSettings.Instance.GetUserGridSettingsNames(mGrid, mUser));

            if (gTName.ShowDialog(this) == DialogResult.OK)
            {
                // Saves edits of the setting being left before the new one is added.
                SaveSettingsToList();

                EnableBySelection();

                // создаем новую настройку
                GridSettings setting = new GridSettings(mGrid, mUser, gTName.SettingsName, false);
                // A new setting starts from the grid's defaults.
                setting.DefaultSettings = mDefSetting;
                setting.Update();

                lbSettings.Items.Add(setting);
                // Writes the list, now including the new entry, to storage before selecting it, so
                // the selection handler's reload finds it.
                SaveSettingsToList();

                lbSettings.SelectedItem = setting;

                DataLoad();

                EnableBySelection();
            }
        }

        private void btnChange_Click(object sender, EventArgs e)
        {
            IList names = UserSettings.Instance.GetUserGridSettingsNames(mGrid, mUser);
            // The current name is removed from the list passed to the dialog, so keeping the same
            // name is allowed.
            names.Remove(mSetting.Name);

            FormChangeName gTName = new FormChangeName(mSetting.Name, names);

            if (gTName.ShowDialog(this) == DialogResult.OK)
            {
                mSetting.Rename(gTName.SettingsName);
                SaveSettingsToList();

                // The list entry is reinserted so the new name is displayed.
                GridRenamedItemInLB();
            }
        }

        private void btnDelete_Click(object sender, EventArgs e)
        {
            if (lbSettings.SelectedItem != null && Alert.YesNo(this, "Вы действительно хотите удалить эти настройки?"))
            {
                // Removing the entry changes the selection, which raises the selection handler and
                // saves the form into the setting being left.
                lbSettings.Items.Remove(lbSettings.SelectedItem);

                // Storage is rewritten without the deleted entry, then the list is reloaded from
                // storage.
                SaveSettingsToList();
                DisplayAllSettings();
                if (lbSettings.Items.Count > 0)
                {
                    lbSettings.SelectedIndex = 0;
                }
                else
                {
                    // With no settings left the form is emptied and mSetting becomes null, which
                    // disables the tabs and buttons.
                    ClearChanges();
                    mSetting = null;
                }

				Text = "Редактирование настроек таблиц" + (mSetting == null ? string.Empty : " – " + mSetting.Name);
            }
        }

        private void lbSettings_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Skipped while GridRenamedItemInLB reinserts the renamed entry.
            if (!isLBSelect)
            {
                // The form is saved into the setting being left, then all settings are written to
                // storage, before anything new is loaded.
                SaveSettingsToList();
                GridSettings setting = null;

                if (lbSettings.SelectedItem != null)
                {
                    setting = (lbSettings.SelectedItem as GridSettings);
                    DataLoad();
                }

                if (mSetting != null)
                {
                    // The entry that was left is replaced with a fresh clone from storage, so the
                    // list holds a separate copy from the object the form edited.
                    int index = lbSettings.Items.IndexOf(mSetting);
                    if (index > -1 && lbSettings.SelectedIndex != index)
                    {
                        lbSettings.Items[index] = UserSettings.Instance.GetGridSettings(mGrid, mUser, mSetting.Name).Clone();
                    }
                }

                if (setting != null)
                {
                    // Only now does the form switch to the newly selected setting and reload its
                    // columns.
                    mSetting = setting;
                    DataLoad();
                }

                EnableBySelection();
            }

            // Clears the column selection so Up and Down start disabled for the newly shown
            // setting.
            list.SelectedItem = null;

			Text = "Редактирование настроек таблиц" + (mSetting == null ? string.Empty : " – " + mSetting.Name);
        }

        private void lbSettings_DoubleClick(object sender, EventArgs e)
        {
            if (lbSettings.SelectedItem != null)
            {
                // The double-clicked entry becomes the edited setting before the rename dialog
                // opens.
                mSetting = (lbSettings.SelectedItem as GridSettings);
                btnChange_Click(null, null);
            }
        }

        private void FormEditGridInfo_Load(object sender, EventArgs e)
        {
            // The list must be filled before DataLoad, which takes its first entry when no setting
            // is chosen.
            DisplayAllSettings();
            DataLoad();
        }

        private void FormEditGridInfo_Closing(object sender, CancelEventArgs e)
        {
            // Closing keeps the current edits; there is no cancel path.
            SaveSettingsToList();
        }

        private void ClearChanges()
        {
            list.Items.Clear();
            comboBoxG1.Text = "";
            comboBoxS1.Text = "";
        }

		private void GridRenamedItemInLB()
		{
			lbSettings.BeginUpdate();

			// Both flags keep the remove and insert below from raising a save and reload of the
			// selection.
			isFormLoad = true;
			isLBSelect = true;

			int prevItemIndex = lbSettings.SelectedIndex;
			// The renamed object goes back at its old position; removing and inserting is what
			// makes the list show its new name.
			lbSettings.Items.Remove(lbSettings.SelectedItem);
			lbSettings.Items.Insert(prevItemIndex, mSetting);
			lbSettings.SelectedItem = mSetting;

			isLBSelect = false;
			isFormLoad = false;

			lbSettings.EndUpdate();
		}

        /// <summary>
        /// Функция сохранения изменений пользователя.
        /// </summary>
        private void SaveSettingsToList()
        {
            // The form must be written into the setting before storage is rewritten from the list.
            SaveFormData();
            SaveSettingsToStorage();
        }

        private void SaveFormData()
        {
            DataSave();
        }

        /// <summary>
        /// Перезапись всех настроек пользователя для грида настройками из списка.
        /// </summary>
        private void SaveSettingsToStorage()
        {
            // Deletes every stored setting of this grid and user and saves, then adds the listed
            // ones and saves again, so storage holds only what the list holds, in list order.
            foreach (GridSettings setting in UserSettings.Instance.GetUserGridSettings(mGrid, mUser, true))
            {
                UserSettings.Instance.DeleteGridSettings(setting.Key);
            }
            UserSettings.Instance.Save();

            foreach (GridSettings setting in lbSettings.Items)
            {
                UserSettings.Instance.SafeAddGridSettings(setting);
            }
            UserSettings.Instance.Save();
        }

        #endregion

        /// <summary>
        /// Список всех активных столбцов для комбобоксов группировки и сортировки.
        /// </summary>
        private ArrayList mColumnsP = new ArrayList();

        /// <summary>
        /// Настройка колонок/ Пользовательская настройка.
        /// </summary>
        private GridSettings mSetting;

        /// <summary>
        /// Настройка по умолчанию.
        /// </summary>
        private GridSettings mDefSetting;

        /// <summary>
        /// Имя грида, к которому применяются настройки.
        /// </summary>
        string mGrid;

        /// <summary>
        /// Имя пользователя, который модифицирует настройки грида.
        /// </summary>
        string mUser;

        /// <summary>
        /// Флаг инициализации настроек.
        /// </summary>
        bool isFormLoad = false;

        /// <summary>
        /// Флаг выбора элемента из списка пользоваеля.
        /// </summary>
        bool isLBSelect = false;
	}
}
