using System;
using System.Media;
using System.Reflection;
using System.Text;
using System.Windows.Forms;

namespace GALRIRIX.Common
{
	/// <summary>
	/// The few Windows calls the controls make, done through WinForms itself since user32 and
	/// uxtheme are not there: a message goes straight to the control's WndProc, the beep is the
	/// system sound, and no visual style theme is reported.
	/// </summary>
	public class WinAPI
	{
		public const int WM_LBUTTONDOWN = 0x201;
		public const int WM_LBUTTONUP = 0x202;
		public const int MK_LBUTTON = 0x1;
		public const int MK_SHIFT = 0x4;
		public const int MK_CONTROL = 0x8;

		private WinAPI()
		{
		}

		public static int MakeLong(int low, int high)
		{
			return (high << 16) | (low & 0xFFFF);
		}

		public static int SendMessage(IntPtr hWnd, int msg, int wParam, int lParam)
		{
			Control control = Control.FromHandle(hWnd);
			if (control == null)
				return 0;
			object[] args = new object[] { Message.Create(hWnd, msg, (IntPtr)wParam, (IntPtr)lParam) };
			typeof(Control).GetMethod("WndProc", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(control, args);
			return (int)((Message)args[0]).Result;
		}

		public static bool MessageBeep(int type)
		{
			SystemSounds.Beep.Play();
			return true;
		}

		public static int GetCurrentThemeName(StringBuilder themeFileName, int maxNameChars, StringBuilder colorBuff, int maxColorChars, StringBuilder sizeBuff, int maxSizeChars)
		{
			themeFileName.Length = 0;
			colorBuff.Length = 0;
			sizeBuff.Length = 0;
			return 0;
		}
	}
}
