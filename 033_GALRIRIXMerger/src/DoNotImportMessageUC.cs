using System.Drawing;
using System.Windows.Forms;

namespace GALRIRIX.Merger
{
	/// <summary>
	/// Shown in place of the field table when the imported object is ignored.
	/// </summary>
	public class DoNotImportMessageUC : UserControl
	{
		public DoNotImportMessageUC()
		{
			Label label = new Label();
			label.Text = "Объект не будет импортирован.";
			label.TextAlign = ContentAlignment.MiddleCenter;
			label.Dock = DockStyle.Fill;
			Controls.Add(label);
			Visible = false;
		}
	}
}
