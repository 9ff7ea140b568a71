/*
 * Names the embedded icons for the three quick-search modes and loads them from resources in this
 * class's namespace.
 */
using GALRIRIX.Common.UI.Helpers;

namespace GALRIRIX.Common.UI.Grids.Icons
{
	/// <summary>
	/// Summary description for BaseIconList.
	/// </summary>
	public class BaseIconList
	{
		public const string StartsWith = "up.png";
		public const string IndexOf = "mid.png";
		public const string EndsWith = "bot.png";

		public static System.Drawing.Image LoadImage(string name)
		{
			// A private instance is created only to get the type that locates the resource.
			return ImageHelper.LoadImageFromResurce(new BaseIconList ().GetType (), name);
		}
		
		private BaseIconList()
		{
		}
	}
}
