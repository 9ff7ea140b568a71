/*
 * Loads an image from a manifest resource in the given type's assembly.
 */
using System;
using System.Drawing;
using System.IO;
using System.Reflection;

namespace GALRIRIX.Common.UI.Helpers
{
	public class ImageHelper
	{
		private ImageHelper()
		{
		}
		/// <summary>
		/// Возвращает картинку из указанного ресурса
		/// </summary>
		public static Image LoadImageFromResurce(Type t, string name)
		{
			Assembly assembly = t.Assembly;
			// The type's namespace prefixes the resource name, and a missing resource yields null
			// instead of an exception.
			Stream stream = assembly.GetManifestResourceStream(t, name);
			
			if(stream == null)
				return null;

			return Image.FromStream(stream);
		}
	}
}
