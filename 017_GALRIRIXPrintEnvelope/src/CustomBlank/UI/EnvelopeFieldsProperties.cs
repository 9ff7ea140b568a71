using System;
using System.Collections;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;

using Xceed.SmartUI;
using Xceed.SmartUI.Controls.StatusBar;
using Xceed.SmartUI.Graphics;
using GALRIRIX.PrintEnvelope.CustomBlank.UI;

namespace GALRIRIX.PrintEnvelope.CustomBlank.UI
{
	/// <summary>
	/// Summary description for EnvelopeFields.
	/// </summary>
	public class EnvelopeFieldsProperties : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

        IFieldSpecification mFieldSpecification;

		/// <summary>
		/// Отображение страницы бланка.
		/// </summary>
		private IView mBlankView = null;

		/// <summary>
		/// Используется для выбора
		/// объекта для редактирования.
		/// </summary>
		private System.Windows.Forms.ComboBox cbSelect;
		
		/// <summary>
		/// Компонент редактирования свойств поля
		/// </summary>
		private FieldLines fieldLines1;
		
		/// <summary>
		/// Компонент редактирования свойств текста поля
		/// </summary>
		private FieldProp fieldProp1;
		
		private CheckBox chbPrint;
		private Button btnClone;
        private Button button1;
		
        /// <summary>
        /// Object that gives the opportunity to add or remove fields from document
        /// </summary>
        IFielder mFielder;
        /// <summary>
        /// Return object that gives the opportunity to add or remove fields from document
        /// </summary>
        public IFielder Fielder
        {
            get
            {
                return mFielder;
            }
            set
            {
                mFielder = value;
            }
        }

		/// <summary>
		/// Поле/специфиация, свойства которого редактируются.
		/// </summary>
        public IFieldSpecification Specification
		{
			get
			{
				return mFieldSpecification;
			}
			set
			{
				mFieldSpecification = value;

				// Runs on every assignment, including the same value. Null hides all editors.
				this.UpdateControl();
			}
		}

		public EnvelopeFieldsProperties()
		{
			//
			// Required for Windows.Forms Class Composition Designer support
			//
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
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
            this.cbSelect = new System.Windows.Forms.ComboBox();
            this.chbPrint = new System.Windows.Forms.CheckBox();
            this.btnClone = new System.Windows.Forms.Button();
            this.button1 = new System.Windows.Forms.Button();
            this.fieldProp1 = new GALRIRIX.PrintEnvelope.CustomBlank.UI.FieldProp();
            this.fieldLines1 = new GALRIRIX.PrintEnvelope.CustomBlank.UI.FieldLines();
            this.SuspendLayout();
            // 
            // cbSelect
            // 
            this.cbSelect.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.cbSelect.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbSelect.Location = new System.Drawing.Point(4, 0);
            this.cbSelect.MaxDropDownItems = 20;
            this.cbSelect.Name = "cbSelect";
            this.cbSelect.Size = new System.Drawing.Size(254, 21);
            this.cbSelect.TabIndex = 0;
            this.cbSelect.SelectedIndexChanged += new System.EventHandler(this.OnSelectIndexChanged);
            // 
            // chbPrint
            // 
            this.chbPrint.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.chbPrint.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.chbPrint.Location = new System.Drawing.Point(4, 24);
            this.chbPrint.Name = "chbPrint";
            this.chbPrint.Size = new System.Drawing.Size(252, 24);
            this.chbPrint.TabIndex = 3;
            this.chbPrint.Text = "Печатать";
            this.chbPrint.Visible = false;
            this.chbPrint.CheckedChanged += new System.EventHandler(this.chbPrint_CheckedChanged);
            // 
            // btnClone
            // 
            this.btnClone.Location = new System.Drawing.Point(4, 234);
            this.btnClone.Name = "btnClone";
            this.btnClone.Size = new System.Drawing.Size(122, 23);
            this.btnClone.TabIndex = 4;
            this.btnClone.Text = "Дублировать";
            this.btnClone.UseVisualStyleBackColor = true;
            this.btnClone.Click += new System.EventHandler(this.btnClone_Click);
            // 
            // button1
            // 
            this.button1.Location = new System.Drawing.Point(134, 234);
            this.button1.Name = "btnDelete";
            this.button1.Size = new System.Drawing.Size(122, 23);
            this.button1.TabIndex = 5;
            this.button1.Text = "Удалить дубликат";
            this.button1.UseVisualStyleBackColor = true;
            this.button1.Click += new System.EventHandler(this.button1_Click);
            // 
            // fieldProp1
            // 
            this.fieldProp1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.fieldProp1.Location = new System.Drawing.Point(4, 52);
            this.fieldProp1.Name = "fieldProp1";
            this.fieldProp1.Size = new System.Drawing.Size(254, 132);
            this.fieldProp1.TabIndex = 2;
            this.fieldProp1.Visible = false;
            // 
            // fieldLines1
            // 
            this.fieldLines1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.fieldLines1.Location = new System.Drawing.Point(4, 192);
            this.fieldLines1.Name = "fieldLines1";
            this.fieldLines1.Size = new System.Drawing.Size(254, 36);
            this.fieldLines1.TabIndex = 1;
            this.fieldLines1.Visible = false;
            // 
            // EnvelopeFieldsProperties
            // 
            this.Controls.Add(this.button1);
            this.Controls.Add(this.btnClone);
            this.Controls.Add(this.fieldProp1);
            this.Controls.Add(this.fieldLines1);
            this.Controls.Add(this.cbSelect);
            this.Controls.Add(this.chbPrint);
            this.Name = "EnvelopeFieldsProperties";
            this.Size = new System.Drawing.Size(260, 476);
            this.Load += new System.EventHandler(this.EnvelopeFields_Load);
            this.ResumeLayout(false);

        }
		#endregion


		/// <summary>
		/// Показывает, что выбрано другое поле/спецификация
		/// </summary>
		private void OnSelectIndexChanged(object sender, System.EventArgs e)
		{
			if ( cbSelect.SelectedItem == null )
				return;

			// Reference comparison that ends a loop. UpdateControl assigns cbSelect.SelectedItem,
			// which raises this handler again, and by then Specification already equals the item.
			if ( this.Specification != this.cbSelect.SelectedItem )
			{
				this.Specification = this.cbSelect.SelectedItem as IFieldSpecification;
				
				(this.Specification.NormalLocation.Lines[0] as TextLineLocation).Select();
                this.SetPrintText( this.Specification.Name );
			}
		}

		/// <summary>
		/// Выводит надпись флага "Печатать" с именем поля/спецификации.
		/// </summary>
		private void SetPrintText( string text )
		{
			this.chbPrint.Text = string.Format( "Печатать {0}", text );
		}

		/// <summary>
		/// Подключение соответствующего представления.
		/// </summary>
		public void Attach( IView blankView )
		{
			// Наим. полей/спецификаций, доступных для редактирования.
			this.cbSelect.Items.Clear();
			// Snapshot of the page's fields; later additions reach the list only through
			// btnClone_Click.
			this.cbSelect.Items.AddRange( new System.Collections.ArrayList(blankView.CurrentPage.Fields).ToArray() );

			this.Enabled = true;
			mBlankView = blankView;
			mBlankView.OnChangeField += new System.EventHandler( this.OnChangeField );
		}

		#region Updating
		/// <summary>
		/// Правит различные контролл'ы.
		/// </summary>
		public void UpdateControl()
		{
			if ( mFieldSpecification == null )
			{
				// Clears the combo selection; OnSelectIndexChanged ignores a null item.
				this.cbSelect.SelectedItem = mFieldSpecification;
				
				this.chbPrint.Visible = false;

				this.fieldProp1.Visible = false;
				this.fieldLines1.Visible = false;
				this.btnClone.Visible = false;
				this.button1.Visible = false;

				return;
			}
			
			this.btnClone.Visible = true;
			this.button1.Visible = true;
			this.button1.Enabled = this.mFieldSpecification.IsCloned;

			this.cbSelect.SelectedItem = this.Specification;
			
			// fieldProp1 must be attached first. It hides itself for a PostIndexSpecification, and
			// that visibility decides where fieldLines1 goes. fieldLines1 recomputes its height on
			// attach, and the buttons below are placed from that height.
			this.fieldProp1.AttachSpecifiaction( this.Specification );
			this.fieldLines1.AttachSpecifiaction( Specification );
			if ( fieldProp1.Visible )
			{
				this.fieldLines1.Top = fieldProp1.Top + fieldProp1.Height + 8;
			}
			else
			{
				this.fieldLines1.Top = chbPrint.Top + chbPrint.Height + 8;
			}

			// When this differs from the box's state it raises chbPrint_CheckedChanged, which
			// opens a revision and writes the same value back to the field.
			this.chbPrint.Checked = mFieldSpecification.Enabled;
			this.chbPrint.Visible = true;
			
			this.SetPrintText( mFieldSpecification.Name );

			this.btnClone.Location = new System.Drawing.Point(fieldLines1.Location.X, fieldLines1.Location.Y + fieldLines1.Height + 8); 
			// The delete button sits on the same row as the clone button, 8 pixels below the lines
			// and to its right by its right margin.
			this.button1.Location = new System.Drawing.Point( btnClone.Location.X + btnClone.Margin.Right + btnClone.Width, fieldLines1.Location.Y + fieldLines1.Height + 8 );
		}

		#region Event Handlers
		/// <summary>
		/// Осуществляет действия, необходимые при смене поля/спецификации
		/// </summary>
		private void OnChangeField( object sender, System.EventArgs e )
		{
			this.Specification = this.mBlankView.CurrentSpecification;
		}
		/// <summary>
		/// Производит первоначальное обновление контролов при первом отображении компонента.
		/// </summary>
		private void EnvelopeFields_Load(object sender, System.EventArgs e)
		{
			if ( !DesignMode )
			{
				// The panel stays disabled until Attach supplies a view.
				this.Enabled = (mBlankView != null);
			}
		}
		/// <summary>
		/// Событие изменения флага "Печатать поле/спецификацию"
		/// </summary>
		private void chbPrint_CheckedChanged(object sender, System.EventArgs e)
		{
			if ( mFieldSpecification != null )
			{
				History.Instance.BeginRevision();
				mFieldSpecification.Enabled = chbPrint.Checked;
			}
		}
		/// <summary>
		/// Обработка CTRL+Z производится только во время работы с вкладкой по заполнению строк и дополн. свойств
		/// </summary>
		protected override void OnKeyPress(KeyPressEventArgs e)
		{
			base.OnKeyPress (e);
			
			// 17 and 90 are the virtual-key codes of Ctrl and Z; a negative state means the key is
			// held down.
			if ( CommonUtils.GetKeyState(17) < 0 && CommonUtils.GetKeyState(90) < 0 )
			{
				History.Instance.Rollback();
			}
		}
        /// <summary>
        /// Ищет максимальный номер среди имён спецификаций с заданной основной частью
        /// </summary>
        /// <param name="name">Основная часть имени поля спецификации</param>
        /// <returns>Максимальное значение</returns>
        int GetNewNumber(string name)
        {
            // Returns 0 when no name with this prefix ends in a number. The match is by prefix, so
            // for "Адрес" a name "Адресат 7" also counts and yields 7.
            int number = 0;
            int temp;
            foreach (IFieldSpecification item in cbSelect.Items)
            {
                if (item.Name.StartsWith(name))
                {
                    string[] parts = item.Name.Split(' ');

                    //если это простая спецификация, то
                    //   ищем максимальное значение
                    //иначе
                    //  ничего не делаем
                    if (int.TryParse(parts[parts.Length - 1], out temp))
                    {
                        //если в имени есть цифры - находим максимальное значение
                        if(temp>number)
                            number = temp;
                    }

                }
            }

            return number;
        }
        /// <summary>
        /// Генерирует новое значение имени спецификации
        /// </summary>
        /// <param name="currentName">Основное имя с цифрами или без цифры на конце</param>
        /// <returns></returns>
        string GetNewName(string currentName)
        {
            int number = 0;

            //находим последний номер в имени
            string[] parts = currentName.Split(' ');

            string newName = string.Empty;
            // "Адрес 2" gives the base "Адрес"; with "Адрес 3" also in the list the result is
            // "Адрес 4". "Адрес" with no numbered copies gives "Адрес 1". A name that is only a
            // number leaves an empty base, which every name starts with.
            if (int.TryParse(parts[parts.Length - 1], out number))
            {
                //если в имени есть цифры - формируем чистую часть имени без них
                newName = string.Join(" ", parts, 0, parts.Length - 1);
            }
            else
            {
                //если в имени нет цифр - это простое дублирование
                newName = string.Join(" ", parts, 0, parts.Length); ;
            }

            //релаизуем формирование нового имени с цифрой
            number = GetNewNumber(newName);
            return string.Format("{0} {1}", newName, ++number);
        }
        private void btnClone_Click(object sender, EventArgs e)
        {
            //ищем контролл, который хочется клонировать
            IFieldSpecification spec = cbSelect.SelectedItem as IFieldSpecification;
            if (spec != null)
            {
                //клонируем
                IFieldSpecification result = spec.Clone();
                // Without a Fielder nothing is cloned or added.
                if (result != null && mFielder != null)
                {
                    //если есть доступ к добавлению и удалению - правим имена и координаты уникального клона
                    result.Name = this.GetNewName(result.Name);
                    // Shifts every line of the clone by one unit on X and Y so it does not lie
                    // exactly over the source.
                    this.SetCloneCoordinates(result, 1);

                    //выполняем клонирование
                    cbSelect.Items.Add(result);
                    mFielder.AddField(result);

                    //показываем последний добавленный клон
                    this.cbSelect.SelectedItem = result;
                }
            }
        }

        private void SetCloneCoordinates(IFieldSpecification specification, int offset)
        {
            foreach (TextLineLocation line in specification.ExtraLocation.Lines)
            {
                line.X += offset;
                line.Y += offset;
            }

            foreach (TextLineLocation line in specification.NormalLocation.Lines)
            {
                line.X += offset;
                line.Y += offset;
            }
        }
        private void button1_Click(object sender, EventArgs e)
        {
            //ищем контролл, который хочется удалить
            IFieldSpecification spec = cbSelect.SelectedItem as IFieldSpecification;
            // UpdateControl enables this button only for cloned fields; the handler itself does
            // not check IsCloned.
            if (spec != null)
            {
                //удаляем
                cbSelect.Items.Remove(spec);
                mFielder.RemoveField(spec);

                //показываем последнеее поле
                this.cbSelect.SelectedIndex = this.cbSelect.Items.Count - 1;
            }
        }
        #endregion
		#endregion
	}
}
