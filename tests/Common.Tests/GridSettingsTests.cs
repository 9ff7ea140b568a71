using System.IO;
using System.Xml;
using GALRIRIX.Common.UI.Grids;
using GALRIRIX.Common.UI.Helpers;
using GALRIRIX.Common.USettings;
using Xceed.Grid;
using Xunit;

namespace Common.Tests
{
	public class GridSettingsTests
	{
		[Fact]
		public void AUserViewOfAGridIsSavedAndReadBack()
		{
			string path = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "UserSettings.xml");
			UserSettings store = new UserSettings(path);
			GridSettings view = new GridSettings("MailOut grid", "", "Мой вид", false);
			GridHelper.FillGridSettings(view, new ColumnInfo[] {
				new ColumnInfo("number", "Номер", 60, true, true, SortDirection.Descending, 0),
				new ColumnInfo(1, "is_return", "Возврат", 70, true, false, GridColumnTypes.Bool) });
			store.SafeAddGridSettings(view);
			store.Save();

			GridSettings read = (GridSettings)new UserSettings(path).GetUserGridSettings("MailOut grid", "", true)[0];
			Assert.Equal("MailOut grid.Мой вид", read.Key);
			ColumnSettings number = read.GetColumnSettings("number");
			Assert.Equal(SortDirection.Descending, number.SortDirection);
			Assert.Equal(0, number.VisibleIndex);
			Assert.Equal(1, read.GetColumnSettings("is_return").VisibleIndex);
			Assert.False(read.GetColumnSettings("is_return").Visible);
			Assert.Single(read.GetVisibleColumns());

			XmlDocument file = new XmlDocument();
			file.Load(path);
			Assert.Equal("DSSettings", file.ChildNodes[0].LocalName);
		}
	}
}
