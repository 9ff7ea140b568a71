using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace GALRIRIX.PostRegisters
{
	/// <summary>
	/// Combo box for picking a print form. Items are PostRegisterVariantToShow entries, and the
	/// displayed text comes from their ToString.
	/// </summary>
	public class PostRegisterVariant : UserControl
	{
		public delegate void SelectedFormChangeHandler();

		public static int countTemplateRegister = 0;
		IList			m_Variants;
		private ComboBox cboxPrintVariants;
		private System.ComponentModel.Container components = null;
		public event SelectedFormChangeHandler SelectedFormChanged;

		public PostRegisterVariant()
		{
			InitializeComponent();
		}
#region Вспомогательные методы
	/// <summary>
	/// Returns the display name of the selected entry, not a file path. Returns an empty string
	/// when nothing is selected.
	/// </summary>
	public	string	GetNameTemplateRegister()
		{
			if (cboxPrintVariants.SelectedItem != null)
			{
				return cboxPrintVariants.SelectedItem.ToString();
			}
			return String.Empty;

		}
#endregion

#region Заполнение/установка формы
		/// <summary>
		/// Replaces all items with the given list. Every element must be a
		/// PostRegisterVariantToShow, or the foreach cast throws.
		/// </summary>
		public void Fill(IList variantsToShow)
		{
			this.m_Variants = variantsToShow;
			ComboBox.ObjectCollection items = cboxPrintVariants.Items;
			items.Clear();
			foreach(PostRegisterVariantToShow variant in variantsToShow)
			{
				items.Add(variant);
			}
		}

		/// <summary>
		/// Заполнение формы.
		/// </summary>
		/// <param name="manager">Менеджер, предоставляющий (список) печатных форм для отображения и
		/// информацию о том, какая их них была выбрана для печати.</param>
		public void Fill(IFormsManager manager, IList custom_registers)
		{
			Fill(manager.GetListOfAvailableRegisterVariantToShow(custom_registers));
			// The selection is restored after the items are filled, because Select searches the
			// current items.
			Select(manager.RegistryForm, manager.RegistryIsStandard, manager.RegistryIndexCustomForm);
		}

		/// <summary>
		/// Установка выбранной формы в менеджере
		/// </summary>
		/// <param name="manager">Менеджер печатных форм, которому назначить выбранную
		/// из комбо-бокса форму для печати</param>
		public void SetSelected(IFormsManager manager)
		{
			// The 'as' cast leaves the manager unchanged when nothing is selected.
			PostRegisterVariantToShow variant = cboxPrintVariants.SelectedItem as PostRegisterVariantToShow;
			if (variant != null)
			{
				// The three values stored together here are the key that Select and the print
				// methods later match on.
				manager.RegistryForm = (int)variant.Variant;
				manager.RegistryIsStandard = variant.isStandard;
				manager.RegistryIndexCustomForm = variant.iCustomBlank;
			}
		}

		/// <summary>
		/// Выбор указанной на входе формы печати
		/// </summary>
		/// <param name="form">Выбираемая форма</param>
		/// <param name="std">Является ли выбираемая форма стандартной</param>
		/// <param name="iCustomForm">В случае нестандартной формы - индекс, определяющий форму.</param>
		public void Select(int form, bool std, int iCustomForm)
		{
			foreach(PostRegisterVariantToShow variant in cboxPrintVariants.Items)
			{
				// An entry is identified by all three values. Template and custom entries can
				// share an index, because each list numbers from 0, so the standard flag is what
				// tells them apart.
				if (form == (int)variant.Variant && std == variant.isStandard && iCustomForm == variant.iCustomBlank)
				{
					cboxPrintVariants.SelectedItem = variant;
					return;
				}
			}

			// если не выбрано, выбрать 1-й
			if (cboxPrintVariants.Items.Count > 0)
			{
				// When no saved choice matches, the first item is selected. This also covers an
				// index left over from a template file that has since been removed.
				cboxPrintVariants.SelectedItem = cboxPrintVariants.Items[0];
			}
		}
		#endregion

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null)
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
			this.cboxPrintVariants = new System.Windows.Forms.ComboBox();
			this.SuspendLayout();
			// 
			// cboxPrintVariants
			// 
			this.cboxPrintVariants.Dock = System.Windows.Forms.DockStyle.Fill;
			this.cboxPrintVariants.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboxPrintVariants.Location = new System.Drawing.Point(0, 0);
			this.cboxPrintVariants.Name = "cboxPrintVariants";
			this.cboxPrintVariants.Size = new System.Drawing.Size(150, 21);
			this.cboxPrintVariants.TabIndex = 7;
			this.cboxPrintVariants.SelectedIndexChanged += new System.EventHandler(this.cboxPrintVariants_SelectedIndexChanged);
			// 
			// PostRegisterVariant
			// 
			this.Controls.Add(this.cboxPrintVariants);
			this.Name = "PostRegisterVariant";
			this.Size = new System.Drawing.Size(150, 22);
			this.ResumeLayout(false);

		}

		#endregion

		/// <summary>
		/// Raised for every index change, including the ones set programmatically by Fill and
		/// Select.
		/// </summary>
		private void cboxPrintVariants_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (SelectedFormChanged != null)
			{
				SelectedFormChanged();
			}
		}
	}

	/// <summary>
	/// Описание одной печатной формы
	/// </summary>
	public class PostRegisterVariantToShow
	{
		/// <summary>
		/// Сама печатная форма для выбора
		/// </summary>
		private Documents.PostRegisterForms	m_Variant;

		/// <summary>
		/// Специальная (пользовательская) печатная форма.
		/// </summary>
		private ICustomPostRegister m_VariantCustom;
		/// <summary>
		/// true - форма выбрана последней и ее надо выбрать по умолчанию
		/// </summary>
		internal bool lastUsed;
		/// <summary>
		/// Является ли печатная форма стандартной (true) или пользовательской (false)?
		/// </summary>
		internal bool standard = false;
		/// <summary>
		/// Если печатная форма не стандартная, то индекс этой указанной формы.
		/// </summary>
		internal int customBlankIndex = -1;

		/// <summary>
		/// Название печатной формы для представления пользователю в списке при выборе.
		/// </summary>
		private string m_VariantToShow	= "";
		
		/// <summary>
		/// Имя файла, соответствующего данной печатной форме.
		/// </summary>
		private string m_FileName			= "";

		/// <summary>
		/// Built-in form. It has no file name, and that empty name is how the print fallback skips
		/// it.
		/// </summary>
		public PostRegisterVariantToShow(Documents.PostRegisterForms variant, string variantToShow)
		{
			m_Variant		= variant;
			m_VariantToShow = variantToShow;
			standard	= true;
		}

		/// <summary>
		/// File-backed form. The caller sets standard and customBlankIndex afterwards; the enum
		/// Variant keeps its default value.
		/// </summary>
		public PostRegisterVariantToShow(ICustomPostRegister variantCustom)
		{
			m_VariantCustom = variantCustom;
			m_VariantToShow = variantCustom.Name;
			m_FileName = variantCustom.FileName;
		}

		public override string ToString()
		{
			return m_VariantToShow;
		}

		public string ToFileName()
		{
			return m_FileName;
		}

		public Documents.PostRegisterForms Variant
		{
			get {return m_Variant;}
		}
		public bool isStandard
		{
			get {return standard;}
		}

		public bool isLastUsed
		{
			get {return lastUsed;}
		}

		public int	iCustomBlank
		{
			get {return customBlankIndex;}
		}
		

		/// <summary>
		/// Получить ToString описания печатной формы на основе (встроенного) типа.
		/// </summary>
		public static string GetShowString(IList variants, Documents.PostRegisterForms form)
		{
			foreach(PostRegisterVariantToShow variant in variants)
			{
				if (variant.Variant == form)
				{
					return variant.ToString();
				}
			}

			return "";
		}


		/// <summary>
		/// Returns the name itself if any entry has it, and an empty string otherwise. This works
		/// as a membership test.
		/// </summary>
		public static string GetShowString(IList variants, string name)
		{
			foreach(PostRegisterVariantToShow variant in variants)
			{
				if (variant.m_VariantToShow == name)
				{
					return variant.m_VariantToShow;
				}
			}

			return "";
		}

		public static Documents.PostRegisterForms GetVariant(IList variants, string toShow)
		{
			foreach(PostRegisterVariantToShow variant in variants)
			{
				if (variant.ToString() == toShow)
				{
					return variant.Variant;
				}
			}
		
			// Falls back to the first built-in register form when no entry has that display text.
			return Documents.PostRegisterForms.PostRegister_f1;
		}
	}


}
