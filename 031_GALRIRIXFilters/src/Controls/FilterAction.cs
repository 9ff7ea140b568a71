/*
 * Names three filter actions: creating a new filter, changing one, or cloning one.
 */
namespace GALRIRIX.Filters.Controls
{
	public enum FilterAction
	{
		NewFilter, ChangeFilter, CloneFilter
	}
}
