using System;
using System.Collections;
using System.Windows.Forms;
using GALRIRIX.PrintEnvelope.CustomBlank;

namespace GALRIRIX.PrintEnvelope
{
	/// <summary>
	/// Cпецификация конверта -- связанные с ним метрики
	/// </summary>
	public class EnvelopeSpec
	{
		#region Поля

		/// <summary>
		/// Display text, built later by WriteTo from the paper sizes.
		/// </summary>
		private string m_Name; // отображаемое имя
		private string m_EnvelopeName; // имя из PaperSize
		private EnvelopeSize m_type; // тип конверта: стандартный, нестандартный, или символ (для CustomBlank)
		private bool m_isNotify;       // для нестандартных бланков --- это уведомление?
		/// <summary>
		/// Stays -1 for hard-coded types; holds the manager's blank index for custom blanks.
		/// </summary>
		private int m_iCustomBlank = -1; // индекс, если конверт спец-бланк

		public string Name { get { return m_Name; } }
		public string EnvelopeName { get { return m_EnvelopeName; } }
		public EnvelopeSize Type { get { return m_type; } }
		public bool isNotify { get { return m_isNotify; } }
		public int iCustomBlank { get { return m_iCustomBlank; } }
		#endregion Поля

		#region Конструктор

		/// <summary>
		/// конструктор: захват метрик
		/// </summary>
		public static EnvelopeSpec CreateHardCoded(EnvelopeSize aType)
		{
			EnvelopeSpec aSpec = new EnvelopeSpec();
			aSpec.m_type = aType;
			aSpec.m_iCustomBlank = -1;

			// Takes the paper name from the type's metrics; for hard-coded types the notify flag
			// is true only for Form 119 metrics.
			EnvelopeMetrics metrics = Factory.Metrics(aSpec.Type);
			aSpec.m_EnvelopeName = metrics.PaperSize.PaperName;
			aSpec.m_isNotify = metrics.IsForm119();
			return (aSpec);
		}

		/// <summary>
		/// конструктор: захват метрик для спец-бланка
		/// </summary>
		public static EnvelopeSpec CreateStandardCustom(int iCustomBlank)
		{
			EnvelopeSpec aSpec = new EnvelopeSpec();
			aSpec.m_type = EnvelopeSize.CustomBlank;
			aSpec.m_iCustomBlank = iCustomBlank;

			EnvelopeMetrics metrics = Factory.Metrics(aSpec.Type);
			aSpec.m_EnvelopeName = metrics.PaperSize.PaperName;
			// The notify flag is read from the manager's current blank, so the caller must set
			// CurrentIndex to iCustomBlank first.
			aSpec.m_isNotify = Manager.Instance.CurrentIsNotify;
			return (aSpec);
		}

		/// <summary>
		/// протяжка -- лишь в случае уже имеющихся метрик
		/// </summary>
		/// <param name="sizes"></param>
		internal void WriteTo(IEnumerable sizes)
		{
			// отображаемое имя
			m_Name = UCCommons.BuildEnvelopeString(Type, sizes);
		}

		/// <summary>
		/// Fills in the display name; until one of the WriteTo overloads runs, Name and ToString
		/// return null.
		/// </summary>
		internal void WriteTo(IEnumerable sizes, bool IgnoreSize, bool FixSizeA4)
		{
			m_Name = UCCommons.BuildEnvelopeString(Type, sizes, IgnoreSize, FixSizeA4);
		}

		/// <summary>
		/// конструктор -- для защиты исподнего. прошу
		/// </summary>
		protected EnvelopeSpec()
		{
		}

		#endregion Конструктор

		#region Метод

		public override String ToString()
		{
			return Name;
		}

		/// <summary>
		/// выставляет менеджеру путь к изображениям стандартных бланков
		/// </summary>
		public virtual void UpdateManagerImagePath()
		{
			// Points the manager at the standard blank images from the settings.
			Settings aSettings = Settings.GetInstance();
			CustomBlank.Manager aManager = CustomBlank.Manager.Instance;
			aManager.StdImgPath = aSettings.APathStdLbkImg;
		}

		/// <summary>
		/// возвращаем "стандартные" и "кастомовые" конверты в данном формате живут
		/// </summary>
		/// <returns></returns>
		internal static IList BuildCommonList()
		{
			// Builds the hard-coded types from the settings list, then one entry per internal
			// custom blank; the manager's current index is restored even if an entry fails to
			// build.
			Settings aSettings = Settings.GetInstance();
			CustomBlank.Manager aManager = CustomBlank.Manager.Instance;
			ArrayList aList = new ArrayList();

			// помним
			int iOrginalIndex = aManager.CurrentIndex;

			try
			{
				// сбрасываем текущий бланк
				aManager.CurrentIndex = -1;

				// добавляем захардкоженные
				foreach (String strForm in aSettings.ListBlanks)
				{
					if (strForm != null && strForm.Length > 0)
					{
						// Settings entries hold the numeric value of EnvelopeSize; empty or null
						// entries are skipped, and a non-numeric entry throws.
						EnvelopeSize aType = (EnvelopeSize)Convert.ToInt32(strForm);
						aList.Add(EnvelopeSpec.CreateHardCoded(aType));
					}
				}

				// добавляем "стандартные" кастомовые
				for (int i = 0; i < (aManager.InternalContainerBlanks.Length); ++i)
				{
					// CreateStandardCustom reads the current blank, so the index is moved to it
					// first.
					aManager.CurrentIndex = i;
					aList.Add(EnvelopeSpec.CreateStandardCustom(i));
				}
			}
			finally
			{
				// возвращаемся
				aManager.CurrentIndex = iOrginalIndex;
			}

			return (aList);
		}

		/// <summary>
		/// устанавливаем значения для CustomBlank-формата
		/// </summary>
		protected void SetCustomBlankIndex(int i)
		{
			m_type = EnvelopeSize.CustomBlank;
			m_iCustomBlank = i;
		}

		#endregion Метод
	}
}
