/*
 * Static helpers for the search UI. They get enum display text from DescriptionAttribute, turn
 * shell icons into WPF images, and prepare queries for Lucene. FuzzySearchPrepare escapes the
 * whole query and appends a trailing-wildcard term for each word longer than two characters.
 * ReplaceSpecials doubles backslashes first and then escapes each Lucene special character, so the
 * backslashes it adds are not escaped again.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Interop;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Windows;

namespace GALRIRIX.GARTARO.Search
{
	public class Utils
	{
		public const string BS = "\\";
		public const char AST = '*';

		[DllImport("shell32.dll", EntryPoint = "ExtractAssociatedIcon")]
		private static extern IntPtr ExtractAssociatedIcon(
		  IntPtr hInst, StringBuilder lpIconPath, out ushort lpiIcon);

		[DllImport("user32.dll", SetLastError = true)]
		private static extern bool DestroyIcon(IntPtr hIcon);

		public static string FormatEnum(Enum val)
		{
			FieldInfo fi = val.GetType().GetField(val.ToString());
			var attrs = (DescriptionAttribute[])fi.GetCustomAttributes(typeof(DescriptionAttribute), false);
			// Falls back to the enum member's name when it has no Description attribute.
			return (attrs.Length > 0) ? attrs[0].Description : val.ToString();
		}

        public static ImageSource GetFileIcon(string fileName)
        {
            ImageSource result = null;
            // Non-existent paths skip the shell call entirely and return null.
            if (File.Exists(fileName) || Directory.Exists(fileName))
            {
                ushort uiIcon;
                StringBuilder strB = new StringBuilder(fileName);
                IntPtr handle = ExtractAssociatedIcon(IntPtr.Zero, strB, out uiIcon);
                // The handle from ExtractAssociatedIcon is wrapped without copying; disposing the
                // wrapper does not release it, so it is destroyed explicitly.
                Icon myIcon = Icon.FromHandle(handle);

                try
                {
                    result =
                      System.Windows.Interop.Imaging.CreateBitmapSourceFromHIcon(
                        myIcon.Handle,
                        new Int32Rect(0, 0, myIcon.Width, myIcon.Height),
                        BitmapSizeOptions.FromEmptyOptions());
                }
                finally
                {
                    if (myIcon != null)
                        myIcon.Dispose();
                    // The icon handle is released in finally, so it is freed even when bitmap
                    // creation throws.
                    DestroyIcon(handle);
                }
            }

            return result;
        }

        public static string FuzzySearchPrepare(string query)
        {
            // A null separator splits on any whitespace. Runs of spaces yield empty words, which
            // the length check then drops.
            string[] words = query.Split(null);
            StringBuilder result = new StringBuilder(ReplaceSpecials(query, false));
            // Example: query "ab report" gives "ab report report*", that is the escaped query plus
            // report*, since ab is too short.
            foreach (string word in words)
            {
                // Ищем нечётко только если длина слова больше 2х сиволов
                if (word.Length > 2)
                    result.AppendFormat(" {0}*", ReplaceSpecials(word.Trim(new char[] { AST, '?', '"' }), false));
            }

            return result.ToString().TrimEnd();
        }

        public static List<string> LUCENE_SPECIALS = new List<string>() 
        {
			"+", "-", "&", "|", "!", "(", ")", "{", "}", "[", "]", "^", "\"", "~", "*", "?", ":" 
		};

        public static string ReplaceSpecials(string query, bool removeast)
        {
            string result = query.Trim();
            // Backslashes must be doubled before specials are escaped. In the reverse order, the
            // escapes just added would be doubled too.
            result = result.Replace(BS, BS + BS);

            if (removeast) result = Cleaning(result);

            foreach (string spec in LUCENE_SPECIALS)
            {
                // Each special is replaced wherever it occurs, e.g. a:b becomes a\:b.
                result = result.Replace(spec, BS + spec);
            }
            return result;
        }

        /// <summary>
        /// Removes asterisks that start a word. It repeatedly replaces space-asterisk with a space,
        /// then strips leading asterisks, so "*ab **cd" becomes "*ab *cd", then "*ab cd", and
        /// finally "ab cd".
        /// </summary>
        private static string Cleaning(string text)
        {
            string result = text;

            string ASTs = " " + AST;
            while (result.Contains(ASTs))
            {
                result = result.Replace(ASTs, " ");
            }
            while (result.Length > 0 && result[0] == AST)
            {
                result = result.Remove(0, 1);
            }

            return result.Trim();
        }
	}
}
