using System.Windows.Forms;

namespace GALRIRIX.ReportLib
{
	/// <summary>
	/// Interface for all element widgets
	/// </summary>
	public interface IElementWidget
	{
		/// <summary>
		/// The parent widget container
		/// </summary>
		Control Parent
		{
			// Same shape as Control.Parent, so a Windows Forms control can meet this through its
			// inherited members.
			get; set;
		}

		/// <summary>
		/// The dock way of this widget
		/// </summary>
		DockStyle Dock
		{
			// Same shape as Control.Dock, for the same reason as Parent.
			get; set;
		}

		/// <summary>
		/// Assign an element to this widget
		/// </summary>
		/// <param name="elem"></param>
		void Bind(IElement elem);

		/// <summary>
		/// Changes the widget values
		/// </summary>
		/// <param name="context"></param>
		void ApplyChanges(object context); 
	}
}
