using System;
using System.Collections;
using System.IO;

using log4net;
using Microsoft.Win32;
using System.Text;

using GALRIRIX.PostRegisters.Mock;
using GALRIRIX.UDoc.Reportf;


namespace GALRIRIX.PostRegisters
{
	/// <summary>
	/// Менеджер печатных форм для печати списков/реестров/описей.
	/// </summary>
	public class FormsManager : IFormsManager
	{
		/// <summary>
		/// Holds the selected form for three kinds of document: registers, incoming registers and
		/// inventories. Each kind has its own template list and its own settings in HKCU.
		/// </summary>
		internal static log4net.ILog logger = LogManager.GetLogger(typeof (FormsManager));

		private ICustomPostRegister[] m_CustomForms;
		public ICustomPostRegister[] ListInternalIncomingRegister	{get{return m_CustomIncomingForms;}}
		public ICustomPostRegister[] ListInternalRegister	{get{return m_CustomForms;}}
		public ICustomPostRegister[] ListInternalInventory	{get{return m_CustomForms_inv;}}

		private ICustomPostRegister[] m_CustomForms_inv;

		private ICustomPostRegister[] m_CustomIncomingForms;

		/// <summary>
		/// Закрытое поле для получения и чтения информации о выбранной для 
		/// печати форме описи.
		/// </summary>
		private int m_iInventoryForm;

		/// <summary>
		/// Закрытое поле для получения и чтения информации об индексе выбранной для печати описи
		/// (m_iPostRegisterForm \in IFormsManager::), когда выбрана пользовательская (нестандартная)
		/// форма описи
		/// </summary>
		private int	m_iInventoryIndexCustomForm;

		/// <summary>
		/// Закрытое поле для установки флага, является ли в настоящий момент выбранная для печати
		/// форма стандартной библиотечной формой печати или нет.
		/// </summary>
		private bool m_InventoryIsStandardForm;

		
		
		/// <summary>
		/// Закрытое поле для получения и чтения информации о выбранной для 
		/// печати форме реестра.
		/// </summary>
		private int m_iRegistryForm;

		/// <summary>
		/// Закрытое поле для получения и чтения информации об индексе выбранной для печати формы
		/// (m_iRegistryForm \in IFormsManager::), когда выбрана пользовательская (нестандартная)
		/// форма реестра
		/// </summary>
		private int	m_iRegistryIndexCustomForm;

		/// <summary>
		/// Закрытое поле для установки флага, является ли в настоящий момент выбранная для печати
		/// форма стандартной библиотечной формой печати или нет.
		/// </summary>
		private bool m_RegistryIsStandardForm;

		
		/// <summary>
		/// Закрытое поле для получения и чтения информации о выбранной для 
		/// печати форме реестра.
		/// </summary>
		private int m_iIncomingRegistryForm;

		/// <summary>
		/// Закрытое поле для получения и чтения информации об индексе выбранной для печати формы
		/// (m_iRegistryForm \in IFormsManager::), когда выбрана пользовательская (нестандартная)
		/// форма реестра
		/// </summary>
		private int	m_iIncomingRegistryIndexCustomForm;

		/// <summary>
		/// Закрытое поле для установки флага, является ли в настоящий момент выбранная для печати
		/// форма стандартной библиотечной формой печати или нет.
		/// </summary>
		private bool m_IncomingRegistryIsStandardForm;


#region Конструктор
		/// <summary>
		/// Builds the per-user key path
		/// SOFTWARE\&lt;CompanyName&gt;\&lt;ProductName&gt;PrintRegistry\. The product name and
		/// "PrintRegistry" are joined with no separator. Saved settings are loaded immediately.
		/// </summary>
		public FormsManager()
		{
			StringBuilder regKey = new StringBuilder();
			regKey.Append("SOFTWARE\\");
			regKey.Append(System.Windows.Forms.Application.CompanyName);
			regKey.Append("\\");
			regKey.Append(this.AppName());
			regKey.Append("PrintRegistry");
			regKey.Append("\\");

			m_sAppRegistryKey = regKey.ToString();

			this.GetSettings();
		}
#endregion

#region Вспомогательные свойства
		private string  AppName()
		{
			return System.Windows.Forms.Application.ProductName;
		}
#endregion

#region Поиск индика кастомной формы по имени
		/// <summary>
		/// Name match is exact and case-sensitive. The foreach casts each element to
		/// CustomPostRegister, so any other implementation throws. LoadData must run first, or
		/// forms is null.
		/// </summary>
		private ICustomPostRegister GetByName(string name, ICustomPostRegister[] forms)
		{
			foreach (CustomPostRegister regi in forms)
			{
				if (regi.Name.Equals(name))
				{
					return regi;
				}
			}
			return null;
		}

		public ICustomPostRegister GetRegisterByName(string name)
		{
			return this.GetByName(name, m_CustomForms);
		}
		public ICustomPostRegister GetInventoryByName(string name)
		{
			return this.GetByName(name, m_CustomForms_inv);
		}
#endregion

		/// <summary>
		/// Загрузка пользовательских форм печати.
		/// </summary>
		/// <param name="directoryPath">Путь к директории с пользовательскими реестрами печати.</param>
		public void LoadData(string directoryPath)
		{
			// The first letter of a file name decides which list it goes into: r for register, i
			// for inventory, j for incoming register.
			m_CustomForms     = this.LoadDataInternal(directoryPath, "r*.rtf");
			m_CustomForms_inv = this.LoadDataInternal(directoryPath, "i*.rtf");
			m_CustomIncomingForms = this.LoadDataInternal(directoryPath, "j*.rtf");
		}

		private ICustomPostRegister[] LoadDataInternal(string directoryPath, string template)
		{
			// Throws if the directory does not exist.
			string[] templateFiles = Directory.GetFiles(directoryPath, template);

			// сортируем по имени и отрезаем в дальнейшем первые 4 буквы
			Array.Sort(templateFiles);

			CustomPostRegister[] customForms = new CustomPostRegister[templateFiles.Length];

			int idxCustom = 0;
			foreach(string fileName in templateFiles)
			{
				FileInfo finfo = new FileInfo(fileName);
				
				CustomPostRegister customForm = new CustomPostRegister();
				// Drops the first 4 characters and the 4-character ".rtf" extension, then turns
				// underscores into spaces. For example, "r01_Main_form.rtf" (17 characters) gives
				// Substring(4, 9) = "Main_form", which becomes "Main form". File names shorter
				// than 8 characters throw.
				customForm.Name = finfo.Name.Substring(4, finfo.Name.Length - 8).Replace("_", " ");
				customForm.FileName = finfo.FullName;
				customForm.Note = "";
	
				customForms[idxCustom] = customForm;
				idxCustom++;
			}
			return customForms;
		}

		private static void FillListWithStandardForms(IList lst)
		{
			lst.Add(new PostRegisterVariantToShow(Documents.PostRegisterForms.PostRegister_f1, "Форма реестра, вариант 1"));
			lst.Add(new PostRegisterVariantToShow(Documents.PostRegisterForms.PostRegister_f2, "Форма реестра, вариант 2"));
			lst.Add(new PostRegisterVariantToShow(Documents.PostRegisterForms.PostRegister_f3, "Форма реестра Ф.103 (старая)"));
			lst.Add(new PostRegisterVariantToShow(Documents.PostRegisterForms.PostRegister_f4, "Форма реестра, вариант 3"));
			lst.Add(new PostRegisterVariantToShow(Documents.PostRegisterForms.PostRegister_f6, "Форма реестра, вариант 4"));
			lst.Add(new PostRegisterVariantToShow(Documents.PostRegisterForms.PostRegister_f5, "Форма реестра 1С"));
		}
		private static void FillListWithStandardFormsInventory(IList lst)
		{
			Documents.PostRegisterForms variant = Documents.PostRegisterForms.InventoryList;
			string variantToShow = GALRIRIX.Common.DataMap.CodeAndDescriptionAttribute.GetDescription(variant);
			lst.Add(new PostRegisterVariantToShow(variant, variantToShow));
		}

		/// <summary>
		/// Numbers entries from 0 within each call, so indexes restart for every list added.
		/// </summary>
		private static void FillListWithCustomForms(IList res, IList custom_registers, bool is_standard)
		{
			int idxCustom = 0;
			foreach (ICustomPostRegister custom_reg in custom_registers)
			{
				PostRegisterVariantToShow variant = new PostRegisterVariantToShow(custom_reg);

				variant.standard = is_standard;
				variant.customBlankIndex = idxCustom;

				res.Add(variant);
				idxCustom++;
			}
		}

		/// <summary>
		/// Добавляет во входной список формы реестров, загруженные из каталога шаблонов.
		/// </summary>
		/// <param name="lst">Список описаний доступных форм реестров, в который добавляются формы</param>
		private void FillListWithInternalForms(IList lst)
		{
			// Folder templates are flagged standard = true. Together with their index, this
			// separates them from user forms, which are flagged false, and from built-in forms,
			// which have index -1.
			FillListWithCustomForms(lst, m_CustomForms, true);
			
		}

		private void FillListWithInternalFormsInventory(IList lst)
		{
			FillListWithCustomForms(lst, m_CustomForms_inv, true);
		}

		private void FillListWithStandardForms_Incomming(IList lst)
		{
			FillListWithCustomForms(lst, m_CustomIncomingForms, true);
		}

		/// <summary>
		/// The order here is templates, then built-in forms, then user forms. The print fallback
		/// picks the first entry that has a file, so a folder template wins whenever one exists.
		/// </summary>
		public IList GetListOfAvailableRegisterVariantToShow(IList custom_registers)
		{
			IList res = new ArrayList();
			FillListWithInternalForms(res);
			FillListWithStandardForms(res);
			FillListWithCustomForms(res, custom_registers, false);

			return res;
		}

		public IList GetListOfAvailableIncomingRegisterVariantToShow(IList custom_registers)
		{
			IList res = new ArrayList();
			FillListWithStandardForms_Incomming(res);
			FillListWithCustomForms(res, custom_registers, false);

			return res;
		}

		/// <summary>
		/// Возвращает список всех доступных типов печатных форм.
		/// </summary>
		/// <returns>Список printvariants</returns>
		public IList GetListOfAvailableInventoryVariantToShow(IList custom_inventories)
		{
			IList res = new ArrayList();
			FillListWithInternalFormsInventory(res);
			FillListWithStandardFormsInventory(res);
			FillListWithCustomForms(res, custom_inventories, false);

			return res;
		}


		public int InventoryForm
		{
			get {return m_iInventoryForm;}
			set {m_iInventoryForm = value;}
		}
		public bool InventoryIsStandard
		{
			get {return m_InventoryIsStandardForm;}
			set {m_InventoryIsStandardForm = value;}
		}
		public int	InventoryIndexCustomForm
		{
			get {return m_iInventoryIndexCustomForm;}
			set {m_iInventoryIndexCustomForm = value;}
		}

		public int	RegistryForm
		{
			get {return m_iRegistryForm;}
			set { m_iRegistryForm = value;}
		}
		public bool RegistryIsStandard
		{
			get {return m_RegistryIsStandardForm;}
			set {m_RegistryIsStandardForm = value;}
		}
		public int	RegistryIndexCustomForm
		{
			get {return m_iRegistryIndexCustomForm;}
			set {m_iRegistryIndexCustomForm = value;}
		}

		public int	IncomingRegistryForm
		{
			get {return m_iIncomingRegistryForm;}
			set { m_iIncomingRegistryForm = value;}
		}
		public bool IncomingRegistryIsStandard
		{
			get {return m_IncomingRegistryIsStandardForm;}
			set {m_IncomingRegistryIsStandardForm = value;}
		}
		public int	IncomingRegistryIndexCustomForm
		{
			get {return m_iIncomingRegistryIndexCustomForm;}
			set {m_iIncomingRegistryIndexCustomForm = value;}
		}


		private void GetSettings(RegistryKey regAppKey)
		{
			// A missing value falls back to form 0, index 0 and standard true. With a fresh
			// profile this selects the first folder template.
			this.InventoryForm              = Convert.ToInt32(regAppKey.GetValue("InventoryForm",              0));
			this.InventoryIndexCustomForm   = Convert.ToInt32(regAppKey.GetValue("InventoryIndexCustomForm",   0));
			this.InventoryIsStandard        = Convert.ToBoolean(regAppKey.GetValue("InventoryIsStandard",       true));
			this.RegistryForm             = Convert.ToInt32(regAppKey.GetValue("RegistryForm",             0));
			this.RegistryIndexCustomForm  = Convert.ToInt32(regAppKey.GetValue("RegistryIndexCustomForm",  0));
			this.RegistryIsStandard       = Convert.ToBoolean(regAppKey.GetValue("RegistryIsStandard",      true));

			this.IncomingRegistryForm             = Convert.ToInt32(regAppKey.GetValue("IncomingRegistryForm",             0));
			this.IncomingRegistryIndexCustomForm  = Convert.ToInt32(regAppKey.GetValue("IncomingRegistryIndexCustomForm",  0));
			this.IncomingRegistryIsStandard       = Convert.ToBoolean(regAppKey.GetValue("IncomingRegistryIsStandard",      true));
		}

		/// <summary>
		/// Сохранение в реестр настроек печати менеджера форм печатей
		/// </summary>
		public void SaveSettings()
		{
			// Creates the key on first save. Values are written as the types they have in memory,
			// and GetSettings converts them back.
			RegistryKey regAppKey = Registry.CurrentUser.OpenSubKey(m_sAppRegistryKey, true); // true - открывает на запись
			if (regAppKey == null)
			{
				regAppKey = Registry.CurrentUser.CreateSubKey(m_sAppRegistryKey);
			}
			regAppKey.SetValue("InventoryForm",              this.InventoryForm             );
			regAppKey.SetValue("InventoryIndexCustomForm",   this.InventoryIndexCustomForm  );
			regAppKey.SetValue("InventoryIsStandard",        this.InventoryIsStandard       );
			regAppKey.SetValue("RegistryForm",             this.RegistryForm            );
			regAppKey.SetValue("RegistryIndexCustomForm",  this.RegistryIndexCustomForm );
			regAppKey.SetValue("RegistryIsStandard",       this.RegistryIsStandard      );

			regAppKey.SetValue("IncomingRegistryForm",             this.IncomingRegistryForm            );
			regAppKey.SetValue("IncomingRegistryIndexCustomForm",  this.IncomingRegistryIndexCustomForm);
			regAppKey.SetValue("IncomingRegistryIsStandard",       this.IncomingRegistryIsStandard      );
		}

		
		protected string m_sAppRegistryKey;

		/// <summary>
		/// Получение настроек из реестра
		/// </summary>
		private void GetSettings()
		{
			// With no key yet saved, the fields keep their defaults: 0, 0 and false. The Convert
			// defaults apply only per missing value.
			RegistryKey regAppKey = Registry.CurrentUser.OpenSubKey(m_sAppRegistryKey, false); // false - открывает только на чтение
			if (regAppKey != null) 
			{
				try 
				{
				GetSettings(regAppKey);
				}
				finally
				{
					regAppKey.Close();
				}
			}
		}

#region Вспомогательный метод создания специального контекста для документа - реестра/описи со всеми заказами объекта-printregister, printinventory и т.д.
		/// <summary>
		/// Template context: each object is added to one store, together with the standard function
		/// set.
		/// </summary>
		private IContext   CreateContextFrom(params object[] objects)
		{
			Store store = new Store();
			foreach(object obj in objects)
			{
				store.AddObject(obj);
			}
			store.AddFunctions(new StandartFunctions());

			return new Context(store);
		}
#endregion

#region Печать описей/списков для/по организациям

		/// <summary>
		/// Вывод/печать описи/списка на принтер/в диалоге обзора файлов.
		/// </summary>
		/// <param name="inventories">Массив субобъектов описи/списка для печати в описи/списке, каждый из которых представляет
		/// одну ОПС.</param>
		/// <param name="custom_inventories">Набор кастомных описей для печати - если выбрана кастомная форма печати.</param>
		/// <param name="SaveXML">Сохранить ли в XML? Глобальный параметр, настривается в окне общих настроек приложения.</param>
		public void PrintInventory(IInventory[] inventories, IList custom_inventories, bool SaveXML)
		{
			// The choice is saved before printing, so it is kept even if generation fails.
			SaveSettings();

			// Form 0 means a template file is to be used. Any other value is taken as a built-in
			// enum value, and -1 is mapped to the default form.
			if (m_iInventoryForm == 0)
			{
				// если не был выбран стандартный вариант
				// то необходимо его определить
				// и наполним массивы

				IList variantsToShow = this.GetListOfAvailableInventoryVariantToShow(custom_inventories);

				foreach(PostRegisterVariantToShow variant in variantsToShow)
				{
					// First the exact saved choice is searched for, using the standard flag and
					// the index.
					if (variant.isStandard == m_InventoryIsStandardForm && variant.iCustomBlank == m_iInventoryIndexCustomForm)
					{
						ReportRtfTemplates.GenerateAndOpenFileRTF(variant.ToFileName(),
							CreateContextFrom(new InventoryContainer(inventories)));
						return;
					}
				}
				
				// Otherwise the first entry that has a file name is used. Built-in forms have an
				// empty name and are skipped.
				foreach(PostRegisterVariantToShow variant in variantsToShow)
				{
					string fileName = variant.ToFileName();
					if (fileName != null && fileName != "")
					{
						ReportRtfTemplates.GenerateAndOpenFileRTF(variant.ToFileName(),
							CreateContextFrom(new InventoryContainer(inventories)));
						return;
					}
				}

			}

			// Also reached when form is 0 but no entry has a template file.
			Documents.PostRegisterForms inv = m_iInventoryForm == -1 ? 
				Documents.PostRegisterForms.InventoryList : (Documents.PostRegisterForms) m_iInventoryForm;
			string code;
			try
			{
				// If the value has no code, the error is logged and the method falls back to the
				// default inventory form.
				code =  GALRIRIX.Common.DataMap.CodeAndDescriptionAttribute.GetCode(inv);
			}
			catch(Exception ex)
			{
				logger.Error(ex);
				logger.ErrorFormat("f= {0}", inv);
				inv = Documents.PostRegisterForms.InventoryList;
				code =  GALRIRIX.Common.DataMap.CodeAndDescriptionAttribute.GetCode(inv);
			}
			Documents.Generate(code, new Documents.Inventory(inventories), SaveXML);
		}


		/// <summary>
		/// Вывод на печать/в файл реестра
		/// </summary>
		/// <param name="register">Реестр - коллекция отправляемых и доставляемых ОПС объектов, для печати.</param>
		/// <param name="custom_registries">Набор кастомных реестров - выбирается, в случае использования в реестре нестандартной формы вывода.</param>
		/// <param name="SaveXML">Сохранить ли в XML? </param>
		public void PrintRegistry(IPostRegister register, IList custom_registries, bool SaveXML)
		{
			SaveSettings();
			

			Documents.PostRegisterForms form;
			string code;
			if (m_iRegistryForm == 0)
			{
				// если не был выбран стандартный вариант, то необходимо его определить
				// и наполним массивы
				
				IList variantsToShow = this.GetListOfAvailableRegisterVariantToShow(custom_registries);
				// A data file is generated before any template is looked for, so it is written
				// even when the built-in path is used below.
				ReportRtfTemplates.GenerateDataFile(register);


				foreach(PostRegisterVariantToShow variant in variantsToShow)
				{
					if (variant.isStandard == m_RegistryIsStandardForm && variant.iCustomBlank == m_iRegistryIndexCustomForm)
					{
						ReportRtfTemplates.GenerateAndOpenFileRTF(variant.ToFileName(), CreateContextFrom(register));
						return;
					}
				}
				
				foreach(PostRegisterVariantToShow variant in variantsToShow)
				{
					string fileName = variant.ToFileName();
					if (fileName != null && fileName != "")
					{
						ReportRtfTemplates.GenerateAndOpenFileRTF(variant.ToFileName(), CreateContextFrom(register));
						return;
					}
				}
			}

			// Unlike the inventory path, a GetCode failure here is not caught.
			form = m_iRegistryForm == -1 ? Documents.PostRegisterForms.PostRegister_f1 :
				(Documents.PostRegisterForms) m_iRegistryForm;
			code =  GALRIRIX.Common.DataMap.CodeAndDescriptionAttribute.GetCode(form);
			Documents.Generate(code, new Documents.PostRegister(register), SaveXML);

		}


		public void PrintIncomingRegistry(IPostRegister register, IList custom_registries, bool SaveXML)
		{
			SaveSettings();

			Documents.PostRegisterForms form;
			string code;
			if (m_iIncomingRegistryForm == 0)
			{
				// если не был выбран стандартный вариант, то необходимо его определить
				// и наполним массивы
				
				IList variantsToShow = this.GetListOfAvailableIncomingRegisterVariantToShow(custom_registries);
				ReportRtfTemplates.GenerateDataFile(register);


				foreach(PostRegisterVariantToShow variant in variantsToShow)
				{
					if (variant.isStandard == m_IncomingRegistryIsStandardForm && variant.iCustomBlank == m_iIncomingRegistryIndexCustomForm)
					{
						ReportRtfTemplates.GenerateAndOpenFileRTF(variant.ToFileName(), CreateContextFrom(register));
						return;
					}
				}
				
				foreach(PostRegisterVariantToShow variant in variantsToShow)
				{
					string fileName = variant.ToFileName();
					if (fileName != null && fileName != "")
					{
						ReportRtfTemplates.GenerateAndOpenFileRTF(variant.ToFileName(), CreateContextFrom(register));
						return;
					}
				}
			}

			form = m_iIncomingRegistryForm == -1 ? Documents.PostRegisterForms.PostRegister_f1 :
				(Documents.PostRegisterForms) m_iIncomingRegistryForm;
			code =  GALRIRIX.Common.DataMap.CodeAndDescriptionAttribute.GetCode(form);
			Documents.Generate(code, new Documents.PostRegister(register), SaveXML);
		}

#endregion

		/// <summary>
		/// Набор описей для передачи в контекст шаблона.
		/// </summary>
		internal class InventoryContainer
		{
			/// <summary>
			/// Wraps the array so that the template sees it as the single property "Inventory".
			/// </summary>
			private IInventory[] m_Inventory;

			[Property("Inventory", "", "")]
			public IInventory[] Inventory
			{
				get {return m_Inventory;}
				private set {m_Inventory = value;}
			}

			public InventoryContainer(IInventory[] Inventory)
			{
				this.Inventory = Inventory;
			}
		}
	}
}
