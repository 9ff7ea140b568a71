namespace GALRIRIX.Interop.Application1C.Interfaces
{
	/// <summary>
	/// Chart of accounts (план счетов) of the 1C platform; only passed on as a value.
	/// </summary>
	public interface IChartOfAccounts
	{
	}
}
