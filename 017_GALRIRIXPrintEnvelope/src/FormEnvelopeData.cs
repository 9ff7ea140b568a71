/*
 * Edits the sender, recipient and notification-return data printed on an envelope, as a modal
 * dialog over a Data object. The constructor copies the caller's Data into editData, Load fills
 * the controls from data, and edits stay in the text boxes and editData until OK or Apply runs
 * ApplyChanges. ApplyChanges writes everything back into data, saves the sender and recipient
 * fields to Settings, disables Apply and raises ChangeEvent. Address-type links pick a contact
 * from a contact list and refill the address and index boxes. Layout is adjusted at run time: type
 * rows are hidden when a side has no contacts, and the notification group and the fields below it
 * move when the other-address check box changes.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace GALRIRIX.PrintEnvelope
{
	public class FormEnvelopeData : Form
	{
		public delegate void ChangeHandler();

		internal Button btnCancel;

		internal Button btnOK;

		private Container components;

		private Button btnApply;

		internal TextBox txtFromName;

		internal TextBox txtFromAddr;

		internal TextBox txtFromIndex;

		internal Label lOtKogo;

		internal Label lOtkuda;

		internal Label Label3;

		internal Label Label9;

		internal TextBox txtToName;

		internal TextBox txtToIndex;

		internal TextBox txtToAddr;

		internal Label lIndexMestaNaznachenia;

		internal Label lKuda;

		internal Label Label5;

		internal Label lKomu;

		private TextBox txtNote;

		internal Label lUseFrom;

		internal Label lUseFromPostfix;

		internal Label label15;

		internal Label label20;

		internal Label label21;

		internal Label lUseToPostfix;

		internal Label lUseTo;

		internal Label lUseNotifyPostfix;

		internal Label lUseNotify;

		private GroupBox gbFrom;

		private CheckBox cbOtherAddrNotify;

		private LinkLabel lnkImageArrowFrom;

		private LinkLabel lnkAddrTypeFrom;

		private LinkLabel lnkClearFrom;

		private GroupBox gbTo;

		private LinkLabel lnkImageArrowTo;

		private LinkLabel lnkAddrTypeTo;

		private LinkLabel lnkClearTo;

		private GroupBox gbNotify;

		private LinkLabel lnkImageArrowNotify;

		private LinkLabel lnkAddrTypeNotify;

		internal TextBox txtAddrNotify;

		private LinkLabel lnkClearNotify;

		private Label lbAddrFrom;

		private Label lbAddrTo;

		private Label lbAddrNotify;

		private LinkLabel lnkSwapToFrom;

		internal TextBox txtIndexNotify;

		/// <summary>
		/// The caller's object; only ApplyChanges writes to it, so closing without OK or Apply
		/// leaves it as it was.
		/// </summary>
		private Data data;

		/// <summary>
		/// Working copy built by CopyData; swaps, clears and the extra-fields dialog change it, and
		/// ApplyChanges copies it back into data.
		/// </summary>
		private Data editData;

		internal Label lNote;

		private Label lNumber;

		private TextBox txtNumber;

		private Label lblToPhone;

		private TextBox txtToPhone;

		private TextBox txtFromPhone;

		private Label lblFromPhone;

		public static bool isNotify;

		/// <summary>
		/// When true, Load places the dialog relative to its owner, so Owner must be set before the
		/// dialog is shown.
		/// </summary>
		public bool correctLocationOfFormOnLoad = true;

		public bool isCustomBlankEnvelope;

		private TextBox txtPostOfficeName;

		private Label lPostOfficeName;

		public bool isCustomBlankNotification;

		private LinkLabel lnkAdditionalFields;

		private LinkLabel lnkInfoSender;

		private LinkLabel lnkInfoReceiver;

		/// <summary>
		/// Backing delegate for ChangeEvent; null while nobody is subscribed.
		/// </summary>
		private ChangeHandler changeHandler;

		/// <summary>
		/// Set during lnkSwapToFrom_Click so that changing link texts does not start the contact
		/// lookup in lnkAddrType_TextChanged, which would overwrite the swapped boxes.
		/// </summary>
		private bool isSwapping;

		/// <summary>
		/// Holds the helper from the latest address-type click; each click replaces it.
		/// </summary>
		private PopupMenuHelper popupMenuHelper;

		public FormEnvelopeData(Data d)
		{
			this.data = d;
			// editData is built before the controls, so the handlers that read it find it set.
			this.CopyData();
			this.InitializeComponent();
			// Each info link is shown only if the matching subject form exists; visibility stays
			// with the link when SwapLinks moves it.
			this.lnkInfoSender.Visible = (this.data.FromSubjectForm != null);
			this.lnkInfoReceiver.Visible = (this.data.ToSubjectForm != null);
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && this.components != null)
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Builds the sender, recipient and notification group boxes and the fields below them at
		/// designer coordinates. LoadData, the Hide methods and UpdateNotifyLayout move and resize
		/// controls relative to these positions, so changing them here shifts those results.
		/// </summary>
		private void InitializeComponent()
		{
			ComponentResourceManager componentResourceManager = new ComponentResourceManager(typeof(FormEnvelopeData));
			this.btnCancel = new Button();
			this.btnOK = new Button();
			this.btnApply = new Button();
			this.gbFrom = new GroupBox();
			this.txtFromPhone = new TextBox();
			this.lblFromPhone = new Label();
			this.cbOtherAddrNotify = new CheckBox();
			this.lnkImageArrowFrom = new LinkLabel();
			this.lUseFromPostfix = new Label();
			this.lnkAddrTypeFrom = new LinkLabel();
			this.lUseFrom = new Label();
			this.lnkClearFrom = new LinkLabel();
			this.lbAddrFrom = new Label();
			this.txtFromName = new TextBox();
			this.txtFromAddr = new TextBox();
			this.txtFromIndex = new TextBox();
			this.lOtKogo = new Label();
			this.lOtkuda = new Label();
			this.Label3 = new Label();
			this.Label9 = new Label();
			this.gbTo = new GroupBox();
			this.txtToPhone = new TextBox();
			this.lblToPhone = new Label();
			this.lnkImageArrowTo = new LinkLabel();
			this.lUseToPostfix = new Label();
			this.lnkAddrTypeTo = new LinkLabel();
			this.lUseTo = new Label();
			this.txtToName = new TextBox();
			this.txtToIndex = new TextBox();
			this.txtToAddr = new TextBox();
			this.lIndexMestaNaznachenia = new Label();
			this.lKuda = new Label();
			this.Label5 = new Label();
			this.lKomu = new Label();
			this.lbAddrTo = new Label();
			this.lnkClearTo = new LinkLabel();
			this.gbNotify = new GroupBox();
			this.lnkImageArrowNotify = new LinkLabel();
			this.lUseNotifyPostfix = new Label();
			this.lnkAddrTypeNotify = new LinkLabel();
			this.lUseNotify = new Label();
			this.txtIndexNotify = new TextBox();
			this.txtAddrNotify = new TextBox();
			this.label15 = new Label();
			this.label20 = new Label();
			this.label21 = new Label();
			this.lnkClearNotify = new LinkLabel();
			this.lbAddrNotify = new Label();
			this.txtNote = new TextBox();
			this.lNote = new Label();
			this.lnkSwapToFrom = new LinkLabel();
			this.lNumber = new Label();
			this.txtNumber = new TextBox();
			this.txtPostOfficeName = new TextBox();
			this.lPostOfficeName = new Label();
			this.lnkAdditionalFields = new LinkLabel();
			this.lnkInfoSender = new LinkLabel();
			this.lnkInfoReceiver = new LinkLabel();
			this.gbFrom.SuspendLayout();
			this.gbTo.SuspendLayout();
			this.gbNotify.SuspendLayout();
			base.SuspendLayout();
			this.btnCancel.DialogResult = DialogResult.Cancel;
			this.btnCancel.FlatStyle = FlatStyle.System;
			this.btnCancel.Location = new Point(485, 542);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new Size(75, 23);
			this.btnCancel.TabIndex = 38;
			this.btnCancel.Text = "Отмена";
			this.btnOK.DialogResult = DialogResult.OK;
			this.btnOK.FlatStyle = FlatStyle.System;
			this.btnOK.Location = new Point(405, 542);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new Size(75, 23);
			this.btnOK.TabIndex = 2;
			this.btnOK.Text = "ОК";
			this.btnOK.Click += new EventHandler(this.btnOK_Click);
			this.btnApply.FlatStyle = FlatStyle.System;
			this.btnApply.Location = new Point(565, 542);
			this.btnApply.Name = "btnApply";
			this.btnApply.Size = new Size(75, 23);
			this.btnApply.TabIndex = 39;
			this.btnApply.Text = "Применить";
			this.btnApply.Click += new EventHandler(this.btnApply_Click);
			this.gbFrom.Controls.Add(this.lnkInfoSender);
			this.gbFrom.Controls.Add(this.txtFromPhone);
			this.gbFrom.Controls.Add(this.lblFromPhone);
			this.gbFrom.Controls.Add(this.cbOtherAddrNotify);
			this.gbFrom.Controls.Add(this.lnkImageArrowFrom);
			this.gbFrom.Controls.Add(this.lUseFromPostfix);
			this.gbFrom.Controls.Add(this.lnkAddrTypeFrom);
			this.gbFrom.Controls.Add(this.lUseFrom);
			this.gbFrom.Controls.Add(this.lnkClearFrom);
			this.gbFrom.Controls.Add(this.lbAddrFrom);
			this.gbFrom.Controls.Add(this.txtFromName);
			this.gbFrom.Controls.Add(this.txtFromAddr);
			this.gbFrom.Controls.Add(this.txtFromIndex);
			this.gbFrom.Controls.Add(this.lOtKogo);
			this.gbFrom.Controls.Add(this.lOtkuda);
			this.gbFrom.Controls.Add(this.Label3);
			this.gbFrom.Controls.Add(this.Label9);
			this.gbFrom.Location = new Point(12, 4);
			this.gbFrom.Name = "gbFrom";
			this.gbFrom.Size = new Size(632, 160);
			this.gbFrom.TabIndex = 49;
			this.gbFrom.TabStop = false;
			this.txtFromPhone.Location = new Point(360, 108);
			this.txtFromPhone.Name = "txtFromPhone";
			this.txtFromPhone.Size = new Size(108, 21);
			this.txtFromPhone.TabIndex = 61;
			this.txtFromPhone.TextChanged += new EventHandler(this.Control_TextChanged);
			this.lblFromPhone.Location = new Point(300, 108);
			this.lblFromPhone.Name = "lblFromPhone";
			this.lblFromPhone.Size = new Size(56, 21);
			this.lblFromPhone.TabIndex = 60;
			this.lblFromPhone.Text = "Телефон:";
			this.lblFromPhone.TextAlign = ContentAlignment.MiddleLeft;
			this.cbOtherAddrNotify.Location = new Point(92, 136);
			this.cbOtherAddrNotify.Name = "cbOtherAddrNotify";
			this.cbOtherAddrNotify.Size = new Size(276, 20);
			this.cbOtherAddrNotify.TabIndex = 59;
			this.cbOtherAddrNotify.Text = "Использовать другой адрес для уведомления";
			this.cbOtherAddrNotify.CheckedChanged += new EventHandler(this.cbOtherAddrNotify_CheckedChanged);
			this.lnkImageArrowFrom.Image = (Image)componentResourceManager.GetObject("lnkImageArrowFrom.Image");
			this.lnkImageArrowFrom.LinkBehavior = LinkBehavior.NeverUnderline;
			this.lnkImageArrowFrom.Location = new Point(236, 49);
			this.lnkImageArrowFrom.Name = "lnkImageArrowFrom";
			this.lnkImageArrowFrom.Size = new Size(8, 17);
			this.lnkImageArrowFrom.TabIndex = 58;
			this.lnkImageArrowFrom.Click += new EventHandler(this.lnkAddrTypeFrom_Click);
			this.lUseFromPostfix.AutoSize = true;
			this.lUseFromPostfix.Location = new Point(247, 48);
			this.lUseFromPostfix.Name = "lUseFromPostfix";
			this.lUseFromPostfix.Size = new Size(108, 13);
			this.lUseFromPostfix.TabIndex = 57;
			this.lUseFromPostfix.Text = " адрес контрагента";
			this.lUseFromPostfix.TextAlign = ContentAlignment.MiddleLeft;
			this.lnkAddrTypeFrom.AutoSize = true;
			this.lnkAddrTypeFrom.Location = new Point(164, 49);
			this.lnkAddrTypeFrom.Name = "lnkAddrTypeFrom";
			this.lnkAddrTypeFrom.Size = new Size(76, 13);
			this.lnkAddrTypeFrom.TabIndex = 56;
			this.lnkAddrTypeFrom.TabStop = true;
			this.lnkAddrTypeFrom.Text = "юридический";
			this.lnkAddrTypeFrom.TextChanged += new EventHandler(this.lnkAddrType_TextChanged);
			this.lnkAddrTypeFrom.Paint += new PaintEventHandler(this.lnkAddrTypeFrom_Paint);
			this.lnkAddrTypeFrom.Click += new EventHandler(this.lnkAddrTypeFrom_Click);
			this.lUseFrom.AutoSize = true;
			this.lUseFrom.Location = new Point(90, 48);
			this.lUseFrom.Name = "lUseFrom";
			this.lUseFrom.Size = new Size(81, 13);
			this.lUseFrom.TabIndex = 55;
			this.lUseFrom.Text = "Использовать ";
			this.lUseFrom.TextAlign = ContentAlignment.MiddleLeft;
			this.lnkClearFrom.AutoSize = true;
			this.lnkClearFrom.Location = new Point(563, 108);
			this.lnkClearFrom.Name = "lnkClearFrom";
			this.lnkClearFrom.Size = new Size(56, 13);
			this.lnkClearFrom.TabIndex = 54;
			this.lnkClearFrom.TabStop = true;
			this.lnkClearFrom.Text = "Очистить";
			this.lnkClearFrom.Click += new EventHandler(this.lnkClearFrom_Click);
			this.lbAddrFrom.AutoSize = true;
			this.lbAddrFrom.Font = new Font("Tahoma", 8.25f, FontStyle.Bold, GraphicsUnit.Point, 204);
			this.lbAddrFrom.Location = new Point(8, -1);
			this.lbAddrFrom.Name = "lbAddrFrom";
			this.lbAddrFrom.Size = new Size(137, 13);
			this.lbAddrFrom.TabIndex = 53;
			this.lbAddrFrom.Text = "Данные отправителя ";
			this.txtFromName.Location = new Point(92, 22);
			this.txtFromName.Name = "txtFromName";
			this.txtFromName.Size = new Size(524, 21);
			this.txtFromName.TabIndex = 47;
			this.txtFromName.TextChanged += new EventHandler(this.Control_TextChanged);
			this.txtFromAddr.AcceptsReturn = true;
			this.txtFromAddr.Location = new Point(92, 68);
			this.txtFromAddr.Multiline = true;
			this.txtFromAddr.Name = "txtFromAddr";
			this.txtFromAddr.ScrollBars = ScrollBars.Vertical;
			this.txtFromAddr.Size = new Size(524, 35);
			this.txtFromAddr.TabIndex = 49;
			this.txtFromAddr.TextChanged += new EventHandler(this.Control_TextChanged);
			this.txtFromIndex.Location = new Point(92, 108);
			this.txtFromIndex.MaxLength = 6;
			this.txtFromIndex.Name = "txtFromIndex";
			this.txtFromIndex.Size = new Size(52, 21);
			this.txtFromIndex.TabIndex = 51;
			this.txtFromIndex.TextChanged += new EventHandler(this.Control_TextChanged);
			this.lOtKogo.Location = new Point(15, 22);
			this.lOtKogo.Name = "lOtKogo";
			this.lOtKogo.Size = new Size(48, 21);
			this.lOtKogo.TabIndex = 46;
			this.lOtKogo.Text = "От кого:";
			this.lOtKogo.TextAlign = ContentAlignment.MiddleLeft;
			this.lOtkuda.Location = new Point(15, 68);
			this.lOtkuda.Name = "lOtkuda";
			this.lOtkuda.Size = new Size(45, 17);
			this.lOtkuda.TabIndex = 48;
			this.lOtkuda.Text = "Откуда:";
			this.Label3.Location = new Point(15, 108);
			this.Label3.Name = "Label3";
			this.Label3.Size = new Size(45, 21);
			this.Label3.TabIndex = 50;
			this.Label3.Text = "Индекс:";
			this.Label3.TextAlign = ContentAlignment.MiddleLeft;
			this.Label9.ForeColor = SystemColors.GrayText;
			this.Label9.Location = new Point(148, 108);
			this.Label9.Name = "Label9";
			this.Label9.Size = new Size(145, 21);
			this.Label9.TabIndex = 45;
			this.Label9.Text = "Индекс места отправления";
			this.Label9.TextAlign = ContentAlignment.MiddleLeft;
			this.gbTo.Controls.Add(this.lnkInfoReceiver);
			this.gbTo.Controls.Add(this.txtToPhone);
			this.gbTo.Controls.Add(this.lblToPhone);
			this.gbTo.Controls.Add(this.lnkImageArrowTo);
			this.gbTo.Controls.Add(this.lUseToPostfix);
			this.gbTo.Controls.Add(this.lnkAddrTypeTo);
			this.gbTo.Controls.Add(this.lUseTo);
			this.gbTo.Controls.Add(this.txtToName);
			this.gbTo.Controls.Add(this.txtToIndex);
			this.gbTo.Controls.Add(this.txtToAddr);
			this.gbTo.Controls.Add(this.lIndexMestaNaznachenia);
			this.gbTo.Controls.Add(this.lKuda);
			this.gbTo.Controls.Add(this.Label5);
			this.gbTo.Controls.Add(this.lKomu);
			this.gbTo.Controls.Add(this.lbAddrTo);
			this.gbTo.Controls.Add(this.lnkClearTo);
			this.gbTo.Location = new Point(12, 172);
			this.gbTo.Name = "gbTo";
			this.gbTo.Size = new Size(632, 151);
			this.gbTo.TabIndex = 50;
			this.gbTo.TabStop = false;
			this.txtToPhone.Location = new Point(360, 108);
			this.txtToPhone.Name = "txtToPhone";
			this.txtToPhone.Size = new Size(108, 21);
			this.txtToPhone.TabIndex = 64;
			this.txtToPhone.TextChanged += new EventHandler(this.Control_TextChanged);
			this.lblToPhone.Location = new Point(300, 108);
			this.lblToPhone.Name = "lblToPhone";
			this.lblToPhone.Size = new Size(57, 21);
			this.lblToPhone.TabIndex = 63;
			this.lblToPhone.Text = "Телефон:";
			this.lblToPhone.TextAlign = ContentAlignment.MiddleLeft;
			this.lnkImageArrowTo.Image = (Image)componentResourceManager.GetObject("lnkImageArrowTo.Image");
			this.lnkImageArrowTo.LinkBehavior = LinkBehavior.NeverUnderline;
			this.lnkImageArrowTo.Location = new Point(236, 49);
			this.lnkImageArrowTo.Name = "lnkImageArrowTo";
			this.lnkImageArrowTo.Size = new Size(8, 17);
			this.lnkImageArrowTo.TabIndex = 62;
			this.lnkImageArrowTo.Click += new EventHandler(this.lnkAddrTypeTo_Click);
			this.lUseToPostfix.AutoSize = true;
			this.lUseToPostfix.Location = new Point(247, 48);
			this.lUseToPostfix.Name = "lUseToPostfix";
			this.lUseToPostfix.Size = new Size(108, 13);
			this.lUseToPostfix.TabIndex = 61;
			this.lUseToPostfix.Text = " адрес контрагента";
			this.lUseToPostfix.TextAlign = ContentAlignment.MiddleLeft;
			this.lnkAddrTypeTo.AutoSize = true;
			this.lnkAddrTypeTo.Location = new Point(164, 49);
			this.lnkAddrTypeTo.Name = "lnkAddrTypeTo";
			this.lnkAddrTypeTo.Size = new Size(76, 13);
			this.lnkAddrTypeTo.TabIndex = 60;
			this.lnkAddrTypeTo.TabStop = true;
			this.lnkAddrTypeTo.Text = "юридический";
			this.lnkAddrTypeTo.TextChanged += new EventHandler(this.lnkAddrType_TextChanged);
			this.lnkAddrTypeTo.Paint += new PaintEventHandler(this.lnkAddrTypeTo_Paint);
			this.lnkAddrTypeTo.Click += new EventHandler(this.lnkAddrTypeTo_Click);
			this.lUseTo.AutoSize = true;
			this.lUseTo.Location = new Point(90, 48);
			this.lUseTo.Name = "lUseTo";
			this.lUseTo.Size = new Size(81, 13);
			this.lUseTo.TabIndex = 59;
			this.lUseTo.Text = "Использовать ";
			this.lUseTo.TextAlign = ContentAlignment.MiddleLeft;
			this.txtToName.AcceptsReturn = true;
			this.txtToName.Location = new Point(92, 22);
			this.txtToName.Name = "txtToName";
			this.txtToName.Size = new Size(524, 21);
			this.txtToName.TabIndex = 49;
			this.txtToName.TextChanged += new EventHandler(this.Control_TextChanged);
			this.txtToIndex.Location = new Point(92, 108);
			this.txtToIndex.MaxLength = 6;
			this.txtToIndex.Name = "txtToIndex";
			this.txtToIndex.Size = new Size(52, 21);
			this.txtToIndex.TabIndex = 53;
			this.txtToIndex.TextChanged += new EventHandler(this.Control_TextChanged);
			this.txtToAddr.AcceptsReturn = true;
			this.txtToAddr.Location = new Point(92, 68);
			this.txtToAddr.Multiline = true;
			this.txtToAddr.Name = "txtToAddr";
			this.txtToAddr.ScrollBars = ScrollBars.Vertical;
			this.txtToAddr.Size = new Size(524, 35);
			this.txtToAddr.TabIndex = 51;
			this.txtToAddr.TextChanged += new EventHandler(this.Control_TextChanged);
			this.lIndexMestaNaznachenia.AutoSize = true;
			this.lIndexMestaNaznachenia.ForeColor = SystemColors.GrayText;
			this.lIndexMestaNaznachenia.Location = new Point(148, 110);
			this.lIndexMestaNaznachenia.Name = "lIndexMestaNaznachenia";
			this.lIndexMestaNaznachenia.Size = new Size(138, 13);
			this.lIndexMestaNaznachenia.TabIndex = 54;
			this.lIndexMestaNaznachenia.Text = "Индекс места назначения";
			this.lKuda.Location = new Point(15, 68);
			this.lKuda.Name = "lKuda";
			this.lKuda.Size = new Size(33, 17);
			this.lKuda.TabIndex = 50;
			this.lKuda.Text = "Куда:";
			this.Label5.Location = new Point(15, 108);
			this.Label5.Name = "Label5";
			this.Label5.Size = new Size(45, 21);
			this.Label5.TabIndex = 52;
			this.Label5.Text = "Индекс:";
			this.Label5.TextAlign = ContentAlignment.MiddleLeft;
			this.lKomu.Location = new Point(15, 22);
			this.lKomu.Name = "lKomu";
			this.lKomu.Size = new Size(34, 17);
			this.lKomu.TabIndex = 48;
			this.lKomu.Text = "Кому:";
			this.lbAddrTo.AutoSize = true;
			this.lbAddrTo.Font = new Font("Tahoma", 8.25f, FontStyle.Bold, GraphicsUnit.Point, 204);
			this.lbAddrTo.Location = new Point(8, -1);
			this.lbAddrTo.Name = "lbAddrTo";
			this.lbAddrTo.Size = new Size(131, 13);
			this.lbAddrTo.TabIndex = 51;
			this.lbAddrTo.Text = "Данные получателя ";
			this.lnkClearTo.AutoSize = true;
			this.lnkClearTo.Location = new Point(563, 112);
			this.lnkClearTo.Name = "lnkClearTo";
			this.lnkClearTo.Size = new Size(56, 13);
			this.lnkClearTo.TabIndex = 55;
			this.lnkClearTo.TabStop = true;
			this.lnkClearTo.Text = "Очистить";
			this.lnkClearTo.Click += new EventHandler(this.lnkClearTo_Click);
			this.gbNotify.Controls.Add(this.lnkImageArrowNotify);
			this.gbNotify.Controls.Add(this.lUseNotifyPostfix);
			this.gbNotify.Controls.Add(this.lnkAddrTypeNotify);
			this.gbNotify.Controls.Add(this.lUseNotify);
			this.gbNotify.Controls.Add(this.txtIndexNotify);
			this.gbNotify.Controls.Add(this.txtAddrNotify);
			this.gbNotify.Controls.Add(this.label15);
			this.gbNotify.Controls.Add(this.label20);
			this.gbNotify.Controls.Add(this.label21);
			this.gbNotify.Controls.Add(this.lnkClearNotify);
			this.gbNotify.Controls.Add(this.lbAddrNotify);
			this.gbNotify.Location = new Point(12, 339);
			this.gbNotify.Name = "gbNotify";
			this.gbNotify.Size = new Size(632, 104);
			this.gbNotify.TabIndex = 51;
			this.gbNotify.TabStop = false;
			this.lnkImageArrowNotify.Image = (Image)componentResourceManager.GetObject("lnkImageArrowNotify.Image");
			this.lnkImageArrowNotify.LinkBehavior = LinkBehavior.NeverUnderline;
			this.lnkImageArrowNotify.Location = new Point(236, 17);
			this.lnkImageArrowNotify.Name = "lnkImageArrowNotify";
			this.lnkImageArrowNotify.Size = new Size(8, 17);
			this.lnkImageArrowNotify.TabIndex = 72;
			this.lnkImageArrowNotify.Click += new EventHandler(this.lnkAddrTypeNotify_Click);
			this.lUseNotifyPostfix.AutoSize = true;
			this.lUseNotifyPostfix.Location = new Point(247, 17);
			this.lUseNotifyPostfix.Name = "lUseNotifyPotfix";
			this.lUseNotifyPostfix.Size = new Size(108, 13);
			this.lUseNotifyPostfix.TabIndex = 71;
			this.lUseNotifyPostfix.Text = " адрес контрагента";
			this.lUseNotifyPostfix.TextAlign = ContentAlignment.MiddleLeft;
			this.lnkAddrTypeNotify.AutoSize = true;
			this.lnkAddrTypeNotify.Location = new Point(164, 17);
			this.lnkAddrTypeNotify.Name = "lnkAddrTypeNotify";
			this.lnkAddrTypeNotify.Size = new Size(76, 13);
			this.lnkAddrTypeNotify.TabIndex = 70;
			this.lnkAddrTypeNotify.TabStop = true;
			this.lnkAddrTypeNotify.Text = "юридический";
			this.lnkAddrTypeNotify.TextChanged += new EventHandler(this.lnkAddrType_TextChanged);
			this.lnkAddrTypeNotify.Paint += new PaintEventHandler(this.lnkAddrTypeNotify_Paint);
			this.lnkAddrTypeNotify.Click += new EventHandler(this.lnkAddrTypeNotify_Click);
			this.lUseNotify.AutoSize = true;
			this.lUseNotify.Location = new Point(90, 16);
			this.lUseNotify.Name = "lUseNotify";
			this.lUseNotify.Size = new Size(81, 13);
			this.lUseNotify.TabIndex = 69;
			this.lUseNotify.Text = "Использовать ";
			this.lUseNotify.TextAlign = ContentAlignment.MiddleLeft;
			this.txtIndexNotify.Location = new Point(92, 76);
			this.txtIndexNotify.MaxLength = 6;
			this.txtIndexNotify.Name = "txtIndexNotify";
			this.txtIndexNotify.Size = new Size(52, 21);
			this.txtIndexNotify.TabIndex = 66;
			this.txtIndexNotify.TextChanged += new EventHandler(this.Control_TextChanged);
			this.txtAddrNotify.AcceptsReturn = true;
			this.txtAddrNotify.Location = new Point(92, 36);
			this.txtAddrNotify.Multiline = true;
			this.txtAddrNotify.Name = "txtAddrNotify";
			this.txtAddrNotify.ScrollBars = ScrollBars.Vertical;
			this.txtAddrNotify.Size = new Size(524, 35);
			this.txtAddrNotify.TabIndex = 64;
			this.txtAddrNotify.TextChanged += new EventHandler(this.Control_TextChanged);
			this.label15.AutoSize = true;
			this.label15.ForeColor = SystemColors.GrayText;
			this.label15.Location = new Point(148, 80);
			this.label15.Name = "label15";
			this.label15.Size = new Size(138, 13);
			this.label15.TabIndex = 67;
			this.label15.Text = "Индекс места назначения";
			this.label20.Location = new Point(15, 36);
			this.label20.Name = "label20";
			this.label20.Size = new Size(33, 17);
			this.label20.TabIndex = 63;
			this.label20.Text = "Куда:";
			this.label21.Location = new Point(15, 76);
			this.label21.Name = "label21";
			this.label21.Size = new Size(45, 21);
			this.label21.TabIndex = 65;
			this.label21.Text = "Индекс:";
			this.label21.TextAlign = ContentAlignment.MiddleLeft;
			this.lnkClearNotify.AutoSize = true;
			this.lnkClearNotify.Location = new Point(563, 80);
			this.lnkClearNotify.Name = "lnkClearNotify";
			this.lnkClearNotify.Size = new Size(56, 13);
			this.lnkClearNotify.TabIndex = 68;
			this.lnkClearNotify.TabStop = true;
			this.lnkClearNotify.Text = "Очистить";
			this.lnkClearNotify.Click += new EventHandler(this.lnkClearNotify_Click);
			this.lbAddrNotify.AutoSize = true;
			this.lbAddrNotify.Font = new Font("Tahoma", 8.25f, FontStyle.Bold, GraphicsUnit.Point, 204);
			this.lbAddrNotify.Location = new Point(8, -1);
			this.lbAddrNotify.Name = "lbAddrNotify";
			this.lbAddrNotify.Size = new Size(216, 13);
			this.lbAddrNotify.TabIndex = 56;
			this.lbAddrNotify.Text = "Обратный адрес для уведомления ";
			this.txtNote.Location = new Point(104, 479);
			this.txtNote.Name = "txtNote";
			this.txtNote.Size = new Size(402, 21);
			this.txtNote.TabIndex = 37;
			this.txtNote.TextChanged += new EventHandler(this.Control_TextChanged);
			this.lNote.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
			this.lNote.Location = new Point(15, 479);
			this.lNote.Name = "lNote";
			this.lNote.Size = new Size(77, 21);
			this.lNote.TabIndex = 56;
			this.lNote.Text = "Доп. отметки:";
			this.lNote.TextAlign = ContentAlignment.MiddleLeft;
			this.lnkSwapToFrom.AutoSize = true;
			this.lnkSwapToFrom.Location = new Point(13, 546);
			this.lnkSwapToFrom.Name = "lnkSwapToFrom";
			this.lnkSwapToFrom.Size = new Size(241, 13);
			this.lnkSwapToFrom.TabIndex = 55;
			this.lnkSwapToFrom.TabStop = true;
			this.lnkSwapToFrom.Text = "Поменять местами отправителя и получателя";
			this.lnkSwapToFrom.Click += new EventHandler(this.lnkSwapToFrom_Click);
			this.lNumber.Location = new Point(15, 451);
			this.lNumber.Name = "lNumber";
			this.lNumber.Size = new Size(85, 21);
			this.lNumber.TabIndex = 57;
			this.lNumber.Text = "Исходящий №:";
			this.lNumber.TextAlign = ContentAlignment.MiddleLeft;
			this.txtNumber.Location = new Point(104, 451);
			this.txtNumber.Name = "txtNumber";
			this.txtNumber.Size = new Size(100, 21);
			this.txtNumber.TabIndex = 58;
			this.txtNumber.TextChanged += new EventHandler(this.txtNumber_TextChanged);
			this.txtPostOfficeName.Location = new Point(104, 507);
			this.txtPostOfficeName.Name = "txtPostOfficeName";
			this.txtPostOfficeName.Size = new Size(536, 21);
			this.txtPostOfficeName.TabIndex = 59;
			this.txtPostOfficeName.TextChanged += new EventHandler(this.txtPostOfficeName_TextChanged);
			this.lPostOfficeName.Location = new Point(15, 507);
			this.lPostOfficeName.Name = "lPostOfficeName";
			this.lPostOfficeName.Size = new Size(73, 23);
			this.lPostOfficeName.TabIndex = 60;
			this.lPostOfficeName.Text = "Почтамт:";
			this.lPostOfficeName.TextAlign = ContentAlignment.MiddleLeft;
			this.lnkAdditionalFields.AutoSize = true;
			this.lnkAdditionalFields.Location = new Point(512, 483);
			this.lnkAdditionalFields.Name = "lnkAdditionalFields";
			this.lnkAdditionalFields.Size = new Size(131, 13);
			this.lnkAdditionalFields.TabIndex = 61;
			this.lnkAdditionalFields.TabStop = true;
			this.lnkAdditionalFields.Text = "Дополнительные поля…";
			this.lnkAdditionalFields.LinkClicked += new LinkLabelLinkClickedEventHandler(this.lnkAdditionalFields_LinkClicked);
			this.lnkInfoSender.AutoSize = true;
			this.lnkInfoSender.Location = new Point(470, 139);
			this.lnkInfoSender.Name = "InfoSender";
			this.lnkInfoSender.Size = new Size(154, 13);
			this.lnkInfoSender.TabIndex = 62;
			this.lnkInfoSender.TabStop = true;
			this.lnkInfoSender.Text = "Информация об отправителе";
			this.lnkInfoSender.LinkClicked += new LinkLabelLinkClickedEventHandler(this.lnkInfoSender_LinkClicked);
			this.lnkInfoReceiver.AutoSize = true;
			this.lnkInfoReceiver.Location = new Point(470, 132);
			this.lnkInfoReceiver.Name = "InfoReceiver";
			this.lnkInfoReceiver.Size = new Size(142, 13);
			this.lnkInfoReceiver.TabIndex = 65;
			this.lnkInfoReceiver.TabStop = true;
			this.lnkInfoReceiver.Text = "Информация о получателе";
			this.lnkInfoReceiver.LinkClicked += new LinkLabelLinkClickedEventHandler(this.lnkInfoReceiver_LinkClicked);
			base.AcceptButton = this.btnOK;
			base.AutoScaleBaseSize = new Size(5, 14);
			base.CancelButton = this.btnCancel;
			base.ClientSize = new Size(654, 577);
			base.Controls.Add(this.lnkAdditionalFields);
			base.Controls.Add(this.lPostOfficeName);
			base.Controls.Add(this.txtPostOfficeName);
			base.Controls.Add(this.txtNumber);
			base.Controls.Add(this.lnkSwapToFrom);
			base.Controls.Add(this.txtNote);
			base.Controls.Add(this.lNumber);
			base.Controls.Add(this.lNote);
			base.Controls.Add(this.gbNotify);
			base.Controls.Add(this.gbTo);
			base.Controls.Add(this.gbFrom);
			base.Controls.Add(this.btnApply);
			base.Controls.Add(this.btnCancel);
			base.Controls.Add(this.btnOK);
			this.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
			base.FormBorderStyle = FormBorderStyle.FixedDialog;
			base.MaximizeBox = false;
			base.MinimizeBox = false;
			base.Name = "FormEnvelopeData";
			base.ShowInTaskbar = false;
			base.StartPosition = FormStartPosition.CenterParent;
			this.Text = "Данные для впечатывания в конверт";
			base.Load += new EventHandler(this.FormEnvelopeData_Load);
			this.gbFrom.ResumeLayout(false);
			this.gbFrom.PerformLayout();
			this.gbTo.ResumeLayout(false);
			this.gbTo.PerformLayout();
			this.gbNotify.ResumeLayout(false);
			this.gbNotify.PerformLayout();
			base.ResumeLayout(false);
			base.PerformLayout();
		}

		private void FormEnvelopeData_Load(object sender, EventArgs e)
		{
			if (this.correctLocationOfFormOnLoad)
			{
				// Example: an owner at Left 100 and Width 800 with this dialog 660 wide gives Left
				// = 100 + 800 - 40 - 660 = 200, and Top is 20 below the owner's top.
				base.Top = base.Owner.Top + 20;
				base.Left = base.Owner.Left + base.Owner.Width - 40 - base.Width;
			}
			this.LoadData();
		}

		/// <summary>
		/// Order matters: the type links are set first, which can fire lnkAddrType_TextChanged and
		/// fill the address boxes from the contact list; the boxes are then overwritten with the
		/// stored values from data, so saved text wins over the lookup.
		/// </summary>
		private void LoadData()
		{
			// With no sender contacts there is nothing to choose, so the type rows for sender and
			// notification are removed.
			if (this.data.AddressFrom.Count == 0)
			{
				this.HideFromAddressType();
			}
			else
			{
				this.lnkAddrTypeFrom.Text = this.data.FromTypeAddr;
				this.lnkAddrTypeNotify.Text = this.data.NotifyTypeFrom;
			}
			if (this.data.AddressTo.Count > 0)
			{
				this.lnkAddrTypeTo.Text = this.data.ToTypeAddr;
			}
			else
			{
				this.HideToAddressType();
			}
			// Ticking the box fires cbOtherAddrNotify_CheckedChanged, which runs
			// UpdateNotifyLayout; the else branch runs it directly, so exactly one layout pass
			// happens here.
			if (this.data.OtherAddrNotify)
			{
				this.cbOtherAddrNotify.Checked = true;
			}
			else
			{
				this.UpdateNotifyLayout();
			}
			this.txtFromName.Text = this.data.FromName;
			this.txtFromAddr.Text = this.data.FromAddr;
			this.txtFromIndex.Text = this.data.FromIndex;
			this.txtToName.Text = this.data.ToName;
			this.txtToAddr.Text = this.data.ToAddr;
			this.txtToIndex.Text = this.data.ToIndex;
			this.txtNote.Text = this.data.Note;
			this.txtNumber.Text = this.data.Number;
			this.txtPostOfficeName.Text = this.data.PostOfficeName;
			this.txtAddrNotify.Text = this.data.NotifyAddrFrom;
			this.txtIndexNotify.Text = this.data.NotifyIndexFrom;
			this.txtFromPhone.Text = this.data.FromPhone;
			this.txtToPhone.Text = this.data.ToPhone;
			// Each assignment above fires a handler that enables Apply, so it is switched off last
			// to show no pending edits.
			this.btnApply.Enabled = false;
		}

		/// <summary>
		/// Removes the recipient's type row and gives its space to the address box. With designer
		/// values lUseTo is at y 48 and txtToAddr at y 68 with height 35, so the box moves to 48
		/// and grows to 35 + 68 - 48 = 55.
		/// </summary>
		private void HideToAddressType()
		{
			this.lKuda.Location = new Point(this.lKuda.Location.X, this.lUseTo.Location.Y);
			// The height is computed before the box is moved, because it reads the old Y.
			this.txtToAddr.Size = new Size(this.txtToAddr.Size.Width, this.txtToAddr.Size.Height + this.txtToAddr.Location.Y - this.lUseTo.Location.Y);
			this.txtToAddr.Location = new Point(this.txtToAddr.Location.X, this.lUseTo.Location.Y);
			this.lUseToPostfix.Visible = (this.lUseTo.Visible = false);
			this.lnkAddrTypeTo.Visible = (this.lnkImageArrowTo.Visible = false);
		}

		/// <summary>
		/// Does the same for the sender, also hides the notification type row and the other-address
		/// check box, then closes the gap: with the 20 px check box, gbFrom shrinks from 160 to 140
		/// and gbTo moves from y 172 to 152. LoadData runs this before UpdateNotifyLayout, which
		/// then measures from the moved gbTo.
		/// </summary>
		private void HideFromAddressType()
		{
			this.lOtkuda.Location = new Point(this.lOtkuda.Location.X, this.lUseFrom.Location.Y);
			this.txtFromAddr.Size = new Size(this.txtFromAddr.Size.Width, this.txtFromAddr.Size.Height + this.txtFromAddr.Location.Y - this.lUseFrom.Location.Y);
			this.txtFromAddr.Location = new Point(this.txtFromAddr.Location.X, this.lUseFrom.Location.Y);
			// The notification address box moves to the top of its group and grows from 35 to 55,
			// taking the hidden type row's place.
			this.label20.Location = new Point(15, 16);
			this.txtAddrNotify.Location = new Point(92, 16);
			this.txtAddrNotify.Size = new Size(this.txtAddrNotify.Size.Width, 55);
			this.cbOtherAddrNotify.Visible = false;
			this.lUseNotifyPostfix.Visible = (this.lUseNotify.Visible = (this.lUseFrom.Visible = (this.lUseFromPostfix.Visible = false)));
			this.lnkAddrTypeFrom.Visible = (this.lnkImageArrowFrom.Visible = (this.lnkAddrTypeNotify.Visible = (this.lnkImageArrowNotify.Visible = false)));
			this.gbFrom.Size = new Size(this.gbFrom.Size.Width, this.gbFrom.Size.Height - this.cbOtherAddrNotify.Height);
			this.gbTo.Location = new Point(this.gbTo.Location.X, this.gbTo.Location.Y - this.cbOtherAddrNotify.Height);
		}

		/// <summary>
		/// A positive diff moves the point up, a negative one down; X is kept.
		/// </summary>
		private Point ShiftUp(Point p, int diff)
		{
			return new Point(p.X, p.Y - diff);
		}

		/// <summary>
		/// Shows gbNotify only when the box is ticked, puts it 4 px below gbTo, and shifts the
		/// lower fields and buttons so lNumber sits 8 px under the last visible group. The shift is
		/// measured from current positions, so a repeated call with the same state gives num 0.
		/// </summary>
		private void UpdateNotifyLayout()
		{
			bool visible = this.cbOtherAddrNotify.Checked;
			this.gbNotify.Visible = (this.lbAddrNotify.Visible = visible);
			this.gbNotify.Location = new Point(this.gbNotify.Location.X, this.gbTo.Location.Y + this.gbTo.Size.Height + 4);
			int num;
			if (visible)
			{
				// With designer values gbTo ends at 172 + 151 = 323, gbNotify moves to 327 and
				// ends at 431, so num = 451 - (431 + 8) = 12 and lNumber goes to 439.
				num = this.lNumber.Location.Y - (this.gbNotify.Location.Y + this.gbNotify.Size.Height + 8);
			}
			else
			{
				// Hidden: num = 451 - (323 + 8) = 120, so lNumber goes to 331; ticking the box
				// later gives 331 - 439 = -108 and moves everything back down.
				num = this.lNumber.Location.Y - (this.gbTo.Location.Y + this.gbTo.Size.Height + 8);
			}
			this.lNumber.Location = this.ShiftUp(this.lNumber.Location, num);
			this.txtNumber.Location = this.ShiftUp(this.txtNumber.Location, num);
			this.lNote.Location = this.ShiftUp(this.lNote.Location, num);
			this.txtNote.Location = this.ShiftUp(this.txtNote.Location, num);
			this.txtPostOfficeName.Location = this.ShiftUp(this.txtPostOfficeName.Location, num);
			this.lPostOfficeName.Location = this.ShiftUp(this.lPostOfficeName.Location, num);
			this.lnkAdditionalFields.Location = this.ShiftUp(this.lnkAdditionalFields.Location, num);
			// The form height changes by the same amount, keeping the margin under the buttons.
			this.Size = new Size(this.Width, this.Height - num);
			this.lnkSwapToFrom.Location = this.ShiftUp(this.lnkSwapToFrom.Location, num);
			this.btnOK.Location = this.ShiftUp(this.btnOK.Location, num);
			this.btnCancel.Location = this.ShiftUp(this.btnCancel.Location, num);
			this.btnApply.Location = this.ShiftUp(this.btnApply.Location, num);
		}

		/// <summary>
		/// btnOK carries DialogResult.OK, so the dialog closes after the changes are applied.
		/// </summary>
		private void btnOK_Click(object sender, EventArgs e)
		{
			this.ApplyChanges();
		}

		/// <summary>
		/// Stores only the sender and recipient name, address and index in the shared Settings
		/// instance and persists them; phones, notes and notification fields are not written there.
		/// </summary>
		private void SaveSettings()
		{
			Settings instance = Settings.GetInstance();
			instance.FromAddr = this.txtFromAddr.Text;
			instance.FromIndex = this.txtFromIndex.Text;
			instance.FromName = this.txtFromName.Text;
			instance.ToAddr = this.txtToAddr.Text;
			instance.ToIndex = this.txtToIndex.Text;
			instance.ToName = this.txtToName.Text;
			instance.SaveSettings();
		}

		/// <summary>
		/// Chained assignments write each value into both data and editData, so the working copy
		/// matches what was committed and later Apply runs start from it.
		/// </summary>
		private void ApplyChanges()
		{
			this.SaveSettings();
			this.data.FromName = (this.editData.FromName = this.txtFromName.Text);
			this.data.FromAddr = (this.editData.FromAddr = this.txtFromAddr.Text);
			this.data.FromIndex = (this.editData.FromIndex = this.txtFromIndex.Text);
			this.data.FromTypeAddr = (this.editData.FromTypeAddr = this.lnkAddrTypeFrom.Text);
			this.data.FromPhone = (this.editData.FromPhone = this.txtFromPhone.Text);
			this.data.ToName = (this.editData.ToName = this.txtToName.Text);
			this.data.ToAddr = (this.editData.ToAddr = this.txtToAddr.Text);
			this.data.ToIndex = (this.editData.ToIndex = this.txtToIndex.Text);
			this.data.ToTypeAddr = (this.editData.ToTypeAddr = this.lnkAddrTypeTo.Text);
			this.data.ToPhone = (this.editData.ToPhone = this.txtToPhone.Text);
			// Without a separate notification address, the notification fields take the sender's
			// address, index and type, and the notification boxes are updated to show them.
			if (this.cbOtherAddrNotify.Checked)
			{
				this.data.NotifyAddrFrom = (this.editData.NotifyAddrFrom = this.txtAddrNotify.Text);
				this.data.NotifyIndexFrom = (this.editData.NotifyIndexFrom = this.txtIndexNotify.Text);
				this.data.NotifyTypeFrom = (this.editData.NotifyTypeFrom = this.lnkAddrTypeNotify.Text);
			}
			else
			{
				this.data.NotifyAddrFrom = (this.editData.NotifyAddrFrom = (this.txtAddrNotify.Text = this.txtFromAddr.Text));
				this.data.NotifyIndexFrom = (this.editData.NotifyIndexFrom = (this.txtIndexNotify.Text = this.txtFromIndex.Text));
				// Changing this link text can fire lnkAddrType_TextChanged and refill the
				// notification boxes from the sender's contacts; data already holds the address
				// and index assigned just above.
				this.data.NotifyTypeFrom = (this.editData.NotifyTypeFrom = (this.lnkAddrTypeNotify.Text = this.lnkAddrTypeFrom.Text));
			}
			this.data.OtherAddrNotify = (this.editData.OtherAddrNotify = this.cbOtherAddrNotify.Checked);
			this.data.Note = (this.editData.Note = this.txtNote.Text);
			this.data.Number = (this.editData.Number = this.txtNumber.Text);
			this.data.PostOfficeName = (this.editData.PostOfficeName = this.txtPostOfficeName.Text);
			// The notification-to fields change only in editData, through a swap, so they are
			// copied one way into data.
			this.data.NotifyTypeTo = this.editData.NotifyTypeTo;
			this.data.NotifyAddrTo = this.editData.NotifyAddrTo;
			this.data.NotifyIndexTo = this.editData.NotifyIndexTo;
			// The caller's lists are emptied and refilled from editData, so a swap made in this
			// dialog reaches data only here; both lists hold the same contact objects.
			this.data.AddressFrom.Clear();
			this.data.AddressTo.Clear();
			this.data.AmountOfCOD = this.editData.AmountOfCOD;
			this.data.FeeForShipping = this.editData.FeeForShipping;
			this.data.PostalNumber = this.editData.PostalNumber;
			this.data.Price = this.editData.Price;
			this.data.SpecialNote = this.editData.SpecialNote;
			this.data.Weight = this.editData.Weight;
			this.CopyAddresses(this.editData.AddressFrom, this.data.AddressFrom);
			this.CopyAddresses(this.editData.AddressTo, this.data.AddressTo);
			// Runs last, so subscribers see data fully updated.
			this.OnChange();
		}

		public event ChangeHandler ChangeEvent
		{
			// Synchronized add and remove lock on this instance, so concurrent subscriptions do
			// not lose handlers.
			[MethodImpl(MethodImplOptions.Synchronized)]
			add
			{
				this.changeHandler = (ChangeHandler)Delegate.Combine(this.changeHandler, value);
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove
			{
				this.changeHandler = (ChangeHandler)Delegate.Remove(this.changeHandler, value);
			}
		}

		private void OnChange()
		{
			// data now matches the controls, so there is nothing left to apply.
			this.btnApply.Enabled = false;
			if (this.changeHandler != null)
			{
				this.changeHandler();
			}
		}

		/// <summary>
		/// Shared by most edit boxes: any text change marks the dialog as having unapplied edits.
		/// </summary>
		private void Control_TextChanged(object sender, EventArgs e)
		{
			this.btnApply.Enabled = true;
		}

		private void btnApply_Click(object sender, EventArgs e)
		{
			this.ApplyChanges();
		}

		/// <summary>
		/// Setting Text fires each box's TextChanged handler, which enables Apply.
		/// </summary>
		private void SwapText(TextBox txt1, TextBox txt2)
		{
			string text = txt1.Text;
			txt1.Text = txt2.Text;
			txt2.Text = text;
		}

		/// <summary>
		/// Called only while isSwapping is set; otherwise each assignment would refill address
		/// boxes from the contact lists.
		/// </summary>
		private void SwapText(LinkLabel lnk1, LinkLabel lnk2)
		{
			string text = lnk1.Text;
			lnk1.Text = lnk2.Text;
			lnk2.Text = text;
		}

		/// <summary>
		/// Contact lists are copied element by element into editData's own lists, so swapping them
		/// leaves data's lists alone until ApplyChanges; the contact objects themselves are shared.
		/// </summary>
		private void CopyData()
		{
			this.editData = new Data();
			this.editData.FromAddr = this.data.FromAddr;
			this.editData.FromIndex = this.data.FromIndex;
			this.editData.FromName = this.data.FromName;
			this.editData.FromTypeAddr = this.data.FromTypeAddr;
			this.editData.FromPhone = this.data.FromPhone;
			this.editData.ToAddr = this.data.ToAddr;
			this.editData.ToIndex = this.data.ToIndex;
			this.editData.ToName = this.data.ToName;
			this.editData.ToTypeAddr = this.data.ToTypeAddr;
			this.editData.ToPhone = this.data.ToPhone;
			this.editData.NotifyAddrFrom = this.data.NotifyAddrFrom;
			this.editData.NotifyIndexFrom = this.data.NotifyIndexFrom;
			this.editData.NotifyTypeFrom = this.data.NotifyTypeFrom;
			this.editData.NotifyAddrTo = this.data.NotifyAddrTo;
			this.editData.NotifyIndexTo = this.data.NotifyIndexTo;
			this.editData.NotifyTypeTo = this.data.NotifyTypeTo;
			this.editData.OtherAddrNotify = this.data.OtherAddrNotify;
			this.editData.Note = this.data.Note;
			this.editData.AmountOfCOD = this.data.AmountOfCOD;
			this.editData.FeeForShipping = this.data.FeeForShipping;
			this.editData.PostalNumber = this.data.PostalNumber;
			this.editData.Price = this.data.Price;
			this.editData.SpecialNote = this.data.SpecialNote;
			this.editData.Weight = this.data.Weight;
			this.CopyAddresses(this.data.AddressFrom, this.editData.AddressFrom);
			this.CopyAddresses(this.data.AddressTo, this.editData.AddressTo);
		}

		/// <summary>
		/// Exchanges sender and recipient in editData and in the controls. The lists go through a
		/// temporary list because CopyAddresses appends: From to temp, To to From, temp to To.
		/// </summary>
		private void lnkSwapToFrom_Click(object sender, EventArgs e)
		{
			this.isSwapping = true;
			IList list = new ArrayList();
			this.CopyAddresses(this.editData.AddressFrom, list);
			this.editData.AddressFrom.Clear();
			this.CopyAddresses(this.editData.AddressTo, this.editData.AddressFrom);
			this.editData.AddressTo.Clear();
			this.CopyAddresses(list, this.editData.AddressTo);
			this.SwapText(this.txtFromAddr, this.txtToAddr);
			this.SwapText(this.txtFromIndex, this.txtToIndex);
			this.SwapText(this.lnkAddrTypeFrom, this.lnkAddrTypeTo);
			this.SwapText(this.txtFromName, this.txtToName);
			this.SwapText(this.txtFromPhone, this.txtToPhone);
			this.SwapNotifyData();
			// The separate notification address is switched on only when its type and the sender's
			// type are both non-empty and differ. Changing Checked fires CheckedChanged, which
			// already relayouts, so the next call may find nothing to move.
			this.cbOtherAddrNotify.Checked = (this.editData.OtherAddrNotify = (this.lnkAddrTypeNotify.Text != this.lnkAddrTypeFrom.Text && this.lnkAddrTypeNotify.Text != string.Empty && this.lnkAddrTypeFrom.Text != string.Empty));
			this.UpdateNotifyLayout();
			// Cleared before SwapLinks, which touches only the info links and does not reach
			// lnkAddrType_TextChanged.
			this.isSwapping = false;
			this.SwapLinks(this.lnkInfoReceiver, this.lnkInfoSender);
		}

		/// <summary>
		/// Swaps position, parent group box and caption, but each link keeps its click handler. The
		/// link now in the sender group therefore opens data.ToSubjectForm, the party that became
		/// the sender, since data's subject forms are not swapped here.
		/// </summary>
		private void SwapLinks(LinkLabel lnk1, LinkLabel lnk2)
		{
			Point location = lnk1.Location;
			lnk1.Location = lnk2.Location;
			lnk2.Location = location;
			Control parent = lnk1.Parent;
			lnk1.Parent = lnk2.Parent;
			lnk2.Parent = parent;
			string text = lnk1.Text;
			lnk1.Text = lnk2.Text;
			lnk2.Text = text;
		}

		/// <summary>
		/// Exchanges the notification-from and notification-to type, address and index in editData.
		/// The link text is set to the to-type and then read back as the new from-type, which
		/// relies on isSwapping stopping the lookup. Only the from side is shown in the boxes.
		/// </summary>
		private void SwapNotifyData()
		{
			this.lnkAddrTypeNotify.Text = this.editData.NotifyTypeTo;
			this.editData.NotifyTypeTo = this.editData.NotifyTypeFrom;
			this.editData.NotifyTypeFrom = this.lnkAddrTypeNotify.Text;
			string notifyAddrFrom = this.editData.NotifyAddrFrom;
			this.editData.NotifyAddrFrom = this.editData.NotifyAddrTo;
			this.editData.NotifyAddrTo = notifyAddrFrom;
			notifyAddrFrom = this.editData.NotifyIndexFrom;
			this.editData.NotifyIndexFrom = this.editData.NotifyIndexTo;
			this.editData.NotifyIndexTo = notifyAddrFrom;
			this.txtAddrNotify.Text = this.editData.NotifyAddrFrom;
			this.txtIndexNotify.Text = this.editData.NotifyIndexFrom;
		}

		/// <summary>
		/// Appends without clearing the target, so callers clear it first; each item is cast to
		/// AddressContact, so any other type throws InvalidCastException.
		/// </summary>
		private void CopyAddresses(IList addressFrom, IList addressTo)
		{
			foreach (AddressContact addressContact in addressFrom)
			{
				addressTo.Add(addressContact);
			}
		}

		/// <summary>
		/// Clears the sender fields in the boxes and editData; the type link and contact list are
		/// kept, and the TextChanged handlers enable Apply.
		/// </summary>
		private void lnkClearFrom_Click(object sender, EventArgs e)
		{
			this.txtFromName.Text = (this.editData.FromName = string.Empty);
			this.txtFromAddr.Text = (this.editData.FromAddr = string.Empty);
			this.txtFromIndex.Text = (this.editData.FromIndex = string.Empty);
			this.txtFromPhone.Text = (this.editData.FromPhone = string.Empty);
		}

		private void lnkClearTo_Click(object sender, EventArgs e)
		{
			this.txtToName.Text = (this.editData.ToName = string.Empty);
			this.txtToAddr.Text = (this.editData.ToAddr = string.Empty);
			this.txtToIndex.Text = (this.editData.ToIndex = string.Empty);
			this.txtToPhone.Text = (this.editData.ToPhone = string.Empty);
		}

		private void lnkClearNotify_Click(object sender, EventArgs e)
		{
			// Only address and index are cleared; the notification type link keeps its text.
			this.txtAddrNotify.Text = (this.editData.NotifyAddrFrom = string.Empty);
			this.txtIndexNotify.Text = (this.editData.NotifyIndexFrom = string.Empty);
		}

		private void cbOtherAddrNotify_CheckedChanged(object sender, EventArgs e)
		{
			// Toggling the box relayouts the dialog and counts as an edit.
			this.UpdateNotifyLayout();
			this.Control_TextChanged(sender, e);
		}

		private void lnkAddrTypeFrom_Click(object sender, EventArgs e)
		{
			// The helper gets the sender's contact list and the type link; the menu point is 10 px
			// right of the link's left and just below it.
			this.popupMenuHelper = new PopupMenuHelper(this.editData.AddressFrom, this.lnkAddrTypeFrom);
			this.popupMenuHelper.ShowPopupMenu(base.PointToScreen(new Point(this.DisplayRectangle.X + this.lnkAddrTypeFrom.Location.X + 10, this.DisplayRectangle.Y + this.lnkAddrTypeFrom.Location.Y + this.lnkAddrTypeFrom.Height)));
		}

		private void lnkAddrTypeTo_Click(object sender, EventArgs e)
		{
			this.popupMenuHelper = new PopupMenuHelper(this.editData.AddressTo, this.lnkAddrTypeTo);
			this.popupMenuHelper.ShowPopupMenu(base.PointToScreen(new Point(this.DisplayRectangle.X + this.lnkAddrTypeTo.Location.X + 10, this.DisplayRectangle.Y + this.gbTo.Location.Y + this.lnkAddrTypeTo.Location.Y + this.lnkAddrTypeTo.Height)));
		}

		private void lnkAddrTypeNotify_Click(object sender, EventArgs e)
		{
			// Notification types are chosen from the sender's contact list, the same one used for
			// the sender address.
			this.popupMenuHelper = new PopupMenuHelper(this.editData.AddressFrom, this.lnkAddrTypeNotify);
			this.popupMenuHelper.ShowPopupMenu(base.PointToScreen(new Point(this.DisplayRectangle.X + this.lnkAddrTypeNotify.Location.X + 10, this.DisplayRectangle.Y + this.gbNotify.Location.Y + this.lnkAddrTypeNotify.Location.Y + this.lnkAddrTypeNotify.Height)));
		}

		/// <summary>
		/// Fills the address and index boxes of the side whose type link changed, from the first
		/// contact of that type; text typed afterwards stays until the type changes again.
		/// </summary>
		private void lnkAddrType_TextChanged(object sender, EventArgs e)
		{
			if (!this.isSwapping)
			{
				AddressContact addressContact = null;
				if (sender == this.lnkAddrTypeFrom)
				{
					addressContact = FormEnvelopeData.GetAddress(this.editData.AddressFrom, this.lnkAddrTypeFrom.Text);
					this.txtFromAddr.Text = addressContact.Address;
					this.txtFromIndex.Text = addressContact.Index;
				}
				else if (sender == this.lnkAddrTypeTo)
				{
					addressContact = FormEnvelopeData.GetAddress(this.editData.AddressTo, this.lnkAddrTypeTo.Text);
					this.txtToAddr.Text = addressContact.Address;
					this.txtToIndex.Text = addressContact.Index;
				}
				else if (sender == this.lnkAddrTypeNotify)
				{
					addressContact = FormEnvelopeData.GetAddress(this.editData.AddressFrom, this.lnkAddrTypeNotify.Text);
					this.txtAddrNotify.Text = addressContact.Address;
					this.txtIndexNotify.Text = addressContact.Index;
				}
			}
		}

		/// <summary>
		/// Linear search with ordinal, case-sensitive comparison; with duplicate types the first
		/// wins, and with no match or an empty list a new AddressContact is returned instead of
		/// null, so callers read its fields directly.
		/// </summary>
		public static AddressContact GetAddress(IList address, string type)
		{
			foreach (AddressContact addressContact in address)
			{
				if (type == addressContact.Type)
				{
					return addressContact;
				}
			}
			return new AddressContact();
		}

		/// <summary>
		/// The type link is AutoSize, so its width follows the chosen text; each repaint places the
		/// arrow and trailing label after it. Example: link at X 164 and 76 wide puts the arrow at
		/// 240 and, the arrow being 8 wide, the label at 248, on the lUseFrom row.
		/// </summary>
		private void lnkAddrTypeFrom_Paint(object sender, PaintEventArgs e)
		{
			int width = this.lnkAddrTypeFrom.Location.X + this.lnkAddrTypeFrom.Size.Width;
			this.lnkImageArrowFrom.Location = new Point(width, this.lUseFrom.Location.Y);
			this.lUseFromPostfix.Location = new Point(this.lnkImageArrowFrom.Location.X + this.lnkImageArrowFrom.Size.Width, this.lUseFrom.Location.Y);
		}

		private void lnkAddrTypeTo_Paint(object sender, PaintEventArgs e)
		{
			int width = this.lnkAddrTypeTo.Location.X + this.lnkAddrTypeTo.Size.Width;
			this.lnkImageArrowTo.Location = new Point(width, this.lUseTo.Location.Y);
			this.lUseToPostfix.Location = new Point(this.lnkImageArrowTo.Location.X + this.lnkImageArrowTo.Size.Width, this.lUseTo.Location.Y);
		}

		private void lnkAddrTypeNotify_Paint(object sender, PaintEventArgs e)
		{
			int width = this.lnkAddrTypeNotify.Location.X + this.lnkAddrTypeNotify.Size.Width;
			this.lnkImageArrowNotify.Location = new Point(width, this.lUseNotify.Location.Y);
			this.lUseNotifyPostfix.Location = new Point(this.lnkImageArrowNotify.Location.X + this.lnkImageArrowNotify.Size.Width, this.lUseNotify.Location.Y);
		}

		private void txtNumber_TextChanged(object sender, EventArgs e)
		{
			// Same effect as Control_TextChanged.
			this.btnApply.Enabled = true;
		}

		private void txtPostOfficeName_TextChanged(object sender, EventArgs e)
		{
			this.btnApply.Enabled = true;
		}

		/// <summary>
		/// The extra fields are loaded from editData, so edits accepted earlier are shown. Changes accepted
		/// in the sub-dialog only reach data when this dialog is applied.
		/// </summary>
		private void lnkAdditionalFields_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
		{
			PostLetterFields postLetterFields = new PostLetterFields();
			postLetterFields.AmountOfCOD = this.editData.AmountOfCOD;
			postLetterFields.FeeForShipping = this.editData.FeeForShipping;
			postLetterFields.PostalNumber = this.editData.PostalNumber;
			postLetterFields.Price = this.editData.Price;
			postLetterFields.SpecialNote = this.editData.SpecialNote;
			postLetterFields.Weight = this.editData.Weight;
			FormPostLetterFields formPostLetterFields = new FormPostLetterFields();
			formPostLetterFields.DataLoad(postLetterFields);
			// On Cancel editData keeps its previous values and Apply is left unchanged.
			if (formPostLetterFields.ShowDialog(this) == DialogResult.OK)
			{
				// DataSave writes the dialog's values into postLetterFields before they are copied
				// into editData.
				formPostLetterFields.DataSave(postLetterFields);
				this.editData.AmountOfCOD = postLetterFields.AmountOfCOD;
				this.editData.FeeForShipping = postLetterFields.FeeForShipping;
				this.editData.PostalNumber = postLetterFields.PostalNumber;
				this.editData.Price = postLetterFields.Price;
				this.editData.SpecialNote = postLetterFields.SpecialNote;
				this.editData.Weight = postLetterFields.Weight;
				this.btnApply.Enabled = true;
			}
		}

		private void lnkInfoSender_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
		{
			// Shown without an owner; the link is visible only when this form was present at
			// construction.
			this.data.FromSubjectForm.ShowDialog();
		}

		private void lnkInfoReceiver_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
		{
			this.data.ToSubjectForm.ShowDialog();
		}
	}
}
