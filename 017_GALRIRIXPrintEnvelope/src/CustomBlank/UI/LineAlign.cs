using System;
using System.Drawing;
using System.Windows.Forms;

namespace GALRIRIX.PrintEnvelope.CustomBlank.UI
{
	/// <summary>
	/// Потомок класса UserControl. Изменяет осевую линию адреса получателя.
	/// </summary>
	public class LineAlign : System.Windows.Forms.UserControl
	{
		#region Private Controls
		/// <summary>
		/// Имеется ли осевая линия.
		/// </summary>
		private System.Windows.Forms.CheckBox cbActive;
		
		/// <summary>
		/// Для задания координаты Y осевой.
		/// </summary>
		private System.Windows.Forms.NumericUpDown numY;

		/// <summary>
		/// Для задания координаьты X осевой.
		/// </summary>
		private System.Windows.Forms.NumericUpDown numX;

		/// <summary>
		/// Для задания длины осевой.
		/// </summary>
		private System.Windows.Forms.NumericUpDown numZ;
		#endregion

		#region Private Fiels
		/// <summary>
		/// Ссылка на класс, задающий координаты адреса получателя.
		/// </summary>
		private IFieldSpecification fieldSpecification = null;

		/// <summary>
		/// Ссылка на класс, задающий статистику осевой линии(координаты и длину).
		/// </summary>
		private ITextLineLocation textLineLocation = null;

		/// <summary>
		/// Обязательная переменная конструктора
		/// </summary>
		private System.ComponentModel.Container components = null;
		#endregion

		#region Constructors
		/// <summary>
		/// Конструктор класса. Связывает элемент с полем и его осевой линией и отображает её координаты.
		/// </summary>
		/// <param name="num">Номер, отображаемый в подписи флажка.</param>
		/// <param name="field">Класс, содержащий координаты почтового индекса.</param>
		/// <param name="location">Класс, содержащий координаты идльну той линии, которая нам требуется.</param>
		public LineAlign(int num, IFieldSpecification field, ITextLineLocation location)
		{
			// The designer wiring runs first, so every handler below is live before the fields are
			// assigned; the assignments must come before anything that can raise CheckedChanged or
			// ValueChanged.
			InitializeComponent();
			fieldSpecification = field;
			textLineLocation = location;
			// A post index line cannot be switched off: the box is forced on and hidden, and
			// cbActive_CheckedChanged keeps its length box disabled.
			if(fieldSpecification is PostIndexSpecification)
			{
				cbActive.Checked = true;
				cbActive.Visible = false;
			}// if			
			// The number is only the visible caption of the check box; it plays no part in which
			// line is edited.
			cbActive.Text = num.ToString();
			// Pushing the model into the controls raises ValueChanged, which writes the same
			// values back into textLineLocation; no revision opens because the boxes have no focus
			// yet.
			UpdateControl();
			// Подписка на событие обновления координат осевой линии.
			textLineLocation.OnChange +=new EventHandler(OnChangeLine);
		}
		#endregion

		#region Overrides
		/// <summary>
		/// Высвобождает необходимые ресурсы.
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
		}
		#endregion
		
		#region Component Designer generated code
		/// <summary>
		/// Требуемый метод для поддержки конструктора - не изменяйте 
		/// содержимое этого метода с помощью редактора кода.
		/// </summary>
		private void InitializeComponent()
		{
			this.cbActive = new System.Windows.Forms.CheckBox();
			this.numY = new System.Windows.Forms.NumericUpDown();
			this.numX = new System.Windows.Forms.NumericUpDown();
			this.numZ = new System.Windows.Forms.NumericUpDown();
			((System.ComponentModel.ISupportInitialize)(this.numY)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numX)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numZ)).BeginInit();
			this.SuspendLayout();
			// 
			// cbActive
			// 
			this.cbActive.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.cbActive.Location = new System.Drawing.Point(0, 0);
			this.cbActive.Name = "cbActive";
			this.cbActive.Size = new System.Drawing.Size(32, 20);
			this.cbActive.TabIndex = 0;
			this.cbActive.Text = "9";
			this.cbActive.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.cbActive.CheckedChanged += new System.EventHandler(this.cbActive_CheckedChanged);
			// 
			// numY
			// 
			this.numY.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.numY.DecimalPlaces = 2;
			this.numY.Enabled = false;
			this.numY.Increment = new System.Decimal(new int[] {
																   5,
																   0,
																   0,
																   65536});
			this.numY.Location = new System.Drawing.Point(107, 0);
			this.numY.Maximum = new System.Decimal(new int[] {
																 99999,
																 0,
																 0,
																 131072});
			this.numY.Minimum = new System.Decimal(new int[] {
																 99999,
																 0,
																 0,
																 -2147352576});
			this.numY.Name = "numY";
			this.numY.Size = new System.Drawing.Size(56, 20);
			this.numY.TabIndex = 2;
			this.numY.Value = new System.Decimal(new int[] {
															   99999,
															   0,
															   0,
															   131072});
			this.numY.KeyDown += new System.Windows.Forms.KeyEventHandler(this.numY_KeyDown);
			this.numY.ValueChanged += new System.EventHandler(this.numY_ValueChanged);
			this.numY.Leave += new System.EventHandler(this.numY_Leave);
			// 
			// numX
			// 
			this.numX.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.numX.DecimalPlaces = 2;
			this.numX.Enabled = false;
			this.numX.Increment = new System.Decimal(new int[] {
																   5,
																   0,
																   0,
																   65536});
			this.numX.Location = new System.Drawing.Point(40, 0);
			this.numX.Maximum = new System.Decimal(new int[] {
																 99999,
																 0,
																 0,
																 131072});
			this.numX.Minimum = new System.Decimal(new int[] {
																 99999,
																 0,
																 0,
																 -2147352576});
			this.numX.Name = "numX";
			this.numX.Size = new System.Drawing.Size(56, 20);
			this.numX.TabIndex = 1;
			this.numX.Value = new System.Decimal(new int[] {
															   99999,
															   0,
															   0,
															   131072});
			this.numX.KeyDown += new System.Windows.Forms.KeyEventHandler(this.numX_KeyDown);
			this.numX.ValueChanged += new System.EventHandler(this.numX_ValueChanged);
			this.numX.Leave += new System.EventHandler(this.numX_Leave);
			// 
			// numZ
			// 
			this.numZ.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.numZ.DecimalPlaces = 2;
			this.numZ.Enabled = false;
			this.numZ.Increment = new System.Decimal(new int[] {
																   5,
																   0,
																   0,
																   65536});
			this.numZ.Location = new System.Drawing.Point(174, 0);
			this.numZ.Maximum = new System.Decimal(new int[] {
																 99999,
																 0,
																 0,
																 131072});
			this.numZ.Minimum = new System.Decimal(new int[] {
																 2,
																 0,
																 0,
																 0});
			this.numZ.Name = "numZ";
			this.numZ.Size = new System.Drawing.Size(56, 20);
			this.numZ.TabIndex = 3;
			this.numZ.Value = new System.Decimal(new int[] {
															   99999,
															   0,
															   0,
															   131072});
			this.numZ.KeyDown += new System.Windows.Forms.KeyEventHandler(this.numZ_KeyDown);
			this.numZ.ValueChanged += new System.EventHandler(this.numZ_ValueChanged);
			this.numZ.Leave += new System.EventHandler(this.numZ_Leave);
			// 
			// LineAlign
			// 
			this.Controls.Add(this.numZ);
			this.Controls.Add(this.numX);
			this.Controls.Add(this.numY);
			this.Controls.Add(this.cbActive);
			this.Name = "LineAlign";
			this.Size = new System.Drawing.Size(230, 20);
			((System.ComponentModel.ISupportInitialize)(this.numY)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numX)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numZ)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		#region Private Methods

		/// <summary>
		/// Устанавливает значение NumericUpDown, ограничивая его минимумом и максимумом элемента.
		/// </summary>
		/// <param name="numCtrl">Numeric.</param>
		/// <param name="nvalue">Значение.</param>
		private void NumSet(NumericUpDown numCtrl, decimal nvalue)
		{
			// Clamps instead of assigning directly because NumericUpDown.Value throws
			// ArgumentOutOfRangeException outside Minimum..Maximum; for example a length of 1
			// becomes 2, the minimum of numZ.
			numCtrl.Value = nvalue > numCtrl.Maximum ? numCtrl.Maximum : nvalue < numCtrl.Minimum ? numCtrl.Minimum : nvalue;
		}// NumSet

		/// <summary>
		/// Функция, обновляющая все координаты осевой линии.
		/// </summary>
		private void UpdateControl()
		{
			// The float to decimal cast throws OverflowException for NaN or infinity, and NumSet
			// does not catch it.
			NumSet(numX,(decimal)textLineLocation.X);
			NumSet(numY,(decimal)textLineLocation.Y);
			NumSet(numZ,(decimal)textLineLocation.Length);
			// Setting Checked goes through cbActive_CheckedChanged, which writes Enabled back and
			// sets the enabled state of the three boxes; with no change the event does not fire
			// and the boxes keep their current state.
			cbActive.Checked = textLineLocation.Enabled;
		}// UpdateControl

		/// <summary>
		/// Обработчик события cbActive_CheckedChanged - включает или выключает осевую линию и поля её координат.
		/// </summary>
		/// <param name="sender">Иницализатор.</param>
		/// <param name="e">Аргументы.</param>
		private void cbActive_CheckedChanged(object sender, System.EventArgs e)
		{
			textLineLocation.Enabled = cbActive.Checked;
			numX.Enabled = textLineLocation.Enabled;
			numY.Enabled = textLineLocation.Enabled;
			// Length stays read-only for a post index line even when the line is active.
			numZ.Enabled = textLineLocation.Enabled && !(fieldSpecification is PostIndexSpecification);
		}// cbActive_CheckedChanged

		/// <summary>
		/// Обработчик события OnChangeLine - обновляет координаты осевой линии.
		/// </summary>
		/// <param name="sender">Иницализатор.</param>
		/// <param name="e">Аргументы.</param>
		private void OnChangeLine(object sender, EventArgs e)
		{
			UpdateControl();
		}// OnChangeLine

		#region Number X Axis
		/// <summary>
		/// Обработчик события ValueChanged для элемента numX.
		/// </summary>
		private void numX_ValueChanged(object sender, System.EventArgs e)
		{
			// A revision opens only for edits made by the user in a focused box; programmatic
			// changes from UpdateControl leave the undo history alone.
			if (numX.Focused) History.Instance.BeginRevision();
			textLineLocation.X = (float)numX.Value;
		}// numX_ValueChanged
		#endregion

		#region Number Y Axis
		/// <summary>
		/// Обработчик события ValueChanged для элемента numY.
		/// </summary>
		private void numY_ValueChanged(object sender, System.EventArgs e)
		{
			if (numY.Focused) History.Instance.BeginRevision();
			textLineLocation.Y = (float)numY.Value;
		}// numY_ValueChanged
		#endregion

		#region Number Z Axis
		/// <summary>
		/// Обработчик события ValueChanged для элемента numZ.
		/// </summary>
		private void numZ_ValueChanged(object sender, System.EventArgs e)
		{
			if (numZ.Focused) History.Instance.BeginRevision();
			// This setter may raise OnChange, which calls UpdateControl and sets the boxes again;
			// NumericUpDown only raises ValueChanged when the value differs, so the loop stops.
			textLineLocation.Length = (float)numZ.Value;
		}// numZ_ValueChanged
		#endregion

		#region Number X Axis Key Press
		/// <summary>
		/// Обработчик события numX_KeyDown - по нажатию Enter записывает координату X осевой линии.
		/// </summary>
		/// <param name="sender">Иницализатор.</param>
		/// <param name="e">Аргументы.</param>
		private void numX_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Return) 
			{
				// Enter opens a revision and rewrites the value even if it has not changed, so
				// each press records a history step.
				History.Instance.BeginRevision();
				textLineLocation.X = (float)numX.Value;
			}	
		}// numX_KeyDown
		#endregion
		#region Number Y Axis Key Press
		/// <summary>
		/// Обработчик события numY_KeyDown - по нажатию Enter записывает координату Y осевой линии.
		/// </summary>
		/// <param name="sender">Иницализатор.</param>
		/// <param name="e">Аргументы.</param>
		private void numY_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Return) 
			{
				History.Instance.BeginRevision();
				textLineLocation.Y = (float)numY.Value;
			}	
		}// numY_KeyDown
		#endregion
		#region Number Z Axis Key Press
		/// <summary>
		/// Обработчик события numZ_KeyDown - по нажатию Enter записывает длину осевой линии.
		/// </summary>
		/// <param name="sender">Иницализатор.</param>
		/// <param name="e">Аргументы.</param>
		private void numZ_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Return) 
			{
				History.Instance.BeginRevision();
				textLineLocation.Length = (float)numZ.Value;
			}	
		}// numZ_KeyDown
		#endregion

		#region LINE KEY UP
		/// <summary>
		/// Обработчик события OnKeyPress - обрабатывает комбинацию Ctrl + Z.
		/// </summary>
		/// <param name="e">Аргументы.</param>
		protected override void OnKeyPress(System.Windows.Forms.KeyPressEventArgs e)
		{
			base.OnKeyPress(e);
			// The key state is read directly because KeyPress supplies a character, not the state
			// of the modifier keys; a negative value means the key is down.
			if (CommonUtils.GetKeyState((int)Keys.ControlKey) < 0 && CommonUtils.GetKeyState((int)Keys.Z) < 0)
			{
				History.Instance.Rollback();
				return;
			}	
		}// OnKeyPress
		#region Number X Axis Leave
		private void numX_Leave(object sender, System.EventArgs e)
		{
			// Leaving a box always opens a revision, even when the value did not change.
			History.Instance.BeginRevision();
			textLineLocation.X = (float)numX.Value;
		}
		#endregion
		#region Number Y Axis Leave
		private void numY_Leave(object sender, System.EventArgs e)
		{
			History.Instance.BeginRevision();
			textLineLocation.Y = (float)numY.Value;
		}
		#endregion
		#region Number Z Axis Leave
		private void numZ_Leave(object sender, System.EventArgs e)
		{
			History.Instance.BeginRevision();
			textLineLocation.Length = (float)numZ.Value;
		}
		#endregion		
		#endregion
		#endregion
	}// LineAlign
}// GALRIRIX.PrintEnvelope.CustomBlank.UI
