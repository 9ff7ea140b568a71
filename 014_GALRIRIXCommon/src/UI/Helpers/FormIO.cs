/*
 * Copies values between text boxes and variables. input true writes the value into the box, and
 * false reads the box back into the ref argument. StringUtil does the formatting and parsing for
 * currency, dates and integers.
 */
using System;
using System.Windows.Forms;

namespace GALRIRIX.Common.UI.Helpers
{
	/// <summary>
	/// Summary description for FormIO.
	/// </summary>
	public class FormIO
	{
		protected FormIO()
		{
		}

		/// <summary>
		/// Null becomes empty text, and longer strings are cut to MaxLength. For example, MaxLength
		/// 5 turns "abcdefg" into "abcde".
		/// </summary>
		protected static void SafeAssign(TextBox ctl, string s)
		{
			if (s != null)
				ctl.Text = s.Length <= ctl.MaxLength ? s : s.Substring(0, ctl.MaxLength);
			else
				ctl.Text = string.Empty;
		}

		public static void MapText(TextBox ctl, ref string str, bool input)
		{
			if (input)
			{
				SafeAssign(ctl,str);
			}
			else 
			{
				str = ctl.Text;
			}
		}


		/// <summary>
		/// Only the write direction goes through SafeAssign, so read-back parsing sees whatever the
		/// box holds.
		/// </summary>
		public static void MapCurrency(TextBox ctl, ref decimal val, bool input)
		{
			if (input)
			{
				SafeAssign(ctl,StringUtil.FormatCurrency(val));
			}
			else 
			{
				val = StringUtil.ParseCurrency(ctl.Text);
			}
		}

		public static void MapDate(TextBox ctl, ref DateTime val, bool input)
		{
			if (input)
			{
				SafeAssign(ctl, StringUtil.FormatDate(val));
			}
			else 
			{
				val = StringUtil.ParseDate(ctl.Text);
			}
		}


		public static void MapInt(TextBox ctl, ref int val, bool input)
		{
			if (input)
			{
				SafeAssign(ctl, val.ToString());
			}
			else 
			{
				val = StringUtil.ParseInt(ctl.Text);
			}
		}
		


		public static void ClearText (TextBox ctl)
		{
			ctl.Text = string.Empty;
		}
	}
}
