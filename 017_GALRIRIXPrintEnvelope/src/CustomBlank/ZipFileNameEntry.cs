/*
 * Holds a pair of path strings, CurrentPath and Path, set together through the constructor.
 */
using System.IO;

namespace GALRIRIX.PrintEnvelope.CustomBlank
{
	public class ZipFileNameEntry
	{
		public string CurrentPath;
		public string Path;

		public ZipFileNameEntry(string CurrentPath, string Path)
		{
			this.CurrentPath = CurrentPath;
			this.Path		 = Path;
		}
	}
}
