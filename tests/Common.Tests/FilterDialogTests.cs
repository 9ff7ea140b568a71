/*
 * Drives two filter UI pieces without a user. One is the template dialog, which asks for the value
 * of a filter condition and writes it back into the filter; the other is the filter list control,
 * loaded with no saved filters. Controls are found by name at any depth, and the assembly
 * attribute runs tests one at a time.
 */
using System.Windows.Forms;
using GALRIRIX.Filters.Controls;
using GALRIRIX.Filters.Dialogs;
using GALRIRIX.Filters.UserDefined;
using GALRIRIX.Filters.Interface;
using GALRIRIX.Filters.Common;
using Xunit;

// WinForms under Mono wants one thread at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Common.Tests
{
	public class FilterDialogTests
	{
		/// <summary>
		/// Searches depth-first through all nested controls and returns the first one whose Name
		/// matches, or null if none does.
		/// </summary>
		private static Control Find(Control parent, string name)
		{
			foreach (Control c in parent.Controls)
			{
				Control found = c.Name == name ? c : Find(c, name);
				if (found != null)
					return found;
			}
			return null;
		}

		[Fact]
		public void TemplateDialogPutsTheAskedValueIntoTheOpenCondition()
		{
			NamedCustomDBFilter filter = FilterTests.NewFilter();
			using (FilterTemplateDialog dialog = new FilterTemplateDialog(new FilterTemplateDialogArguments(filter, null)))
			{
				dialog.Show();
				Assert.Equal("Должники", dialog.Text);
				// The value uses a space as the thousands separator and a comma for decimals, and
				// the test expects it to be parsed as 5000.50.
				Find(dialog, "txtValue").Text = "5 000,50";
				((Button)dialog.AcceptButton).PerformClick();
			}

			// The debt condition, the second field filter, is the one NewFilter leaves unfilled,
			// so the dialog asks for its value and marks it filled.
			NumberFieldFilter debt = (NumberFieldFilter)filter.FieldFilters[1];
			Assert.Equal(5000.50m, debt.ValueToCompareWith);
			Assert.Equal(CompareNumberVariants.More, debt.CompareNumberVariant);
			Assert.True(debt.IsFilled);
		}

		/// <summary>
		/// The filter state uses a user filter type that has no saved filters, and its field
		/// specifications are null.
		/// </summary>
		private class NoFilters : IUserFilterState
		{
			public UserFilter UserFilterInstance { get { return UserFilter.Instance; } }
			public FilterItemsSpecs FilterSpecifications { get { return null; } }
			public string UserFilterType { get { return "NoFiltersOfThisType"; } }
		}

		[Fact]
		public void FilterListWithNoFiltersLoadsEmpty()
		{
			using (FilterListControl list = new FilterListControl())
			{
				bool selectedNone = false;
				// The flag is set only if DataLoad raises the select event with a null Filter.
				list.FilterListSelectEvent += (sender, ea) => selectedNone = ea.Filter == null;
				list.DataLoad(null, new EditFiltersDialogLoadEventArgs(new System.Collections.ArrayList(), new NoFilters()));
				Assert.True(selectedNone);
			}
		}
	}
}
