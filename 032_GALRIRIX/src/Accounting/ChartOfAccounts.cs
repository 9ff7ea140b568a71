/*
 * Wraps a late-bound chart-of-accounts object from 1C; all of its behavior, including parent
 * registration and disposal, comes from BaseObject.
 */
using GALRIRIX.Interop.Application1C.Interfaces;
using GALRIRIX.Interop.Application1C;
using GALRIRIX.Interop.Application1C.Objects;

namespace Accounting
{
	/// <summary>
	/// Summary description for ChartOfAccounts8.
	/// </summary>
	internal class ChartOfAccounts : BaseObject, IChartOfAccounts
	{
		public ChartOfAccounts(object parent) : base(parent)
		{
		}
	}
}
