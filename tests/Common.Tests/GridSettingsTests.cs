/*
 * Round-trips user grid views and section settings through a UserSettings XML file. Each test
 * first writes through one UserSettings, then reads back through a new UserSettings on the same
 * path, so only what reached the file is checked.
 */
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
			// The folder has a random name and is not created here, so each run starts from a path
			// with no file in it.
			string path = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "UserSettings.xml");
			UserSettings store = new UserSettings(path);
			GridSettings view = new GridSettings("MailOut grid", "", "Мой вид", false);
			// The first column is visible and sorted descending at visible index 0. The second is
			// expected back at visible index 1 but hidden, so only one column counts as visible.
			GridHelper.FillGridSettings(view, new ColumnInfo[] {
				new ColumnInfo("number", "Номер", 60, true, true, SortDirection.Descending, 0),
				new ColumnInfo(1, "is_return", "Возврат", 70, true, false, GridColumnTypes.Bool) });
			store.SafeAddGridSettings(view);
			store.Save();

			// A view's key joins the grid name and the view name with a dot.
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
			// The root element of the saved file is DSSettings.
			Assert.Equal("DSSettings", file.ChildNodes[0].LocalName);
		}

		[Fact]
		public void ASectionKeepsItsGroupedViewAndFilterAcrossSaves()
		{
			string path = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "UserSettings.xml");
			UserSettings store = new UserSettings(path);
			GridSettings view = store.NewGridSettings("MailIn grid", "ivanov", "По адресату", true);
			GridHelper.FillGridSettings(view, new ColumnInfo[] {
				new ColumnInfo("sender", "Адресат", 200, true), new ColumnInfo("document_name", "Документ", 200, true) });
			// Setting the group list and then the single group "sender" leaves sender at
			// GroupIndex 0 and document_name ungrouped at -1.
			GridHelper.SetGroupsGridInfo(view, new string[] { "document_name", "sender" });
			GridHelper.SetGroupGridInfo(view, "sender");
			SectionSettings section = store.GetSafeSectionSettings("MailIn grid", "ivanov");
			FilterSettings filter = store.GetSafeFilterSettings("MailIn grid", "Входящие за месяц", "ivanov");
			filter.AddFilterParamSettings("date_in").ValueToCompare = "01.01.2024";
			section.Filter = filter;
			// The section is saved once with only its filter, then given its grid and saved again;
			// the read-back expects both the grid and the filter.
			store.Save();
			section.Grid = store.GetGridSettings("MailIn grid", "ivanov", "По адресату");
			store.Save();

			SectionSettings read = new UserSettings(path).GetSafeSectionSettings("MailIn grid", "ivanov");
			Assert.Equal(0, read.Grid.GetColumnSettings("sender").GroupIndex);
			Assert.Equal(-1, read.Grid.GetColumnSettings("document_name").GroupIndex);
			Assert.Equal("01.01.2024", read.Filter.GetFilterParamSettings("date_in").ValueToCompare);
			// Once FilterParams is cleared, looking up the parameter gives null rather than
			// throwing.
			read.Filter.FilterParams.Clear();
			Assert.Null(read.Filter.GetFilterParamSettings("date_in"));
		}
	}
}
