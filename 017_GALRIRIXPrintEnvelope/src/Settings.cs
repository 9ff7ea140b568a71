/*
 * Holds the envelope-printing options as public fields and properties, which XmlSerializer writes
 * whole. GetInstance loads once and caches the result; a missing file gives defaults silently, and
 * a failed read is logged and also gives defaults. Per-format offsets and frame flags live in
 * arrays sized by EnvelopeSize.End. DefaultEnvOffset copies one format's entry into the current
 * fields, while SaveAEnvOffset and SaveAEnvDrawFrames write current values into both. SaveToWriter
 * lists the public instance fields by reflection.
 */
using System;
using System.Collections;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using System.Xml.Serialization;
using log4net;

namespace GALRIRIX.PrintEnvelope
{
	/// <summary>
	/// Настройки печати конвертов. Одна на процесс, хранится XML-файлом в папке данных
	/// пользователя (SaveSettings пишет, GetInstance при первом обращении читает).
	/// Массивы arrayA* индексируются значением EnvelopeSize: у каждого формата свои смещения и рамки.
	/// </summary>
	public class Settings
	{
		private static readonly ILog log = LogManager.GetLogger(typeof(Settings));
		/// <summary>
		/// Cached after the first GetInstance; later calls return the same object even if the file
		/// changes on disk.
		/// </summary>
		private static Settings instance;

		/// <summary>
		/// A static field, so assigning it redirects FileName and DirectoryLogs on their next read.
		/// </summary>
		public static string Folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "GALRIRIX", "PrintEnvelope");

		public static string FileName { get { return Path.Combine(Folder, "settings.xml"); } }

		public static string DirectoryLogs
		{
			get
			{
				string path = Path.Combine(Folder, "Logs");
				// Runs on every read of the property; CreateDirectory does nothing when the folder
				// exists.
				Directory.CreateDirectory(path);
				return path;
			}
		}

		public static Settings GetInstance()
		{
			if (instance == null)
				instance = Load();
			return instance;
		}

		private static Settings Load()
		{
			try
			{
				if (File.Exists(FileName))
					using (StreamReader reader = new StreamReader(FileName))
						return (Settings)new XmlSerializer(typeof(Settings)).Deserialize(reader);
			}
			catch (Exception ex)
			{
				// Any failure, malformed XML included, ends with defaults, and the unread file
				// stays until SaveSettings overwrites it.
				log.Error("Настройки печати конвертов не прочитаны", ex);
			}
			return new Settings();
		}

		public void SaveSettings()
		{
			// StreamWriter does not create folders, so the folder is created first; the whole file
			// is rewritten.
			Directory.CreateDirectory(Folder);
			using (StreamWriter writer = new StreamWriter(FileName))
				new XmlSerializer(typeof(Settings)).Serialize(writer, this);
		}

		/// <summary>
		/// Все настройки строками "имя=значение", для лога печати
		/// </summary>
		public void SaveToWriter(TextWriter writer)
		{
			// Only public instance fields are listed; properties such as APathStdLbk and the
			// XmlIgnore lists are not.
			foreach (FieldInfo f in GetType().GetFields(BindingFlags.Public | BindingFlags.Instance))
			{
				object value = f.GetValue(this);
				IEnumerable list = value as IEnumerable;
				// Strings are IEnumerable too, so they are excluded and print whole. Arrays are
				// joined with ';', so arrayADrawFrames prints as True;True;...
				if (list != null && !(value is string))
				{
					ArrayList items = new ArrayList();
					foreach (object item in list) items.Add(item);
					value = string.Join(";", items.ToArray());
				}
				writer.WriteLine("{0}={1}", f.Name, value);
			}
		}

		#region Пути к стандартным бланкам
		/// <summary>
		/// Пути к стандартным бланкам берутся из места установки (папка Lbk рядом с программой),
		/// а не из APathStdLbk и APathStdLbkImg
		/// </summary>
		public bool IsRegistryStdLbkPath = true;

		private string aPathStdLbk = string.Empty;
		private string aPathStdLbkImg = string.Empty;

		public string APathStdLbk
		{
			// When the flag is true, the stored value is kept and serialized but not returned;
			// clearing the flag brings it back.
			get { return IsRegistryStdLbkPath ? Path.Combine(Application.StartupPath, "Lbk") : aPathStdLbk; }
			set { aPathStdLbk = value; }
		}

		public string APathStdLbkImg
		{
			get { return IsRegistryStdLbkPath ? Path.Combine(Application.StartupPath, "Lbk") : aPathStdLbkImg; }
			set { aPathStdLbkImg = value; }
		}
		#endregion

		#region Формат и бланки
		public EnvelopeSize AEnvelopeSize = EnvelopeSize.EnvelopeC5;
		public EnvelopeSize ADefaultEnvelopeSize = EnvelopeSize.EnvelopeC5;
		public EnvelopeSize ADefaultForm119Size = EnvelopeSize.Form119_new;
		public int ACustomBlankIndex = -1;
		public int ACustomBlankNotificationIndex = -1;
		public int ACountBlank;
		/// <summary>
		/// Встроенные форматы (числовые значения EnvelopeSize) в списке выбора
		/// </summary>
		public string[] ListBlanks = BuildListBlanks();

		private static string[] BuildListBlanks()
		{
			// Holds one entry per EnvelopeSize value below CustomBlank, as its number in text:
			// values 0, 1 and 2 give "0", "1" and "2".
			string[] list = new string[(int)EnvelopeSize.CustomBlank];
			for (int i = 0; i < list.Length; i++) list[i] = i.ToString();
			return list;
		}

		/// <summary>
		/// Rebuilt from EnvelopeSpec.BuildCommonList on each read and filtered by isNotify; it is
		/// never saved.
		/// </summary>
		[XmlIgnore]
		public IList StandardEnvelopeBlankSpecs { get { return StandardSpecs(false); } }

		[XmlIgnore]
		public IList StandardNotifyBlankSpecs { get { return StandardSpecs(true); } }

		private static IList StandardSpecs(bool notify)
		{
			ArrayList list = new ArrayList();
			foreach (EnvelopeSpec spec in EnvelopeSpec.BuildCommonList())
				if (spec.isNotify == notify) list.Add(spec);
			return list;
		}
		#endregion

		#region Бумага и печать
		public bool AIgnoreSize;
		public bool AFixSizeA4;
		public bool ATranspose;
		public bool APageOdd = true;
		public bool APageEven = true;
		public bool AEvenOdd;
		public bool APrintSomeEnv;
		public bool APrintReversed;
		public bool APrintBorder;
		public bool IsRealPrinter;
		public float AMarginLeft = 5;
		public float AMarginTop = 5;
		public float AMarginRight = 5;
		public float AMarginBottom = 5;
		#endregion

		#region Что печатать и подсвечивать
		public bool ADrawFrames = true;
		public bool ADrawBigDigits = true;
		public bool ADrawFrom = true;
		public bool ADrawLogo;
		public bool AHighlightPage = true;
		public bool AHighlightPrintableArea;
		public bool AShowFieldsArea;
		public bool AAddNoteToAddress;
		public bool AAddNumberToNote;
		#endregion

		#region Размещение конверта
		public float AXEnvOffset;
		public float AYEnvOffset;
		public AlignMode AEnvAligmnentH = AlignMode.Middle;
		public AlignMode AEnvAligmnentV = AlignMode.Middle;
		/// <summary>
		/// Every format index below End has a slot: frames default to drawn and offsets to 0.
		/// </summary>
		public bool[] arrayADrawFrames = Filled(true);
		public float[] arrayAXEnvOffset = new float[(int)EnvelopeSize.End];
		public float[] arrayAYEnvOffset = new float[(int)EnvelopeSize.End];

		private static bool[] Filled(bool value)
		{
			bool[] array = new bool[(int)EnvelopeSize.End];
			for (int i = 0; i < array.Length; i++) array[i] = value;
			return array;
		}

		/// <summary>
		/// Left и Right меняются местами, остальное как есть
		/// </summary>
		public static AlignMode Revert(AlignMode mode)
		{
			// Values other than Left and Right, such as Middle or None, are returned unchanged.
			return mode == AlignMode.Left ? AlignMode.Right : mode == AlignMode.Right ? AlignMode.Left : mode;
		}

		/// <summary>
		/// Берет смещения и рамки, сохраненные для формата
		/// </summary>
		public static void DefaultEnvOffset(Settings settings, EnvelopeSize size)
		{
			int i = (int)size;
			// Sizes outside 0..End-1 leave the current offsets and frame flag unchanged.
			if (i < 0 || i >= (int)EnvelopeSize.End) return;
			settings.AXEnvOffset = settings.arrayAXEnvOffset[i];
			settings.AYEnvOffset = settings.arrayAYEnvOffset[i];
			settings.ADrawFrames = settings.arrayADrawFrames[i];
		}

		public void SaveAEnvOffset(float x, float y)
		{
			// The current offsets are updated even when AEnvelopeSize is out of range. The slot is
			// chosen by AEnvelopeSize, so that field must be set before the call.
			AXEnvOffset = x;
			AYEnvOffset = y;
			int i = (int)AEnvelopeSize;
			if (i < 0 || i >= (int)EnvelopeSize.End) return;
			arrayAXEnvOffset[i] = x;
			arrayAYEnvOffset[i] = y;
		}

		public void SaveAEnvDrawFrames(bool drawFrames, EnvelopeSize size)
		{
			// Follows the same pattern as SaveAEnvOffset, but the format comes from the parameter.
			ADrawFrames = drawFrames;
			int i = (int)size;
			if (i >= 0 && i < (int)EnvelopeSize.End) arrayADrawFrames[i] = drawFrames;
		}
		#endregion

		#region Логотип
		public string ALogoFilename = string.Empty;
		public float ALogoX = 10;
		public float ALogoY = 10;
		public float AWidthLogo = 40;
		public float AHeightLogo = 20;
		public AlignMode ALogoAligmnentH = AlignMode.None;
		public AlignMode ALogoAligmnentV = AlignMode.None;
		public bool ALogoFill;
		public bool ALogoKeepProportion = true;
		public bool ALogoUseImageSize;
		#endregion

		#region Данные по умолчанию
		public string ADefaultPhone = string.Empty;
		public string ADefaultPostOffice = string.Empty;
		public string ToName = string.Empty;
		public string ToAddr = string.Empty;
		public string ToIndex = string.Empty;
		public string FromName = string.Empty;
		public string FromAddr = string.Empty;
		public string FromIndex = string.Empty;

		/// <summary>
		/// Конверт из запомненных адресов; пустые заменяются образцом
		/// </summary>
		public Data CreateEnvelopeData()
		{
			Data data = new Data();
			data.FillSampleData();
			// An empty value keeps the sample from FillSampleData; a null value is not equal to ""
			// and replaces the sample with null.
			if (ToName != "") data.ToName = ToName;
			if (ToAddr != "") data.ToAddr = ToAddr;
			if (ToIndex != "") data.ToIndex = ToIndex;
			if (FromName != "") data.FromName = FromName;
			if (FromAddr != "") data.FromAddr = FromAddr;
			if (FromIndex != "") data.FromIndex = FromIndex;
			return data;
		}
		#endregion

		#region Окно предварительного просмотра
		/// <summary>Ширина окна</summary>
		public int ni = 800;
		/// <summary>Высота окна</summary>
		public int nj = 600;
		/// <summary>Левый край окна</summary>
		public int nk = 50;
		/// <summary>Верхний край окна</summary>
		public int b = 50;
		/// <summary>Окно развернуто</summary>
		public bool nl;
		#endregion
	}
}
