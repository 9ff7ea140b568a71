/*
 * Shows user messages through Alert and reads key state from user32 GetKeyState. Where user32 or
 * its entry point cannot be loaded, it falls back to Control.ModifierKeys.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using GALRIRIX.Common;

namespace GALRIRIX.PrintEnvelope
{
	/// <summary>
	/// Сообщения пользователю и состояние клавиш
	/// </summary>
	public class CommonUtils
	{
		[DllImport("user32.dll", EntryPoint = "GetKeyState")]
		private static extern short User32GetKeyState(int nVirtKey);

		public static void AlertWarning(IWin32Window owner, string text)
		{
			Alert.Warning(owner, text);
		}

		public static bool AlertYesNo(IWin32Window owner, string text)
		{
			return Alert.YesNo(owner, text);
		}

		/// <summary>
		/// Отрицательно, пока клавиша нажата. Без user32 (Mono) известны только Ctrl, Shift и Alt.
		/// </summary>
		public static short GetKeyState(int key)
		{
			try
			{
				return User32GetKeyState(key);
			}
			catch (Exception ex) when (ex is DllNotFoundException || ex is EntryPointNotFoundException)
			{
				// Maps a virtual key code to its modifier flag, e.g. ShiftKey to Keys.Shift. Any
				// other key maps to None and so reads as not pressed.
				Keys modifier = (Keys)key == Keys.ControlKey ? Keys.Control : (Keys)key == Keys.ShiftKey ? Keys.Shift : (Keys)key == Keys.Menu ? Keys.Alt : Keys.None;
				// -1 gives the negative result the caller expects for a held key. An unheld key
				// gives 0.
				return (short)(modifier != Keys.None && (Control.ModifierKeys & modifier) == modifier ? -1 : 0);
			}
		}

		public static short GetKeyState(Keys key)
		{
			return GetKeyState((int)key);
		}
	}
}
