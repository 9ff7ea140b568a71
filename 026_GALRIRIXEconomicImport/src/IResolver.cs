/*
 * Declares merging inside a transaction: given an old item and a merged item, return the resulting
 * item.
 */
using GALRIRIX.BLL;

namespace GALRIRIX.Economic.Import
{
	public interface IResolver
	{
		IEconomicItem ResolveMerge(ITransaction t, IEconomicItem old, IEconomicItem merged);
	}
}
