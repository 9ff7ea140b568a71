/*
 * Declares a custom field as a pair of read-write name and value strings.
 */
namespace GALRIRIX.Economic.Import
{
	public interface ICustomField
	{
		string Name { get; set; }
		string Value { get; set; }
	}
}
