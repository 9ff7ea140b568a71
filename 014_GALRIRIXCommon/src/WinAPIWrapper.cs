using System.Diagnostics;

namespace GALRIRIX.Common
{
	/// <summary>
	/// Opens a file or address in the program the system gives for it.
	/// </summary>
	public class WinAPIWrapper
	{
		private WinAPIWrapper()
		{
		}

		public static void ShellExecute(string file)
		{
			ProcessStartInfo info = new ProcessStartInfo(file);
			info.UseShellExecute = true;
			Process.Start(info);
		}
	}
}
