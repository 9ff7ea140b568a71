using System.Collections;
using GALRIRIX.GARTARO.Data.BO;

namespace GALRIRIX.GARTARO.DBUpdate
{
    /// <summary>Orders the debtors of a manager's debtor list by their GUID.</summary>
    public class GuidComparer : IComparer
    {
        public int Compare(object x, object y) => ((DeptorInfo)x).DeptorId.CompareTo(((DeptorInfo)y).DeptorId);
    }
}
