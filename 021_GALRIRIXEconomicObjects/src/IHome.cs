/*
 * Declares the home operations that each create one blank record of an importable kind inside a
 * given transaction. Mock.Home and Smart.Home implement it, and importers fill the returned record
 * with CopyTo.
 */
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects;

namespace GALRIRIX.Economic.Objects
{
    public interface IHome: IHomeBase
    {
        IAccountTransaction AddIncome(GALRIRIX.BLL.ITransaction t);
        IAccountTransaction AddOutcome(GALRIRIX.BLL.ITransaction t);
        IMassaObject AddMassaObject(GALRIRIX.BLL.ITransaction t);
        IMassaCash AddMassaCash(GALRIRIX.BLL.ITransaction t);
        IMassaNDS AddMassaNDS(GALRIRIX.BLL.ITransaction t);
        IMassaDeptorsDebt AddMassaDeptorsDebt(GALRIRIX.BLL.ITransaction t);
    }
}
