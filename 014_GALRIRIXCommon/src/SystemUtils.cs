using System;

namespace GALRIRIX.Common
{
	/// <summary>
	/// Сведения о системе.
	/// </summary>
	public class SystemUtils
	{
		private SystemUtils()
		{
		}

		public enum WindowsVersion
		{
			Unknown = 0,
			Windows2000 = 1,
			WindowsXP = 2,
			WindowsServer2003 = 3,
			WindowsVista = 4,
			Windows7 = 5,
			Windows8 = 6,
			Windows10 = 7
		}

		/// <summary>
		/// The version of Windows the program runs on, as a WindowsVersion value; Unknown off Windows.
		/// </summary>
		public static int GetWindowsVersion()
		{
			OperatingSystem os = Environment.OSVersion;
			if (os.Platform != PlatformID.Win32NT)
				return (int)WindowsVersion.Unknown;
			Version v = os.Version;
			if (v.Major == 5)
				return (int)(v.Minor == 0 ? WindowsVersion.Windows2000 : v.Minor == 1 ? WindowsVersion.WindowsXP : WindowsVersion.WindowsServer2003);
			if (v.Major == 6)
				return (int)(v.Minor == 0 ? WindowsVersion.WindowsVista : v.Minor == 1 ? WindowsVersion.Windows7 : WindowsVersion.Windows8);
			return (int)(v.Major > 6 ? WindowsVersion.Windows10 : WindowsVersion.Unknown);
		}
	}
}
