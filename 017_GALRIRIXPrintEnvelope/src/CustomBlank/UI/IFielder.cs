/*
 * Contract for adding field specifications to, and removing them from, an implementing object.
 */
#region


#endregion

namespace GALRIRIX.PrintEnvelope.CustomBlank.UI
{
    public interface IFielder
    {
        void AddField(IFieldSpecification specification);
        void RemoveField(IFieldSpecification specification);
    }
}
