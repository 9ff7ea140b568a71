/*
 * Declares a check of an economic item that reports warnings through a by-reference list.
 */
using GALRIRIX.BLL;
using System.Collections;

namespace GALRIRIX.Economic.Import
{
	public interface IChecker
	{
		void Check(IEconomicItem em, ref ArrayList warnings);
	}
}
