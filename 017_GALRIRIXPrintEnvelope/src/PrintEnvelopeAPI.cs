using System.Collections;
using System.Windows.Forms;
using GALRIRIX.PrintEnvelope;
using GALRIRIX.PrintEnvelope.CustomBlank;

namespace GALRIRIX.PrintEnvelopeAPI
{
	/// <summary>
	/// Вход в печать конвертов для программы
	/// </summary>
	public sealed class PrintEnvelope
	{
		private PrintEnvelope()
		{
		}

		/// <summary>
		/// Предварительный просмотр и печать конвертов по данным
		/// </summary>
		public static void ShowPrintPreview(IWin32Window owner, Data[] dataarr)
		{
			UI.ShowPrintPreview(owner, dataarr);
		}

		/// <summary>
		/// Имена зарегистрированных шаблонов -- бланков из папки стандартных бланков
		/// </summary>
		public static IList GetRegisterTemplateNames()
		{
			ArrayList names = new ArrayList();
			foreach (ICustomBlank blank in Manager.Instance.InternalContainerBlanks)
				names.Add(blank.Name);
			return names;
		}
	}
}
