/*
 * A WinForms control for viewing and editing a postal register. It shows the register number,
 * creation date, sender, printed and sent status with dates, title and sender details, and a grid
 * of the register's items. DataLoad wraps the given IPostRegister in a Mock.PostRegister working
 * copy and fills the controls from it. Every edit handler then calls OnSomethingChanged, which
 * writes the form back into that copy. Only DateSave pushes the copy into the original object
 * through SaveTo. Printing uses the IFormsManager given to FillVariants. ReportLib setup runs on
 * Load while the static IsReportLibInit flag is set.
 */
using System;
using System.IO;
using System.Collections;
using System.Drawing;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Reflection;
using System.Windows.Forms;
using GALRIRIX.Common;
using log4net;
using GALRIRIX.Common.Controls;
using GALRIRIX.PostRegisters.Mock;
using Xceed.Grid;
using GALRIRIX.Commons;
using GALRIRIX.UDoc.Reportf;
using XceedRow = Xceed.Grid.DataRow;

namespace GALRIRIX.PostRegisters
{
    public class PostRegisterProperties : UserControl
    {
        public static ILog m_Log = LogManager.GetLogger(typeof (PostRegisterProperties));

        #region Поля

        /// <summary>
        /// Working copy that every form edit goes into first. It stays null until
        /// DataLoad(IPostRegister) is called, and several members dereference it without a null
        /// check.
        /// </summary>
        private Mock.PostRegister m_PostRegister;
        /// <summary>
        /// The object passed to DataLoad. It receives the working copy's values only in Save, and
        /// IsSomethingChanged compares the copy against it.
        /// </summary>
        private IPostRegister m_PostRegisterTarget;
        /// <summary>
        /// Set only by FillVariants and passed to PrintRegistry by bPrint_Click, so FillVariants
        /// must run before the print button is used.
        /// </summary>
        private IList m_VariantsItems;
        private IFormsManager m_VariantsManager;
        /// <summary>
        /// Last sent date parsed from txtDateSent by DtExped_click. When the sent box is checked,
        /// chkSentDate_Click reuses it instead of the current time, so a date typed earlier is
        /// kept. DateTime.MinValue means no date.
        /// </summary>
        private DateTime PreviousDateSent = DateTime.MinValue;
        /// <summary>
        /// Static, so one flag is shared by every instance: while it is true, the next Load of any
        /// instance initializes ReportLib, and TryReportLib then clears it.
        /// </summary>
        private static bool m_bIsReportLibInited = false;
        /// <summary>
        /// Gate for OnSomethingChanged. DataLoad clears it while filling the controls, so the
        /// TextChanged and CheckedChanged events those assignments raise neither save half-loaded
        /// values nor raise SomethingChangedEvent. It is also false until the first successful
        /// DataLoad.
        /// </summary>
        private bool ValueChanged;

        /// <summary>
        /// Column references captured by FillTable. cellItemSizeChanged reads them and does nothing
        /// while cAddressLine is still null.
        /// </summary>
        private Column cNumber;
        private Column cName;
        private Column cZipCode;
        private Column cAddressLine;

        /// <summary>
        /// Passed unchanged to PrintRegistry as its third argument.
        /// </summary>
        public bool m_SaveToXML = false;

        #endregion

        #region Элементы управления

        private System.Windows.Forms.Panel pnlCenter;
        private Xceed.Grid.ColumnManagerRow columnManagerRow;
        private XceedRow dataRowTemplate;
        private Xceed.Grid.GridControl gridMailList;
        private System.Windows.Forms.Label lblNoLetters;
        private System.Windows.Forms.CheckBox сboxPrinted;
        private System.Windows.Forms.CheckBox сboxSent;
        private GALRIRIX.Common.Controls.DatePicker bDate;
        private GALRIRIX.Common.Controls.DatePicker bSentDate;
        private System.Windows.Forms.TextBox txtDatePrinted;
        private System.Windows.Forms.TextBox txtDateSent;
        private System.Windows.Forms.Label labelRegisterNumber;
        private System.Windows.Forms.TextBox txtRegisterNumber;
        private System.Windows.Forms.Label lblCreated;
        private System.Windows.Forms.GroupBox grpFrom;
        private System.Windows.Forms.Label lblFromName;
        private System.Windows.Forms.Label lblFromAddress;
        public System.Windows.Forms.Button bPrint;
        private System.Windows.Forms.LinkLabel lnkDelete;
        private System.Windows.Forms.GroupBox grpItems;
        private System.Windows.Forms.Label lblSenderInfo;
        private System.Windows.Forms.Label lblSenderNaturalPersonName;
        private System.Windows.Forms.TextBox txtSenderInfo;
        private System.Windows.Forms.TextBox txtSenderNaturalPersonName;
        private System.Windows.Forms.Label lblTitle;
        private System.Windows.Forms.TextBox txtTitle;
        private PostRegisterVariant uiPrintVariants;

        #endregion

        public static bool IsReportLibInit
        {
            get { return m_bIsReportLibInited; }
            set { m_bIsReportLibInited = value; }
        }

        #region Конструкторы

        public PostRegisterProperties()
        {
            InitializeComponent();
            
            // Посылка
            lblNoLetters.Location = new Point(0, 0);
            // The no-letters label and the grid are both placed at the panel origin with the
            // panel's size, so they overlap. The label stays hidden because InitializeComponent
            // sets Visible to false.
            lblNoLetters.Size = pnlCenter.Size;
            
            gridMailList.Location = new Point(0, 0);
            gridMailList.Size = pnlCenter.Size;

            // ссылка
            lnkDelete.LinkClicked += lnkDelete_LinkClicked;

            // кнопка печать
            bPrint.Click += new EventHandler(bPrint_Click);
        }

        #endregion

        #region InitializeComponent

        /// <summary>
        /// Builds the layout and wires the editable controls' TextChanged and CheckedChanged events
        /// to handlers that end in OnSomethingChanged. txtTitle is wired to
        /// cboVariant_CheckedChanged, and the row template's KeyDown is wired to Grid_KeyUp, so
        /// every data row created from the template carries that handler. The label texts set here
        /// are overwritten by DataLoad once a register is loaded.
        /// </summary>
        private void InitializeComponent()
        {
            this.pnlCenter = new System.Windows.Forms.Panel();
            this.gridMailList = new Xceed.Grid.GridControl();
            this.dataRowTemplate = new XceedRow();
            this.columnManagerRow = new Xceed.Grid.ColumnManagerRow();
            this.lblNoLetters = new System.Windows.Forms.Label();
            this.сboxPrinted = new System.Windows.Forms.CheckBox();
            this.сboxSent = new System.Windows.Forms.CheckBox();
            this.txtDatePrinted = new System.Windows.Forms.TextBox();
            this.txtDateSent = new System.Windows.Forms.TextBox();
            this.grpFrom = new System.Windows.Forms.GroupBox();
            this.lblFromAddress = new System.Windows.Forms.Label();
            this.lblFromName = new System.Windows.Forms.Label();
            this.bDate = new GALRIRIX.Common.Controls.DatePicker();
            this.bSentDate = new GALRIRIX.Common.Controls.DatePicker();
            this.labelRegisterNumber = new System.Windows.Forms.Label();
            this.txtRegisterNumber = new System.Windows.Forms.TextBox();
            this.lblCreated = new System.Windows.Forms.Label();
            this.lnkDelete = new System.Windows.Forms.LinkLabel();
            this.bPrint = new System.Windows.Forms.Button();
            this.grpItems = new System.Windows.Forms.GroupBox();
            this.lblSenderInfo = new System.Windows.Forms.Label();
            this.lblSenderNaturalPersonName = new System.Windows.Forms.Label();
            this.txtSenderInfo = new System.Windows.Forms.TextBox();
            this.txtSenderNaturalPersonName = new System.Windows.Forms.TextBox();
            this.lblTitle = new System.Windows.Forms.Label();
            this.txtTitle = new System.Windows.Forms.TextBox();
            this.uiPrintVariants = new PostRegisterVariant();
            this.pnlCenter.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.gridMailList)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dataRowTemplate)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.columnManagerRow)).BeginInit();
            this.grpFrom.SuspendLayout();
            this.grpItems.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlCenter
            // 
            this.pnlCenter.Controls.Add(this.gridMailList);
            this.pnlCenter.Controls.Add(this.lblNoLetters);
            this.pnlCenter.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlCenter.Location = new System.Drawing.Point(3, 17);
            this.pnlCenter.Name = "pnlCenter";
            this.pnlCenter.Size = new System.Drawing.Size(568, 211);
            this.pnlCenter.TabIndex = 9;
            // 
            // gridMailList
            // 
            this.gridMailList.AllowCellNavigation = false;
            this.gridMailList.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.gridMailList.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.gridMailList.DataRowTemplate = this.dataRowTemplate;
            this.gridMailList.FixedHeaderRows.Add(this.columnManagerRow);
            this.gridMailList.GridLineColor = System.Drawing.SystemColors.ControlLight;
            this.gridMailList.Location = new System.Drawing.Point(6, 8);
            this.gridMailList.Name = "gridMailList";
            this.gridMailList.ReadOnly = false;
            this.gridMailList.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.gridMailList.ShowFocusRectangle = true;
            this.gridMailList.Size = new System.Drawing.Size(554, 193);
            this.gridMailList.TabIndex = 0;
            this.gridMailList.Trimming = System.Drawing.StringTrimming.EllipsisCharacter;
            this.gridMailList.SizeChanged += new System.EventHandler(this.gridMailList_SizeChanged);
            // 
            // dataRowTemplate
            // 
            this.dataRowTemplate.AutoHeightMode = Xceed.Grid.AutoHeightMode.AllContent;
            this.dataRowTemplate.KeyDown += new System.Windows.Forms.KeyEventHandler(this.Grid_KeyUp);
            // 
            // lblNoLetters
            // 
            this.lblNoLetters.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.lblNoLetters.BackColor = System.Drawing.SystemColors.ActiveCaptionText;
            this.lblNoLetters.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lblNoLetters.ForeColor = System.Drawing.Color.Red;
            this.lblNoLetters.Location = new System.Drawing.Point(8, 8);
            this.lblNoLetters.Name = "lblNoLetters";
            this.lblNoLetters.Size = new System.Drawing.Size(552, 193);
            this.lblNoLetters.TabIndex = 1;
            this.lblNoLetters.Text = "В реестре нет писем";
            this.lblNoLetters.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.lblNoLetters.Visible = false;
            // 
            // сboxPrinted
            // 
            this.сboxPrinted.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.сboxPrinted.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.сboxPrinted.Location = new System.Drawing.Point(402, 8);
            this.сboxPrinted.Name = "сboxPrinted";
            this.сboxPrinted.Size = new System.Drawing.Size(82, 20);
            this.сboxPrinted.TabIndex = 2;
            this.сboxPrinted.Text = "Распечатан";
            this.сboxPrinted.CheckedChanged += new System.EventHandler(this.chkPrint_Click);
            // 
            // сboxSent
            // 
            this.сboxSent.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.сboxSent.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.сboxSent.Location = new System.Drawing.Point(402, 32);
            this.сboxSent.Name = "сboxSent";
            this.сboxSent.Size = new System.Drawing.Size(82, 20);
            this.сboxSent.TabIndex = 4;
            this.сboxSent.Text = "Отправлен";
            this.сboxSent.CheckedChanged += new System.EventHandler(this.chkSentDate_Click);
            // 
            // txtDatePrinted
            // 
            this.txtDatePrinted.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtDatePrinted.Location = new System.Drawing.Point(488, 8);
            this.txtDatePrinted.Name = "txtDatePrinted";
            this.txtDatePrinted.Size = new System.Drawing.Size(72, 21);
            this.txtDatePrinted.TabIndex = 3;
            this.txtDatePrinted.TextChanged += new System.EventHandler(this.DteParin_click);
            // 
            // txtDateSent
            // 
            this.txtDateSent.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtDateSent.Location = new System.Drawing.Point(488, 32);
            this.txtDateSent.Name = "txtDateSent";
            this.txtDateSent.Size = new System.Drawing.Size(72, 21);
            this.txtDateSent.TabIndex = 5;
            this.txtDateSent.TextChanged += new System.EventHandler(this.DtExped_click);
            // 
            // grpFrom
            // 
            this.grpFrom.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.grpFrom.Controls.Add(this.lblFromAddress);
            this.grpFrom.Controls.Add(this.lblFromName);
            this.grpFrom.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.grpFrom.Location = new System.Drawing.Point(8, 57);
            this.grpFrom.Name = "grpFrom";
            this.grpFrom.Size = new System.Drawing.Size(574, 64);
            this.grpFrom.TabIndex = 8;
            this.grpFrom.TabStop = false;
            this.grpFrom.Text = "Отправитель";
            // 
            // lblFromAddress
            // 
            this.lblFromAddress.AutoSize = true;
            this.lblFromAddress.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lblFromAddress.Location = new System.Drawing.Point(16, 40);
            this.lblFromAddress.Name = "lblfromAddress";
            this.lblFromAddress.Size = new System.Drawing.Size(267, 13);
            this.lblFromAddress.TabIndex = 22;
            this.lblFromAddress.Text = "000000, Область г. Город ул. Примерная 1-1";
            // 
            // lblFromName
            // 
            this.lblFromName.AutoSize = true;
            this.lblFromName.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lblFromName.Location = new System.Drawing.Point(16, 20);
            this.lblFromName.Name = "lblFromName";
            this.lblFromName.Size = new System.Drawing.Size(181, 13);
            this.lblFromName.TabIndex = 21;
            this.lblFromName.Text = "Иван Иванович Образцов";
            // 
            // bDate
            // 
            this.bDate.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.bDate.Location = new System.Drawing.Point(564, 8);
            this.bDate.Name = "bDate";
            this.bDate.Size = new System.Drawing.Size(16, 20);
            this.bDate.TabIndex = 17;
            // 
            // bSentDate
            // 
            this.bSentDate.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.bSentDate.Location = new System.Drawing.Point(564, 32);
            this.bSentDate.Name = "bSentDate";
            this.bSentDate.Size = new System.Drawing.Size(16, 20);
            this.bSentDate.TabIndex = 17;
            // 
            // labelRegisterNumber
            // 
            this.labelRegisterNumber.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.labelRegisterNumber.Font = new System.Drawing.Font("Tahoma", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.labelRegisterNumber.Location = new System.Drawing.Point(13, 10);
            this.labelRegisterNumber.Name = "labelRegisterNumber";
            this.labelRegisterNumber.Size = new System.Drawing.Size(91, 22);
            this.labelRegisterNumber.TabIndex = 18;
            this.labelRegisterNumber.Text = "Реестр №";
            // 
            // txtRegisterNumber
            // 
            this.txtRegisterNumber.Font = new System.Drawing.Font("Tahoma", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.txtRegisterNumber.Location = new System.Drawing.Point(109, 6);
            this.txtRegisterNumber.Name = "txtRegisterNumber";
            this.txtRegisterNumber.Size = new System.Drawing.Size(59, 30);
            this.txtRegisterNumber.TabIndex = 0;
            this.txtRegisterNumber.TextChanged += new System.EventHandler(this.numberChanged);
            // 
            // lblCreated
            // 
            this.lblCreated.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lblCreated.Font = new System.Drawing.Font("Tahoma", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lblCreated.Location = new System.Drawing.Point(176, 10);
            this.lblCreated.Name = "labelCreated";
            this.lblCreated.Size = new System.Drawing.Size(128, 22);
            this.lblCreated.TabIndex = 20;
            this.lblCreated.Text = "от 01.01.2009";
            // 
            // lnkDelete
            // 
            this.lnkDelete.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lnkDelete.AutoSize = true;
            this.lnkDelete.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lnkDelete.Location = new System.Drawing.Point(8, 439);
            this.lnkDelete.Name = "lnkDelete";
            this.lnkDelete.Size = new System.Drawing.Size(175, 13);
            this.lnkDelete.TabIndex = 28;
            this.lnkDelete.TabStop = true;
            this.lnkDelete.Text = "Удалить выделенное из реестра";
            // 
            // bPrint
            // 
            this.bPrint.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.bPrint.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.bPrint.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.bPrint.Location = new System.Drawing.Point(494, 447);
            this.bPrint.Name = "bPrint";
            this.bPrint.Size = new System.Drawing.Size(88, 24);
            this.bPrint.TabIndex = 30;
            this.bPrint.Text = "Печать";
            // 
            // grpItems
            // 
            this.grpItems.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.grpItems.Controls.Add(this.pnlCenter);
            this.grpItems.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.grpItems.Location = new System.Drawing.Point(8, 208);
            this.grpItems.Name = "grpItems";
            this.grpItems.Size = new System.Drawing.Size(574, 231);
            this.grpItems.TabIndex = 27;
            this.grpItems.TabStop = false;
            this.grpItems.Text = "Отправлений в реестре (всего 123)";
            // 
            // lblSenderInfo
            // 
            this.lblSenderInfo.AutoSize = true;
            this.lblSenderInfo.Location = new System.Drawing.Point(14, 157);
            this.lblSenderInfo.Name = "lblSenderInfo";
            this.lblSenderInfo.Size = new System.Drawing.Size(143, 13);
            this.lblSenderInfo.TabIndex = 31;
            this.lblSenderInfo.Text = "Информация отправителя:";
            // 
            // lblSenderNaturalPersonName
            // 
            this.lblSenderNaturalPersonName.AutoSize = true;
            this.lblSenderNaturalPersonName.Location = new System.Drawing.Point(14, 184);
            this.lblSenderNaturalPersonName.Name = "lblSenderNaturalPersonName";
            this.lblSenderNaturalPersonName.Size = new System.Drawing.Size(61, 13);
            this.lblSenderNaturalPersonName.TabIndex = 32;
            this.lblSenderNaturalPersonName.Text = "Отправил:";
            // 
            // txtSenderInfo
            // 
            this.txtSenderInfo.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.txtSenderInfo.Location = new System.Drawing.Point(163, 154);
            this.txtSenderInfo.Name = "txtSenderInfo";
            this.txtSenderInfo.Size = new System.Drawing.Size(419, 21);
            this.txtSenderInfo.TabIndex = 7;
            this.txtSenderInfo.TextChanged += new System.EventHandler(this.txtSenderInfo_TextChanged);
            // 
            // txtSenderNaturalPersonName
            // 
            this.txtSenderNaturalPersonName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.txtSenderNaturalPersonName.Location = new System.Drawing.Point(163, 181);
            this.txtSenderNaturalPersonName.Name = "txtSenderNaturalPersonName";
            this.txtSenderNaturalPersonName.Size = new System.Drawing.Size(419, 21);
            this.txtSenderNaturalPersonName.TabIndex = 8;
            this.txtSenderNaturalPersonName.TextChanged += new System.EventHandler(this.txtSenderNaturalPersonName_TextChanged);
            // 
            // lblTitle
            // 
            this.lblTitle.AutoSize = true;
            this.lblTitle.Location = new System.Drawing.Point(14, 130);
            this.lblTitle.Name = "lblTiltle";
            this.lblTitle.Size = new System.Drawing.Size(64, 13);
            this.lblTitle.TabIndex = 35;
            this.lblTitle.Text = "Заголовок:";
            // 
            // txtTitle
            // 
            this.txtTitle.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.txtTitle.Location = new System.Drawing.Point(163, 127);
            this.txtTitle.Name = "txtTitle";
            this.txtTitle.Size = new System.Drawing.Size(419, 21);
            this.txtTitle.TabIndex = 6;
            this.txtTitle.TextChanged += new System.EventHandler(this.cboVariant_CheckedChanged);
            // 
            // uiPrintVariants
            // 
            this.uiPrintVariants.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.uiPrintVariants.Location = new System.Drawing.Point(256, 448);
            this.uiPrintVariants.Name = "uiPrintVariants";
            this.uiPrintVariants.Size = new System.Drawing.Size(224, 23);
            this.uiPrintVariants.TabIndex = 29;
            // 
            // PostRegisterProperties
            // 
            this.Controls.Add(this.txtTitle);
            this.Controls.Add(this.lblTitle);
            this.Controls.Add(this.txtSenderNaturalPersonName);
            this.Controls.Add(this.txtSenderInfo);
            this.Controls.Add(this.lblSenderNaturalPersonName);
            this.Controls.Add(this.lblSenderInfo);
            this.Controls.Add(this.uiPrintVariants);
            this.Controls.Add(this.grpItems);
            this.Controls.Add(this.bPrint);
            this.Controls.Add(this.lnkDelete);
            this.Controls.Add(this.lblCreated);
            this.Controls.Add(this.txtRegisterNumber);
            this.Controls.Add(this.labelRegisterNumber);
            this.Controls.Add(this.bDate);
            this.Controls.Add(this.bSentDate);
            this.Controls.Add(this.grpFrom);
            this.Controls.Add(this.txtDatePrinted);
            this.Controls.Add(this.txtDateSent);
            this.Controls.Add(this.сboxPrinted);
            this.Controls.Add(this.сboxSent);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.Name = "PostRegisterProperties";
            this.Size = new System.Drawing.Size(590, 479);
            this.Load += new System.EventHandler(this.PostRegisterPropertiesControl_Load);
            this.pnlCenter.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.gridMailList)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dataRowTemplate)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.columnManagerRow)).EndInit();
            this.grpFrom.ResumeLayout(false);
            this.grpFrom.PerformLayout();
            this.grpItems.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        #region To/From

        /// <summary>
        /// Replaces both the target and the working copy, so any edits in the previous copy that
        /// DateSave has not written are discarded.
        /// </summary>
        public void DataLoad(IPostRegister postregister)
        {
            m_PostRegisterTarget = postregister;
            m_PostRegister = new Mock.PostRegister(m_PostRegisterTarget);
            DataLoad();
        }

        /// <summary>
        /// Refills every control from the current working copy. With no copy it only blanks the
        /// three labels and disables the delete link.
        /// </summary>
        public void DataLoad()
        {
            // заполняем форму данными
            if (m_PostRegister == null)
            {
                lblCreated.Text = lblFromAddress.Text = lblFromName.Text = "";
                lnkDelete.Enabled = false;
            }
            else
            {
                // Cleared before any control is assigned and set again at the end, so the events
                // fired by the assignments below do not write back or notify listeners.
                ValueChanged = false;

                FillTable();

                txtRegisterNumber.ReadOnly = (!m_PostRegister.CanChangeNumber);
                txtRegisterNumber.Text = m_PostRegister.Number;

                lblFromName.Text = m_PostRegister.From.Name;
                // Zip code 101000 with an address line gives "101000, line". With an empty zip
                // code, ", line" is trimmed to "line". With both empty, ", " is trimmed to an
                // empty string.
                lblFromAddress.Text = String.Format
                    ("{0}, {1}", m_PostRegister.From.ZipCode, m_PostRegister.From.AddressLine).Trim(' ', ',');

                // печать
                сboxPrinted.Checked = m_PostRegister.IsPrinted;
                var datePrinted = m_PostRegister.DatePrinted;
                // DateTime.MinValue is the "no date" marker used throughout. chkPrint_Click writes
                // it when printing is unchecked, and it is shown here as an empty box.
                txtDatePrinted.Text = (datePrinted == DateTime.MinValue)
                                          ? ""
                                          : StringUtil.FormatDate(datePrinted);
                // Visibility follows CanBePrinted, and DataSave also skips the printed fields when
                // CanBePrinted is false, so hidden controls are never written back.
                сboxPrinted.Visible = m_PostRegister.CanBePrinted;
                txtDatePrinted.Visible = m_PostRegister.CanBePrinted;
                bDate.Visible = m_PostRegister.CanBePrinted;

                // доставка
                сboxSent.Checked = m_PostRegister.IsSent;
                var dateSent = m_PostRegister.DateSent;
                // Assigning Text raises DtExped_click. Its OnSomethingChanged call does nothing
                // here, but it still parses the date into PreviousDateSent and may check or
                // uncheck сboxSent, which runs chkSentDate_Click.
                txtDateSent.Text = (dateSent == DateTime.MinValue) ? "" : StringUtil.FormatDate(dateSent);
                сboxSent.Visible = m_PostRegister.CanBeSent;
                txtDateSent.Visible = m_PostRegister.CanBeSent;
                bSentDate.Visible = m_PostRegister.CanBeSent;

                // заголовок
                var extraInfo = m_PostRegister as IPostRegisterExtraInfo;
                // The three text boxes are refilled only when the copy implements
                // IPostRegisterExtraInfo. Otherwise they keep their previous text, yet DataSave
                // still writes them into the copy.
                if (extraInfo != null)
                {
                    txtTitle.Text = extraInfo.Title;
                    txtSenderInfo.Text = extraInfo.SenderInfo;
                    txtSenderNaturalPersonName.Text = extraInfo.SenderNaturalPersonName;
                }

                var dateCreated = m_PostRegister.DateCreated;
                // The creation date is shown as "от <date>". DataSave parses it back by removing
                // "от ", so both places must use the same prefix.
                lblCreated.Text = (dateCreated == DateTime.MinValue)
                                    ? ""
                                    : String.Format("от {0}", StringUtil.FormatDate(dateCreated));
                // Change tracking is turned back on only after every control holds the loaded
                // values.
                ValueChanged = true;
            }
        }

        /// <summary>
        /// First copies the form into the working copy, then the copy into the target. In the
        /// reverse order the target would receive values from before the latest edits.
        /// </summary>
        public void DateSave()
        {
            DataSave();

            Save(); // записываем данные в объект
        }


        /// <summary>
        /// Из формы выгружает данные в объект
        /// </summary>
        private void Save()
        {
            // Without a loaded register there is nothing to write.
            if ((m_PostRegister != null) && (m_PostRegisterTarget != null))
            {
                m_PostRegister.SaveTo(m_PostRegisterTarget);
            }
        }

        /// <summary>
        /// Из формы выгружает данные в модель
        /// </summary>
        private void DataSave()
        {
            if (m_PostRegister != null)
            {
                // Each field is written only when the model allows it to change, so read-only
                // fields keep their loaded values.
                if (m_PostRegister.CanChangeNumber)
                    m_PostRegister.Number = txtRegisterNumber.Text;
                if (m_PostRegister.CanChangeCreated)
                {
                    // Parse failures are swallowed, so text that cannot be parsed leaves the
                    // previous date in place. ValidateControls checks the date boxes separately.
                    try
                    {
                        m_PostRegister.DateCreated = StringUtil.ParseDate(lblCreated.Text.Replace("от ", ""));
                    }
                    catch (Exception)
                    {
                    }
                }

                if (m_PostRegister.CanBePrinted)
                {
                    try
                    {
                        m_PostRegister.DatePrinted = StringUtil.ParseDate(txtDatePrinted.Text);
                    }
                    catch (Exception)
                    {
                    }
                    // The checkbox state is written even when the date before it failed to parse.
                    m_PostRegister.IsPrinted = сboxPrinted.Checked;
                }

                if (m_PostRegister.CanBeSent)
                {
                    try
                    {
                        m_PostRegister.DateSent = StringUtil.ParseDate(txtDateSent.Text);
                    }
                    catch (Exception)
                    {
                    }

                    m_PostRegister.IsSent = сboxSent.Checked;
                }

                // These three fields are written on every DataSave, whatever the Can... flags say.
                m_PostRegister.Title = txtTitle.Text;
                m_PostRegister.SenderInfo = txtSenderInfo.Text;
                m_PostRegister.SenderNaturalPersonName = txtSenderNaturalPersonName.Text;
            }
        }

        #endregion

        /// <summary>
        /// Requires DataLoad(IPostRegister) to have run first, since m_PostRegister is dereferenced
        /// directly.
        /// </summary>
        public bool IsDeletedAllTheItems
        {
            get {
                return m_PostRegister.Items.Count == 0;
            }
        }

        public bool IsSomethingChanged
        {
            get
            {
                // Compares the working copy with the target through Mock.PostRegister.IsNotEqual.
                // Edits count as changes until DateSave copies them across.
                return m_PostRegister.IsNotEqual(m_PostRegisterTarget);
            }
        }

        /// <summary>
        /// Returns true to continue. It only asks the user when the register has no items left, and
        /// then returns the user's answer.
        /// </summary>
        public bool SafeAskToDeleteEmpty(IWin32Window owner)
        {
            if (IsDeletedAllTheItems)
            {
                return Alert.YesNo(owner, "В реестре были удалены все отправления.\r\nРеестр должен быть удален.\r\n\r\nВы подтверждаете сделанные изменения?");
            }
            return true;
        }

        public delegate void SomethingCangedHandler();
        public event SomethingCangedHandler SomethingChangedEvent;
        /// <summary>
        /// Pushes the form into the working copy and then notifies listeners, only while
        /// ValueChanged is set. The target is not touched here.
        /// </summary>
        private void OnSomethingChanged()
        {
            if (ValueChanged)
            {
                DataSave();
                if (SomethingChangedEvent!=null)
                {
                    SomethingChangedEvent();
                }
            }
        }

        public bool SafeAskToSaveChanges(IWin32Window owner)
        {
            // If nothing changed, this returns false without asking. If something changed and
            // items remain, it returns true. If something changed and every item was deleted, it
            // returns the user's Yes or No.
            return IsSomethingChanged && SafeAskToDeleteEmpty(owner);
        }

        public string PostRegisterDescription
        {
            get
            {
                return m_PostRegister != null
                           ? String.Format
                                 ("Почтовый реестр № {0} – {1}", m_PostRegister.Number, m_PostRegister.From.Name)
                           : "Свойства почтового реестра";
            }
        }

        #region Свойства TPLDIR TMPDIR

        /// <summary>
        /// Relative folder names that TryReportLib combines with the assembly's folder. Changing
        /// them after TryReportLib has run does not affect that setup.
        /// </summary>
        private string m_tpl_dir = @"tpl\";

        public string TPLDIR
        {
            get { return m_tpl_dir; }
            set { m_tpl_dir = value; }
        }

        private string m_tmp_dir = @"tmp\";

        public string TMPDIR
        {
            get { return m_tmp_dir; }
            set { m_tmp_dir = value; }
        }

        #endregion

        #region FillTable

        /// <summary>
        /// Представление данных состоит из массива объектов GridItem
        /// В них скопированы данные IPostRegisterItem-a как классы-оболочки
        /// содержит только данные необходимые нам.
        /// в момент FillTable создаем массив и прикручиваем на grid
        /// </summary>
        private void FillGridItems()
        {
            // Each item is wrapped in order, so index i of the ArrayList is grid row i.
            // DeleteSelectedRows relies on this to map rows back to items.
            var items = m_PostRegister.Items;
            var gridItems = new ArrayList();
            foreach (IPostRegisterItem item in items)
            {
                gridItems.Add(new GridItem(item));
            }
            gridMailList.DataSource = gridItems;
            // The caption shows the item count, and the delete link is enabled only when at least
            // one item exists.
            grpItems.Text = String.Format("Отправлений в реестре (всего {0})", items.Count);
            //Событие для смены возможности удалить выделенное из реестра =)
            lnkDelete.Enabled = items.Count > 0;
        }

        private void FillTable()
        {
            if (m_PostRegister != null)
            {
                // Old columns are cleared before the new data source is bound.
                gridMailList.Columns.Clear();

                FillGridItems();

                cNumber = gridMailList.Columns["Number"];
                //заголовок уже добавлен на таблицу
                if (cNumber == null)
                {
                    cNumber = new Column("Number");
                    gridMailList.Columns.Add(cNumber);
                    gridMailList.Columns.Add(new Column("Name"));
                    gridMailList.Columns.Add(new Column("ZipCode"));
                    gridMailList.Columns.Add(new Column("AddressLine"));
                }
                // Number, Name and ZipCode get fixed widths of 30, 149 and 60. The AddressLine
                // width set below is replaced by cellItemSizeChanged right after.
                cNumber.Width = 30;
                cNumber.Title = "№";
                cNumber.VisibleIndex = 0;

                cName = gridMailList.Columns["Name"];
                cName.Width = 149;
                cName.Title = "Адресат";
                cName.VisibleIndex = 1;

                cZipCode = gridMailList.Columns["ZipCode"];
                cZipCode.Width = 60;
                cZipCode.Title = "Индекс";
                cZipCode.VisibleIndex = 2;

                cAddressLine = gridMailList.Columns["AddressLine"];
                cAddressLine.Width = 149;
                cAddressLine.Title = "Адрес";
                cAddressLine.VisibleIndex = 3;

                gridMailList.Refresh();
                // Stretches the address column to fill the rest of the grid now that every column
                // reference is set.
                cellItemSizeChanged();
            }
        }

        /// <summary>
        /// Класс применяемый для того, чтобы как-то использовать методы
        /// гуовые методы XCeed на классах внешних (IPostRegisterItem), реализуем его.
        /// И можем устанавливать доп. члены для отображения в гриде.
        /// </summary>
        public class GridItem
        {
            /// <summary>
            /// Each property reads through to Source when the grid asks, so the rows show the
            /// item's current values. Source also lets DeleteSelectedRows reach the item to delete.
            /// </summary>
            internal IPostRegisterItem Source;

            internal GridItem(IPostRegisterItem item)
            {
                Source = item;
            }

            public string Number
            {
                get { return Source.Number; }
            }

            public string AddressLine
            {
                get { return Source.To.AddressLine; }
            }

            public string ZipCode
            {
                get { return Source.To.ZipCode; }
            }

            public string Name
            {
                get { return Source.To.Name; }
            }
        }

        #endregion

        #region Кнопка печати

        /// <summary>
        /// Prints the working copy, not the target, so edits not yet saved are printed. Any
        /// exception is shown in an error box, including the one raised when FillVariants has not
        /// supplied a manager.
        /// </summary>
        void bPrint_Click(object sender, EventArgs e)
        {
            try
            {
                uiPrintVariants.SetSelected(m_VariantsManager);
                m_VariantsManager.PrintRegistry( m_PostRegister, m_VariantsItems, m_SaveToXML); // Печать реестра
            }
            catch (Exception ex)
            {
                Alert.ShowErrorBox(ex);
            }
        }

        public static void PrintRegister(string uiprintvariants, IPostRegister register, bool m_SaveToXML)
        {
            // The case-sensitive ".rtf" suffix chooses the path. "list.rtf" writes the register's
            // data file and opens that template; any other name goes to Documents.Generate along
            // with the XML flag.
            if (uiprintvariants.EndsWith(".rtf"))
            {
                ReportRtfTemplates.GenerateDataFile(register);
                ReportRtfTemplates.OpenFileRTF(uiprintvariants);
            }
            else
            {
                Documents.Generate(uiprintvariants, new Documents.PostRegister(register), m_SaveToXML);
            }
        }

        #endregion

        #region Инициализация reportLib
        /// <summary>
        /// Проверяем настройки для ReportLib и делаем инициализацию локального шаблонизатора для печати
        /// </summary>
        private void TryReportLib()
        {
            //если была установлена проверка на инициализацию ReportLib
            if (m_bIsReportLibInited)
            {
                GALRIRIX.ReportLib.Config.TheInstance.TmpDir = System.IO.Path.GetTempPath();
                // The folder of the executing assembly, taken from its CodeBase URI and turned
                // into a local path. With TPLDIR at its default, the template folder becomes that
                // folder plus "tpl\".
                string cur_dir = System.IO.Path.GetDirectoryName(
                    new System.Uri(System.Reflection.Assembly.GetExecutingAssembly().CodeBase).LocalPath);
                GALRIRIX.ReportLib.Config.TheInstance.TplDir = System.IO.Path.Combine(cur_dir, TPLDIR);
                GALRIRIX.ReportLib.Config.TheInstance.TmpDir = System.IO.Path.Combine(cur_dir, TMPDIR);

                Documents.TheInstance.Init();
                GALRIRIX.ReportLib.DocumentFactory.TheInstance.LoadDocumentMetainfo();
                // Clearing the static flag makes the Load of later instances skip this setup until
                // something sets IsReportLibInit again.
                m_bIsReportLibInited = false;
            }
        }
        #endregion

        #region FillVariants
        /// <summary>
        /// заполняет список шаблонов для печати переданными значениями
        /// </summary>
        /// <param name="manager"></param>
        /// <param name="custom_registers"></param>
        public void FillVariants(IFormsManager manager, IList custom_registers)
        {
            // Stored for bPrint_Click. The same manager and list also fill the variant selector.
            m_VariantsManager = manager;
            this.m_VariantsItems = custom_registers;
            uiPrintVariants.Fill(manager, custom_registers);
        }
        #endregion

        #region Удалить выделенное из реестра

        /// <summary>
        /// исключает все помеченные объекты из реестра
        /// </summary>
        void DeleteSelectedRows()
        {
            if (Alert.YesNo(this, "Вы действительно хотите удалить выделенные отправления из реестра?"))
            {
                int index = 0;
                int count = 0;
                var gridDataSource = gridMailList.DataSource as IList;
                // Each selected row's Index selects its GridItem in the current data source, and
                // the underlying item's Delete is called.
                foreach (XceedRow row in gridMailList.SelectedRows)
                {
                    index = row.Index;
                    GridItem item = (GridItem)gridDataSource[index];
                    item.Source.Delete();
                    count++;
                }
                // The grid is rebuilt once, after the loop, so every index used above refers to
                // the old list.
                FillGridItems();

                // Only updates the working copy and notifies listeners. The target changes on
                // DateSave.
                OnSomethingChanged();
            }
        }

        private void chkPrint_Click(object sender, EventArgs e)
        {
            bool bPrinted = m_PostRegister.IsPrinted;
            // Acts only when the box differs from the model, so when DataLoad sets the box to the
            // model's value nothing happens.
            if (сboxPrinted.Checked != bPrinted)
            {
                if (!bPrinted)
                {
                    m_PostRegister.IsPrinted = true;
                    // Checking stamps the current time. Unchecking resets the date to
                    // DateTime.MinValue, which DataLoad shows as an empty box.
                    m_PostRegister.DatePrinted = DateTime.Now;
                }
                else
                {
                    m_PostRegister.IsPrinted = false;
                    m_PostRegister.DatePrinted = DateTime.MinValue;

                }
                // Reloads first, so the date box shows the new value before OnSomethingChanged
                // copies the form back.
                DataLoad();
                OnSomethingChanged();
            }
        }

        private void chkSentDate_Click(object sender, EventArgs e)
        {
            bool bSent = m_PostRegister.IsSent;
            if (сboxSent.Checked != bSent)
            {
                if (!bSent)
                {
                    m_PostRegister.IsSent = true;

                    // If a date was typed into the sent box earlier, PreviousDateSent holds it and
                    // becomes the sent date. Otherwise the current time is used.
                    DateTime dt = PreviousDateSent != DateTime.MinValue
                                      ? PreviousDateSent
                                      : DateTime.Now;

                    m_PostRegister.DateSent = dt;
                    // A sent register is also marked printed. If the box was unchecked, this
                    // assignment already runs chkPrint_Click through CheckedChanged, and the
                    // explicit call then finds the model matching and does nothing. If the box was
                    // already checked while the model was not printed, the explicit call does the
                    // work.
                    сboxPrinted.Checked = true;
                    chkPrint_Click(sender, e);
                }
                else
                {
                    m_PostRegister.IsSent = false;
                    m_PostRegister.DateSent = DateTime.MinValue;
                }
                Utils.SafeCopySentStatusToItems(this, m_PostRegister);
                DataLoad();
                OnSomethingChanged();
            }
        }

        #endregion

        #region Grid 

        void SelectAllGridItems()
        {
            foreach (XceedRow row in gridMailList.DataRows)
            {
                row.IsSelected = true;
            }
        }

        //обработка удаления по кнопке DEL
        private void Grid_KeyUp(object sender, KeyEventArgs e)
        {
            // Wired to the row template's KeyDown, so it fires only while a data row has focus.
            // Ctrl+A selects every row, and Delete removes the selected rows after the user
            // confirms.
            if ((e.Control) && (e.KeyCode == Keys.A))
            {
                SelectAllGridItems();
            }
            else if (e.KeyCode == Keys.Delete)
            {
                DeleteSelectedRows();
            }
        }

        /// <summary>
        /// Растягивает при ресайзе колонку в грид так, чтобы он полностью занимал область
        /// </summary>
        private void cellItemSizeChanged()
        {
            // Does nothing until FillTable has set the column fields, so resize events before
            // loading are ignored.
            if (cAddressLine != null)
            {
                const int countZeroPixel = 23; // дополнительное смещение
                int cWidth = gridMailList.Width;
                int cExceptWidth = cNumber.Width + cName.Width + cZipCode.Width +
                                   gridMailList.RowSelectorPane.Width + countZeroPixel;
                // For example, a grid 554 wide with a row selector 20 wide leaves 554 - (30 + 149
                // + 60 + 20 + 23) = 272 for the address column.
                int canWidth = cWidth - cExceptWidth;
                // When 100 pixels or fewer are left, the address column keeps its current width.
                if (canWidth > 100)
                {
                    cAddressLine.Width = canWidth;
                }
            }
        }

        private void gridMailList_SizeChanged(object sender, EventArgs e)
        {
            cellItemSizeChanged();
        }

        #endregion
        #region textbox click changed events

        void numberChanged(object sender, EventArgs e)
        {
            OnSomethingChanged();
        }

        void DteParin_click(object sender, EventArgs e)
        {
            OnSomethingChanged();
        }

        void DtExped_click(object sender, EventArgs e)
        {
            // Listeners are notified before the sent box is reconciled with the typed text.
            OnSomethingChanged();

            // Clearing the date while the box is checked unchecks it, which runs chkSentDate_Click
            // and clears the sent state.
            if (сboxSent.Checked && txtDateSent.Text == string.Empty)
            {
                сboxSent.Checked = false;
                return;
            }
            PreviousDateSent = StringUtil.ParseDate(txtDateSent.Text, true);
            // A date other than MinValue checks the box if needed. That runs chkSentDate_Click,
            // which takes PreviousDateSent as the sent date, so typing a date marks the register
            // sent on that date.
            if (PreviousDateSent != DateTime.MinValue)
            {
                if (!сboxSent.Checked)
                {
                    сboxSent.Checked = true;
                }
            }
        }

        #endregion

        #region - сценарий проверки ошибок
        /// <summary>
        /// </summary>
        /// <param name="validator"></param>
        public void ValidateControls(ValidationContext validator)
        {
            // Empty date boxes count as valid, matching the "no date" meaning. The register number
            // must be an integer from 0 to Int32.MaxValue.
            if (txtDatePrinted.Text != "")
                validator.ValidateDate(txtDatePrinted);
            else
                validator.MarkValid(txtDatePrinted);

            if (txtDateSent.Text != "")
                validator.ValidateDate(txtDateSent);
            else
                validator.MarkValid(txtDateSent);

            validator.ValidateInteger(txtRegisterNumber, 0, Int32.MaxValue);
        }

        #endregion
        #region - обработка нажатий на ссылку lnkDeleteEvent

        void lnkDelete_LinkClicked(Object sender, LinkLabelLinkClickedEventArgs e)
        {
            DeleteSelectedRows();
        }

        #endregion

        private void PostRegisterPropertiesControl_Load(object sender, EventArgs e)
        {
            TryReportLib(); //нельзя вызывать метод и инициировать загрузку шаблонов
            //пока компонент не будет отображен
        }

        /// <summary>
        /// Handler for txtTitle.TextChanged.
        /// </summary>
        private void cboVariant_CheckedChanged(object sender, EventArgs e)
        {
            OnSomethingChanged();
        }

        private void txtSenderInfo_TextChanged(object sender, EventArgs e)
        {
            OnSomethingChanged();
        }

        private void txtSenderNaturalPersonName_TextChanged(object sender, EventArgs e)
        {
            OnSomethingChanged();
        }
    }
}
