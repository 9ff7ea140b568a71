/*
 * Fills the envelope-type combo box: hard-coded forms and internal custom blanks come from
 * EnvelopeSpec.BuildCommonList, then each remaining custom blank up to Manager.Blanks.Length is
 * added through Create. Before each display name is built, the manager's CurrentIndex is moved to
 * that item's blank, and a finally block puts back the index that was current on entry. After each
 * add, the newest item is selected if it matches the saved envelope size, so the last match wins.
 */
using System;
using System.Windows.Forms;
using GALRIRIX.PrintEnvelope;
using GALRIRIX.PrintEnvelope.CustomBlank;

namespace GALRIRIX.PrintEnvelope.Fix
{
	/// <summary>
	/// фиксы механизма EnvelopeSpec -- для UI
	/// </summary>
	class EnvelopeSpecFix : GALRIRIX.PrintEnvelope.EnvelopeSpec
	{
		#region Конструкторы

		/// <summary>
		/// конструктор -- для защиты исподнего. прошу
		/// </summary>
		protected EnvelopeSpecFix()
			:
			base()
		{ }

		/// <summary>
		/// Builds a CustomBlank spec without fetching metrics, so EnvelopeName stays null and
		/// isNotify false; only the display name is set.
		/// </summary>
		public static EnvelopeSpecFix Create(int iCustomBlank, System.Collections.IEnumerable sizes, bool IgnoreSize, bool FixSizeA4)
		{
			EnvelopeSpecFix aSpec = new EnvelopeSpecFix();
			aSpec.SetCustomBlankIndex(iCustomBlank);
			aSpec.WriteTo(sizes, IgnoreSize, FixSizeA4);
			return (aSpec);
		}

		#endregion Конструкторы

		#region Методы

		public override void UpdateManagerImagePath()
		{
			CustomBlank.Manager aManager = CustomBlank.Manager.Instance;
			aManager.StdImgPath = null;
		}

		internal static void SelectLast(ComboBox cboxEnvelope)
		{
			cboxEnvelope.SelectedIndex = cboxEnvelope.Items.Count - 1;
		}

		/// <summary>
		/// Looks only at the last item: it is selected when its type equals the saved size and, for
		/// a custom blank, its index also equals iCustomBlank.
		/// </summary>
		internal static void SelectIfCurrent(ComboBox cboxEnvelope, int iCustomBlank)
		{
			Settings aSettings = Settings.GetInstance();
			CustomBlank.Manager aManager = CustomBlank.Manager.Instance;

			ComboBox.ObjectCollection oc = cboxEnvelope.Items;
			if (oc.Count > 0)
			{
				Object o = oc[oc.Count - 1];
				EnvelopeSpec aSpec = (EnvelopeSpec)o;
				if (aSpec.Type == aSettings.AEnvelopeSize)
				{
					if (aSpec.Type != EnvelopeSize.CustomBlank || iCustomBlank == aSpec.iCustomBlank)
					{
						SelectLast(cboxEnvelope);
					}
				}
			}
		}

		/// <summary>
		/// обновить содержимое ComboBox-а с типом конвертов
		/// </summary>
		/// <param name="cboxEnvelope"></param>
		internal static void FillEnvelopeCombo(ComboBox cboxEnvelope, System.Collections.IEnumerable sizes, bool IgnoreSize, bool FixSizeA4)
		{
			Settings aSetting = Settings.GetInstance();
			Manager aManager = CustomBlank.Manager.Instance;
			int iOriginal = aManager.CurrentIndex;

			try
			{
				ComboBox.ObjectCollection oc = cboxEnvelope.Items;
				oc.Clear();

				int iBlank = 0;
				System.Collections.IList aList = EnvelopeSpec.BuildCommonList();
				foreach (EnvelopeSpec aItem in aList)
				{
					aManager.CurrentIndex = aItem.iCustomBlank;
					aItem.WriteTo(sizes, IgnoreSize, FixSizeA4);
					oc.Add(aItem);
					SelectIfCurrent(cboxEnvelope, iOriginal);
					// Ends one past the last listed blank, so the next loop starts at the first
					// blank not yet added; if the list ends with a hard-coded form (index -1) this
					// is 0.
					iBlank = aItem.iCustomBlank + 1;
				}

				for (; iBlank < aManager.Blanks.Length; ++iBlank)
				{
					aManager.CurrentIndex = iBlank;
					oc.Add(Create(iBlank, sizes, IgnoreSize, FixSizeA4));
					SelectIfCurrent(cboxEnvelope, iOriginal);
				}
			}
			finally
			{
				aManager.CurrentIndex = iOriginal;
			}
		}

		#endregion Методы
	}
}
