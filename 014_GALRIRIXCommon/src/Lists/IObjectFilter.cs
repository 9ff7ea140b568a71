namespace GALRIRIX.Common.Lists
{
	/// <summary>
	/// Says whether an object passes a filter.
	/// </summary>
	public interface IObjectFilter
	{
		bool IsOkFor(object o);
	}
}
