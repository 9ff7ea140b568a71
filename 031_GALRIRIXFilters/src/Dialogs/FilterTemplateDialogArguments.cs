/*
 * Carries the filter and the home object that FilterTemplateDialog passes to each condition
 * control.
 */
using GALRIRIX.Filters.Interface;

namespace GALRIRIX.Filters.Dialogs
{
	public class FilterTemplateDialogArguments
	{
		public NamedCustomDBFilter Filter;
		public object Home;

		public FilterTemplateDialogArguments( NamedCustomDBFilter filter, object home)
		{
			Filter = filter;
			Home = home;
		}
	}
}
