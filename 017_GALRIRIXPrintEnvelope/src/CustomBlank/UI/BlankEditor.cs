/*
 * Edits one custom blank on two tabs, front and back, each with its own View, PageImage and
 * EnvelopeFieldsProperties panel. AttachBlank is the entry point: it stores the blank, refills the
 * type and page-count combo boxes, shows or hides the back tab and binds each page's controls
 * through UpdateControl. Each properties panel gets this control as its Fielder, and AddField and
 * RemoveField apply a change both to the View of the selected tab and to the blank page with the
 * same index, so tab index and page index must stay in step. Choosing a type rebuilds the blank
 * from a template, while choosing a page count adds or removes the second page. Resizes and tab
 * switches raise OnZoomReset.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Xceed.SmartUI.Controls.SpinEdit;

using log4net;

using GALRIRIX.Common;
using GALRIRIX.Common.DataMap;

namespace GALRIRIX.PrintEnvelope.CustomBlank.UI
{
	/// <summary>
	/// Потомок UserControl. Класс настройки интерфейса структуры одного бланка.
	/// Описывает коордитнаты почтовых индексов,адресов, адресов отправителей, которые будет использовать принтер при печати.
	/// Данный класс содержит в себе 2 вкладки - Лицевая и Оборотная сторона, на каждой из сторон содержится свой список почтовых индексов.
	/// Контроль над бланко осущетвляет класс PageImage и класс View.
	/// </summary>
	public class BlankEditor : System.Windows.Forms.UserControl, IFielder
	{
		#region Private Fields
		/// <summary>
		/// Stays null until AttachBlank runs; AddField, RemoveField and UpdateSinglePage
		/// dereference it, so they need a blank to be attached first.
		/// </summary>
		private ICustomBlank customBlank = null;					// Ссылка на класс представления почтовых бланков.
		/// <summary>
		/// Backing delegate for OnZoomReset; it is raised only through SetZoom.
		/// </summary>
		private EventHandler onZoomReset;							// Событие обновления информации об окне произвольного бланка. 
		/// <summary>
		/// Bound only to the front-page View in AttachBlank, so it always reflects page 0 even
		/// while the back tab is shown.
		/// </summary>
		private PageSize pageSize;									// Ссылка на класс, содержащий информацию об окне бланка.
		#endregion

		#region Public Components And Controls
		public BlankName blankName;									// Имя произвольного бланка.
		#endregion

		#region Private Components And Controls
		private System.Windows.Forms.TabControl tabControl1;		// Таб контрол.
		private System.Windows.Forms.TabPage tabPage1;				// Первая стриница произвольного бланка.
		private System.Windows.Forms.TabPage tabPage2;				// Вторая страница произвольного бланка.
		private System.Windows.Forms.Panel pnContain;				// Панель контейнер для первой страницы.
		private EnvelopeFieldsProperties envelopeFieldsProperties;	// Информация о всех почтовых индексах первой страницы произвольного бланка.
		public PageImage pageImage;									// Изображение первой страницы произвольного бланка.
		private System.Windows.Forms.Panel panelPage1View;			// Панель контейнер для view первой страницы.
		/// <summary>
		/// Bound to page 0 of the blank; pageSize and blankName attach to this View only.
		/// </summary>
		public View customBlankView;								// Отображение первой страницы.
		private System.Windows.Forms.Panel pnContain2;				// Панель контейнер для второй страницы.
		private EnvelopeFieldsProperties envelopeFieldsProperties1;	// Информация о всех почтовых индексах второй страницы произвольного бланка.
		public PageImage pageImage1;								// Изображение второй страницы произвольного бланка.
		private System.Windows.Forms.Panel panelPage2View;			// Панель контейнер для view второй страницы.
		/// <summary>
		/// Bound to page 1 only when the blank has two pages; UpdateSinglePage reads its
		/// CurrentBlank and CurrentPage to find out whether it still holds a back page of the
		/// current blank.
		/// </summary>
		public View customBlankView2;								// Отображение второй страницы.
		private System.Windows.Forms.ComboBox cbTypeBlank;			// Тип бланка.
		private System.Windows.Forms.Label lblTypeBlank;			// Лэйбл для обозначения типа бланка.
		private System.Windows.Forms.Label label1;					// Лэйбл для обозначения количества страниц.
		private System.Windows.Forms.ComboBox cbCountPages;			// Количество страниц.

		/// <summary>
		/// Обязательная переменная конструктора.
		/// </summary>
		private System.ComponentModel.Container components = null;
		#endregion

		#region Properties

		/// <summary>
		/// Определяет функцию, возвращающую текущий бланк(ICustomBlank).
		/// </summary>
		public ICustomBlank CurrentBlank 
		{ 
			// Returns null until AttachBlank has been called.
			get{ return customBlank;}
		}// CurrentBlank

		
		#endregion

		#region Events
		/// <summary>
		/// Событие, записывающее в окно обновленные данные о размерах окна произвольного бланка.
		/// </summary>
		public event System.EventHandler OnZoomReset
		{
			add{onZoomReset +=value;}
			remove{onZoomReset -=value;}
		}// OnZoomReset
		#endregion

		#region Constructors
		/// <summary>
		/// Конструктор класса. Создает элементы управления и устанавливает фокус на поле имени бланка.
		/// </summary>
		public BlankEditor()
		{
			// Entry and exit markers go out at error level, so they appear whenever error logging
			// is enabled.
			log.Error("NotifyEditor() {");
			InitializeComponent();
			TraceControlStates();
			// Focus is requested here, and BlankEditor_Load selects the name field again once the
			// control is loaded.
			blankName.Focus();
			TraceControlStates();
			log.Error("NotifyEditor() }");
		}// BlankEditor
		#endregion

		#region Disposes
		/// <summary>
		/// Высвобождает освободившиеся ресурсы.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}//Dispose
		#endregion

		#region Delegates
		/// <summary>
		/// Picks the View by the selected tab (0 front, 1 back) and then adds the same
		/// specification to the blank page at that index, which keeps the drawing and the data
		/// model consistent.
		/// </summary>
		public void AddField(IFieldSpecification specification)
		{
			switch (tabControl1.SelectedIndex)
			{
				case 0:
					customBlankView.AddField(specification);
					break;
				case 1:
					customBlankView2.AddField(specification);
					break;
			}
			((customBlank.Pages[tabControl1.SelectedIndex]) as IPageSpecification).Fields.Add(specification);
		}// AddField

		/// <summary>
		/// Mirrors AddField: removes the specification from the selected tab's View and from the
		/// blank page at the same index.
		/// </summary>
		public void RemoveField(IFieldSpecification specification)
		{
			switch (tabControl1.SelectedIndex)
			{
				case 0:
					customBlankView.RemoveField(specification);
					break;
				case 1:
					customBlankView2.RemoveField(specification);
					break;
			}
			((customBlank.Pages[tabControl1.SelectedIndex]) as IPageSpecification).Fields.Remove(specification);
		}// RemoveField

		#endregion

		#region TAB CONTROLS
		
		#region Designer
		/// <summary>
		/// Создает управляющие элементы контейнера.
		/// </summary>
		private void InitializeComponent()
		{
			this.tabControl1 = new System.Windows.Forms.TabControl();
			this.tabPage1 = new System.Windows.Forms.TabPage();
			this.pnContain = new System.Windows.Forms.Panel();
			this.panelPage1View = new System.Windows.Forms.Panel();
			this.tabPage2 = new System.Windows.Forms.TabPage();
			this.pnContain2 = new System.Windows.Forms.Panel();
			this.panelPage2View = new System.Windows.Forms.Panel();
			this.cbTypeBlank = new System.Windows.Forms.ComboBox();
			this.lblTypeBlank = new System.Windows.Forms.Label();
			this.label1 = new System.Windows.Forms.Label();
			this.cbCountPages = new System.Windows.Forms.ComboBox();
			this.pageSize = new PageSize();
			this.envelopeFieldsProperties = new EnvelopeFieldsProperties();
			this.pageImage = new PageImage();
			this.customBlankView = new View();
			this.envelopeFieldsProperties1 = new EnvelopeFieldsProperties();
			this.pageImage1 = new PageImage();
			this.customBlankView2 = new View();
			this.blankName = new BlankName();
			this.tabControl1.SuspendLayout();
			this.tabPage1.SuspendLayout();
			this.pnContain.SuspendLayout();
			this.panelPage1View.SuspendLayout();
			this.tabPage2.SuspendLayout();
			this.pnContain2.SuspendLayout();
			this.panelPage2View.SuspendLayout();
			this.SuspendLayout();
			// 
			// tabControl1
			// 
			this.tabControl1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right));
			this.tabControl1.Controls.Add(this.tabPage1);
			this.tabControl1.Controls.Add(this.tabPage2);
			this.tabControl1.Location = new System.Drawing.Point(0, 56);
			this.tabControl1.Name = "tabControl1";
			this.tabControl1.SelectedIndex = 0;
			this.tabControl1.Size = new System.Drawing.Size(660, 446);
			this.tabControl1.TabIndex = 2;
			this.tabControl1.SelectedIndexChanged += new System.EventHandler(this.tabControl1_SelectedIndexChanged);
			// 
			// tabPage1
			// 
			this.tabPage1.Controls.Add(this.pnContain);
			this.tabPage1.Location = new System.Drawing.Point(4, 22);
			this.tabPage1.Name = "tabPage1";
			this.tabPage1.Size = new System.Drawing.Size(652, 420);
			this.tabPage1.TabIndex = 0;
			this.tabPage1.Text = "Лицевая сторона";
			// 
			// pnContain
			// 
			this.pnContain.Controls.Add(this.envelopeFieldsProperties);
			this.pnContain.Controls.Add(this.pageImage);
			this.pnContain.Controls.Add(this.panelPage1View);
			this.pnContain.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnContain.Location = new System.Drawing.Point(0, 0);
			this.pnContain.Name = "pnContain";
			this.pnContain.Size = new System.Drawing.Size(652, 420);
			this.pnContain.TabIndex = 0;
			// 
			// panelPage1View
			// 
			this.panelPage1View.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.panelPage1View.AutoScroll = true;
			this.panelPage1View.BackColor = System.Drawing.SystemColors.ControlDarkDark;
			this.panelPage1View.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.panelPage1View.Controls.Add(this.customBlankView);
			this.panelPage1View.Location = new System.Drawing.Point(3, 27);
			this.panelPage1View.Name = "panelPage1View";
			this.panelPage1View.Size = new System.Drawing.Size(396, 388);
			this.panelPage1View.TabIndex = 19;
			this.panelPage1View.Resize += new System.EventHandler(this.panelPage1View_Resize);
			// 
			// tabPage2
			// 
			this.tabPage2.Controls.Add(this.pnContain2);
			this.tabPage2.Location = new System.Drawing.Point(4, 22);
			this.tabPage2.Name = "tabPage2";
			this.tabPage2.Size = new System.Drawing.Size(652, 420);
			this.tabPage2.TabIndex = 1;
			this.tabPage2.Text = "Оборотная сторона";
			// 
			// pnContain2
			// 
			this.pnContain2.Controls.Add(this.envelopeFieldsProperties1);
			this.pnContain2.Controls.Add(this.pageImage1);
			this.pnContain2.Controls.Add(this.panelPage2View);
			this.pnContain2.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnContain2.Location = new System.Drawing.Point(0, 0);
			this.pnContain2.Name = "pnContain2";
			this.pnContain2.Size = new System.Drawing.Size(652, 420);
			this.pnContain2.TabIndex = 0;
			// 
			// panelPage2View
			// 
			this.panelPage2View.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.panelPage2View.AutoScroll = true;
			this.panelPage2View.BackColor = System.Drawing.SystemColors.ControlDarkDark;
			this.panelPage2View.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.panelPage2View.Controls.Add(this.customBlankView2);
			this.panelPage2View.Location = new System.Drawing.Point(3, 27);
			this.panelPage2View.Name = "panelPage2View";
			this.panelPage2View.Size = new System.Drawing.Size(396, 388);
			this.panelPage2View.TabIndex = 22;
			this.panelPage2View.Resize += new System.EventHandler(this.panelPage1View_Resize);
			// 
			// cbTypeBlank
			// 
			this.cbTypeBlank.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right));
			this.cbTypeBlank.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbTypeBlank.FormattingEnabled = true;
			this.cbTypeBlank.Location = new System.Drawing.Point(116, 29);
			this.cbTypeBlank.Name = "cbTypeBlank";
			this.cbTypeBlank.Size = new System.Drawing.Size(101, 21);
			this.cbTypeBlank.TabIndex = 13;
			this.cbTypeBlank.SelectionChangeCommitted += new System.EventHandler(this.cbTypeBlank_SelectionChangeCommitted);
			// 
			// lblTypeBlank
			// 
			this.lblTypeBlank.AutoSize = true;
			this.lblTypeBlank.Location = new System.Drawing.Point(4, 32);
			this.lblTypeBlank.Name = "lblTypeBlank";
			this.lblTypeBlank.Size = new System.Drawing.Size(26, 13);
			this.lblTypeBlank.TabIndex = 12;
			this.lblTypeBlank.Text = "Тип";
			// 
			// label1
			// 
			this.label1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.label1.AutoSize = true;
			this.label1.Location = new System.Drawing.Point(231, 33);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(110, 13);
			this.label1.TabIndex = 14;
			this.label1.Text = "Количество страниц";
			// 
			// cbCountPages
			// 
			this.cbCountPages.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.cbCountPages.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbCountPages.FormattingEnabled = true;
			this.cbCountPages.Location = new System.Drawing.Point(347, 29);
			this.cbCountPages.Name = "cbCountPages";
			this.cbCountPages.Size = new System.Drawing.Size(117, 21);
			this.cbCountPages.TabIndex = 15;
			this.cbCountPages.SelectionChangeCommitted += new System.EventHandler(this.cbCountPages_SelectionChangeCommitted);
			// 
			// pageSize
			// 
			this.pageSize.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.pageSize.Location = new System.Drawing.Point(516, -4);
			this.pageSize.Name = "pageSize";
			this.pageSize.Size = new System.Drawing.Size(146, 50);
			this.pageSize.TabIndex = 1;
			// 
			// envelopeFieldsProperties
			// 
			this.envelopeFieldsProperties.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.envelopeFieldsProperties.Fielder = null;
			this.envelopeFieldsProperties.Location = new System.Drawing.Point(401, 27);
			this.envelopeFieldsProperties.Name = "envelopeFieldsProperties";
			this.envelopeFieldsProperties.Size = new System.Drawing.Size(250, 394);
			this.envelopeFieldsProperties.Specification = null;
			this.envelopeFieldsProperties.TabIndex = 18;
			this.envelopeFieldsProperties.Resize += new System.EventHandler(this.panelPage1View_Resize);
			// 
			// pageImage
			// 
			this.pageImage.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right));
			this.pageImage.Location = new System.Drawing.Point(1, -1);
			this.pageImage.Name = "pageImage";
			this.pageImage.Size = new System.Drawing.Size(394, 28);
			this.pageImage.TabIndex = 17;
			this.pageImage.Resize += new System.EventHandler(this.panelPage1View_Resize);
			// 
			// customBlankView
			// 
			this.customBlankView.BackColor = System.Drawing.Color.White;
			this.customBlankView.CurrentBlank = null;
			this.customBlankView.CurrentImage = null;
			this.customBlankView.CurrentPage = null;
			this.customBlankView.CurrentSpecification = null;
			this.customBlankView.Location = new System.Drawing.Point(6, 8);
			this.customBlankView.Name = "customBlankView";
			this.customBlankView.Size = new System.Drawing.Size(424, 176);
			this.customBlankView.TabIndex = 16;
			this.customBlankView.TabStop = false;
			// 
			// envelopeFieldsProperties1
			// 
			this.envelopeFieldsProperties1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.envelopeFieldsProperties1.Fielder = null;
			this.envelopeFieldsProperties1.Location = new System.Drawing.Point(401, 27);
			this.envelopeFieldsProperties1.Name = "envelopeFieldsProperties1";
			this.envelopeFieldsProperties1.Size = new System.Drawing.Size(250, 394);
			this.envelopeFieldsProperties1.Specification = null;
			this.envelopeFieldsProperties1.TabIndex = 21;
			this.envelopeFieldsProperties1.Resize += new System.EventHandler(this.panelPage1View_Resize);
			// 
			// pageImage1
			// 
			this.pageImage1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right));
			this.pageImage1.Location = new System.Drawing.Point(1, -1);
			this.pageImage1.Name = "pageImage1";
			this.pageImage1.Size = new System.Drawing.Size(394, 28);
			this.pageImage1.TabIndex = 20;
			// 
			// customBlankView2
			// 
			this.customBlankView2.BackColor = System.Drawing.Color.White;
			this.customBlankView2.CurrentBlank = null;
			this.customBlankView2.CurrentImage = null;
			this.customBlankView2.CurrentPage = null;
			this.customBlankView2.CurrentSpecification = null;
			this.customBlankView2.Location = new System.Drawing.Point(6, 8);
			this.customBlankView2.Name = "customBlankView2";
			this.customBlankView2.Size = new System.Drawing.Size(424, 176);
			this.customBlankView2.TabIndex = 0;
			// 
			// blankName
			// 
			this.blankName.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right));
			this.blankName.Location = new System.Drawing.Point(4, -2);
			this.blankName.Name = "blankName";
			this.blankName.Size = new System.Drawing.Size(464, 24);
			this.blankName.TabIndex = 0;
			// 
			// BlankEditor
			// 
			this.AutoScroll = true;
			this.AutoScrollMinSize = new System.Drawing.Size(600, 400);
			this.Controls.Add(this.cbCountPages);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.cbTypeBlank);
			this.Controls.Add(this.lblTypeBlank);
			this.Controls.Add(this.pageSize);
			this.Controls.Add(this.tabControl1);
			this.Controls.Add(this.blankName);
			this.Name = "BlankEditor";
			this.Size = new System.Drawing.Size(664, 504);
			this.Load += new System.EventHandler(this.BlankEditor_Load);
			this.tabControl1.ResumeLayout(false);
			this.tabPage1.ResumeLayout(false);
			this.pnContain.ResumeLayout(false);
			this.panelPage1View.ResumeLayout(false);
			this.tabPage2.ResumeLayout(false);
			this.pnContain2.ResumeLayout(false);
			this.panelPage2View.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();

		}//InitializeComponent
        #endregion
		
		#region Methods
		/// <summary>
		/// Обновляет состояние инфо - панели
		/// </summary>
		private void UpdateEFP(EnvelopeFieldsProperties efp)
		{
			// Clearing the specification first keeps the panel from showing a field of the
			// previously attached page.
			efp.Specification = null;
			// Redraws the panel in its empty state before it is attached to a View.
			efp.UpdateControl();
		}// UpdateEFP

		/// <summary>
		/// Обновляет состояние View для страницы.
		/// конкретную для этого бланка и с рисунком (подложкой)
		/// </summary>
		/// <param name="index_page">Индекс стр для которой необходимо обновление (0..1) 0 - Верх. 1 - Низ</param>
		/// <param name="imgPath">Путь к картинке подложке</param>
		private void UpdateControl(int index_page, string imgPath)
		{
			// Only indexes 0 and 1 are handled; any other value leaves every control unchanged.
			if (index_page == 0)
			{
				this.customBlankView.Attach(customBlank);
				this.customBlankView.AttachPage(0);
				this.pageImage.Attach(this.customBlankView, imgPath);
				UpdateEFP(envelopeFieldsProperties);
				this.envelopeFieldsProperties.Attach(customBlankView);
				// Makes the panel send field additions and removals back to AddField and
				// RemoveField of this editor.
				this.envelopeFieldsProperties.Fielder = this;
			}
			else
				if (index_page == 1)
			{
				// On the back page the panel is cleared before the View is rebound, while on the
				// front page it is cleared after the page image is attached.
				UpdateEFP(envelopeFieldsProperties1);
				this.customBlankView2.Attach(customBlank);
				this.customBlankView2.AttachPage(1);
				this.pageImage1.Attach(this.customBlankView2, imgPath);
				this.envelopeFieldsProperties1.Attach(customBlankView2);
				this.envelopeFieldsProperties1.Fielder = this;
			}
		}// UpdateControl

		/// <summary>
		/// Связывает с данной формой ICustomBlank (полностью заполненный бланк)
		/// </summary>
		/// <param name="blank">Бланк который связывается с данной формой</param>
		/// <param name="imgPath">Путь к картинке подложке</param>
		public void AttachBlank(ICustomBlank blank, string imgPath)
		{
			log.Error("AttachBlank {");
			TraceControlStates();
			// Layout of the tabs, the tab control and this control is suspended while everything
			// is rebound and resumed at the end, so intermediate states are not laid out.
			tabPage1.SuspendLayout();
			tabPage2.SuspendLayout();
			tabControl1.SuspendLayout();

			SuspendLayout();

			// Must be set before UpdateSinglePage and UpdateControl, which both read customBlank.
			customBlank = blank;

			// UpdateTypeBlank and UpdateCountPages only refill the combo boxes and select the
			// matching items.
			UpdateTypeBlank(blank.TypeBlank);
			UpdateCountPages(blank.Pages.Count);
			// Because the count passed in equals the blank's own count, this call only shows or
			// hides the back tab; for example, with 2 pages neither the add branch (needs 1 page)
			// nor the remove branch (needs 2 pages and count 1) runs.
			UpdateSinglePage(blank.Pages.Count);

			UpdateControl(0,imgPath);
			// With a one-page blank the back View keeps whatever it was bound to before.
			if (blank.Pages.Count == 2) UpdateControl(1,imgPath);
			this.pageSize.Attach(customBlankView);
			this.blankName.Attach(customBlankView);

			tabPage1.ResumeLayout();
			tabPage2.ResumeLayout();
			tabControl1.ResumeLayout();

			ResumeLayout(false);

			TraceControlStates();
			log.Error("AttachBlank }");
		}// AttachBlank

		/// <summary>
		/// Выводит в лог размеры элемента, панели вкладок и её страниц.
		/// </summary>
		public void TraceControlStates()
		{
			// Logs the control's size together with the tab control and both tab pages, which is
			// useful for following layout during construction and attachment.
			log.Error("  TraceControlStates() {");
			log.ErrorFormat("    Size={0}",Size);
			log.ErrorFormat("    tabControl1.Size={0}",tabControl1.Size);
			log.ErrorFormat("    tabPage1.Size={0}",tabPage1.Size);
			log.ErrorFormat("    tabPage2.Size={0}",tabPage2.Size);
			log.Error("  TraceControlStates() }");			
		}// TraceControlStates

		#region Creator
		/// <summary>
		/// Метод, создающий событие OnZoomReset.
		/// </summary>
		private void SetZoom()
		{
			// The event is raised only when at least one handler is subscribed.
			if (onZoomReset != null)
				onZoomReset(this,new EventArgs());
		}// SetZoom

		#endregion
		#region Setters
		#region Tabs
		/// <summary>
		/// Обработчик события tabControl1_SelectedIndexChanged - обновляет интерфейс при переходе со страницы на страницу.
		/// </summary>
		/// <param name="sender">Инициализатор.</param>
		/// <param name="e">Аргументы.</param>
		private void tabControl1_SelectedIndexChanged(object sender, EventArgs e)
		{
			// A different tab shows a different View, so subscribers are told to recompute the
			// zoom.
			SetZoom();
		}// tabControl1_SelectedIndexChanged
		#endregion
		#region Keys Listener
		/// <summary>
		/// Обработчик события OnKeyPress - откатывает данные, если была нажата комбинация Ctrl + Z.
		/// </summary>
		/// <param name="e">Аргументы.</param>
		protected override void OnKeyPress(System.Windows.Forms.KeyPressEventArgs e)
		{
			base.OnKeyPress(e);
			// A negative key state is treated as the key being held, so Ctrl and Z must both be
			// down for the shared history to be rolled back.
			if (CommonUtils.GetKeyState((int)Keys.ControlKey) < 0 && CommonUtils.GetKeyState((int)Keys.Z) < 0)
			{
				History.Instance.Rollback();
				return;
			}	
		}// OnKeyPress
		#endregion

		#region FILE
		#region BlankEditor
		/// <summary>
		/// Обработчик события BlankEditor_Load - устанавливает позицию курсора на поле имя бланка.
		/// </summary>
		/// <param name="sender">Инициализатор.</param>
		/// <param name="e">Аргументы.</param>
		private void BlankEditor_Load(object sender, System.EventArgs e)
		{
			// Puts the cursor in the blank name field once the control has loaded.
			blankName.Select();
		}// BlankEditor_Load
		#endregion
		#region panelPage1View
		/// <summary>
		/// Обработчик события panelPage1View_Resize - обновляет информацию для панели изменения размера окна.
		/// </summary>
		/// <param name="sender">Инициализатор.</param>
		/// <param name="e">Аргументы.</param>
		private void panelPage1View_Resize(object sender, System.EventArgs e)
		{
			// Shared Resize handler for both view panels, both properties panels and the front
			// page image; every one of them just raises OnZoomReset.
			SetZoom();
		}// panelPage1View_Resize
		#endregion
		#endregion
		#region cbTypeBlank
		/// <summary>
		/// Replaces the current blank with a fresh template of the chosen type and reattaches it
		/// with no page image; unknown values and empty selections do nothing.
		/// </summary>
		private void cbTypeBlank_SelectionChangeCommitted(object sender, System.EventArgs e)
		{
			TypeBlank typeBlank = cbTypeBlank.SelectedItem as TypeBlank;
			if (typeBlank == null)			
				return;

			
			switch (typeBlank.Value)
			{
				case (int)ETypeBlank.Notify: 
					AttachBlank(Templates.BuildNotifyBlank(),String.Empty);
					// The type is assigned after AttachBlank, so during attachment the combo box
					// is filled from the template's own type.
					this.customBlank.TypeBlank = ETypeBlank.Notify;
					break;
				case (int)ETypeBlank.Letter: 
					// The letter template is built with 2, so picking a letter gives a two-page
					// blank and the back tab is shown.
					AttachBlank(Templates.BuildEnvelopeBlank(2),String.Empty);
					this.customBlank.TypeBlank = ETypeBlank.Letter;
					break;
			}
		}// cbTypeBlank_SelectionChangeCommitted
		#endregion

		#region cbCountPages
		/// <summary>
		/// Заполняет comboBox типом бланка.
		/// </summary>
		/// <param name="type">Переменная типа ETypeBlank, перечисление доступных типов бланка.</param>
		void UpdateTypeBlank(ETypeBlank type)
		{
			// Заполняем Combobox значениями 
			cbTypeBlank.Items.Clear();
			TypeBlank tb;
			// Adds one TypeBlank for each code of ETypeBlank and selects the item whose Value
			// equals the requested type; if none matches, nothing is selected.
			foreach (string s in CodeAndDescriptionAttribute.GetCodes(typeof(ETypeBlank)))
			{
				tb = new TypeBlank(s);
				cbTypeBlank.Items.Add(tb);
				if (tb.Value == (int)type)
				{
					cbTypeBlank.SelectedItem = tb;
				}
			}
		}// UpdateTypeBlank

		/// <summary>
		/// Обработчик события cbCountPages_SelectionChanged - обновляет интерфейс при выборе количества страниц.
		/// </summary>
		/// <param name="sender">Инициализатор.</param>
		/// <param name="e">Аргументы.</param>
		private void cbCountPages_SelectionChangeCommitted(object sender, System.EventArgs e)
		{
			if (cbCountPages.SelectedItem == null)
				return;
			// The items are the ints 1 and 2 added by UpdateCountPages, so the unboxing cast
			// matches them.
			int pages = (int)cbCountPages.SelectedItem;			
			this.UpdateSinglePage(pages);			
		}// cbCountPages_SelectionChangeCommitted
		#endregion
		#endregion
		#region Updaters
		#region Count Pages
		/// <summary>
		/// Устанавливат колличество страниц пользователю.
		/// </summary>
		/// <param name="count_pages">Количество страниц.</param>
		private void UpdateSinglePage(int count_pages)
		{
			bool addPage = false;
			// Detaching the back tab from the TabControl hides it, and setting the parent back
			// shows it again.
			tabPage2.Parent = count_pages == 2 ? tabControl1 : null;
			// Example: a one-page blank and a choice of 2 pages adds a page, while a two-page
			// blank and a choice of 1 removes page index 1.
			if(count_pages == 2 && customBlank.Pages.Count == 1)
			{
				// If the back View still holds a page of this same blank, that page object is
				// re-added, which brings back the back side removed earlier along with its fields.
				IPageSpecification cbp = customBlankView2.CurrentBlank == customBlank ? customBlankView2.CurrentPage : null;
				if(cbp == null)
				{
					// No earlier page exists, so a template page for the blank's type is created
					// and the back controls must be bound to it afterwards.
					addPage = true;
					if (customBlank.TypeBlank == ETypeBlank.Letter)
						cbp = Templates.GetEnvelopePage();
					else
					if (customBlank.TypeBlank == ETypeBlank.Notify)
						cbp = 	Templates.GetNotifyPage();
				}
				customBlank.Pages.Add(cbp);
				// A restored page keeps its existing View binding, so only a newly created page
				// needs UpdateControl.
				if(addPage)
					UpdateControl(1,String.Empty);
			}
			else
				if(count_pages == 1 && customBlank.Pages.Count == 2)
					customBlank.Pages.RemoveAt(1);
		}// UpdateSinglePage

		/// <summary>
		/// Обновляет интерфейс для выбора количества страниц.
		/// </summary>
		/// <param name="current_pages">Текущее количество страниц.</param>
		private void UpdateCountPages(int current_pages)
		{
			// Заполняем Combobox значениями 
			cbCountPages.Items.Clear();
			// Offers exactly 1 and 2 pages and selects the current count; any other count leaves
			// nothing selected.
			for (int i=1; i<=2; ++i)
			{
				cbCountPages.Items.Add(i);
				if (current_pages == i)
				{
					cbCountPages.SelectedItem = i;
				}
			}
		}// UpdateCountPages
		#endregion

		#endregion

		#endregion

		#endregion
		
		#region Static Fields
		/// <summary>
		/// Логгер.
		/// </summary>
		protected static ILog log = LogManager.GetLogger(typeof(BlankEditor));
		#endregion
	}// BlankEditor
}// GALRIRIX.PrintEnvelope.CustomBlank.UI
