/*
 * Static helpers that show a MessageBox with a fixed caption and icon for each kind of message.
 * YesNo and OkCancel turn the button pressed into a bool. ShowErrorBox shows an exception in
 * FormError instead of a MessageBox.
 */
using System;
using System.Windows.Forms;
using GALRIRIX.Common.Forms;

namespace GALRIRIX.Common
{
	/// <summary>
	/// Сообщения пользователю
	/// </summary>
	public class Alert
	{
		/// <summary>
		/// The private constructor prevents instances, since all members are static.
		/// </summary>
		private Alert()
		{
		}

		public static void Info(IWin32Window owner, string text)
		{
			MessageBox.Show(owner, text, "Информация", MessageBoxButtons.OK, MessageBoxIcon.Information);
		}

		public static void Warning(IWin32Window owner, string text)
		{
			MessageBox.Show(owner, text, "Внимание", MessageBoxButtons.OK, MessageBoxIcon.Warning);
		}

		public static void Error(IWin32Window owner, string text, Exception exception)
		{
			// With a null exception only the text is shown. Otherwise the exception's Message
			// follows it on a new line.
			if (exception != null)
				text += Environment.NewLine + exception.Message;
			MessageBox.Show(owner, text, "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error);
		}

		public static bool YesNo(IWin32Window owner, string text)
		{
			return MessageBox.Show(owner, text, "Вопрос", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes;
		}

		public static bool OkCancel(IWin32Window owner, string text)
		{
			// Cancel, or closing the box, returns false.
			return MessageBox.Show(owner, text, "Вопрос", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) == DialogResult.OK;
		}

		/// <summary>
		/// Shows the exception in the error dialog.
		/// </summary>
		public static void ShowErrorBox(Exception exception)
		{
			// The form is disposed once the modal dialog closes.
			using (FormError form = new FormError(exception))
				form.ShowDialog();
		}
	}
}
