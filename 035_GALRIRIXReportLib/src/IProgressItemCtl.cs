using System.Windows.Forms;

namespace GALRIRIX.ReportLib
{
	/// <summary>
	/// Interface for all progress item controls
	/// </summary>
	public interface IProgressItemCtl
	{
		/// <summary>
		/// Result of this progress item generation			
		/// </summary>
		DialogResult Result
		{
			// Uses the Windows Forms DialogResult values to report how this item ended.
			get;
		}
	}
}
