/*
 * Exposes a user filter store, the filter specifications and a filter type name.
 */
namespace GALRIRIX.Filters.UserDefined
{
    public interface IUserFilterState
    {
        GALRIRIX.Filters.UserDefined.UserFilter UserFilterInstance { get; }
        GALRIRIX.Filters.Interface.FilterItemsSpecs FilterSpecifications { get; }
        string UserFilterType { get; }
    }
}
