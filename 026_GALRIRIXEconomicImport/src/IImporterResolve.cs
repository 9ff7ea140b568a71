/*
 * Declares how an importer records duplicate-item conflicts and, inside a transaction, updates
 * merges for them through a resolver, working against a settable home.
 */
using GALRIRIX.BLL;

namespace GALRIRIX.Economic.Import
{
// ReSharper disable InconsistentNaming
	public interface IImporterResolve
// ReSharper restore InconsistentNaming
	{
		IHomeBase Home { get; set; }
		void SafeRegisterConflict(DuplicatedEconomicItemException de);
		void SafeUpdateMergeBasedOnNewConflict(ITransaction t, DuplicatedEconomicItemException de, IResolver resolver);
	}
}
