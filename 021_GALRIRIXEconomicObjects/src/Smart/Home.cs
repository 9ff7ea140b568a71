/*
 * Wraps an original home together with a new Mock.Home buffer through HomeWriter, and every Add
 * call creates its record in the buffer rather than in the original. Its transactions are
 * Smart.Transaction instances, which write buffered items to the original home and clear the
 * buffer on rollback. The second constructor also passes an IChecker to the base, such as
 * Smart.LengthFieldsChecker.
 */
using GALRIRIX.Economic.Import;
using GALRIRIX.BLL;

namespace GALRIRIX.Economic.Objects.Smart
{
    public class Home: HomeWriter, IHome
    {
        /// <summary>
        /// Cast from the home stored by the base; it gives null if that home does not implement
        /// IHome.
        /// </summary>
        public IHome OriginalHome
        {
            get { return original_home as IHome; }
        }

        /// <summary>
        /// Cast from the buffer stored by the base; both constructors pass a new Mock.Home, so this
        /// is non-null unless the base replaces it.
        /// </summary>
        public Mock.Home BufferHome
        {
            get { return buffer_home as Mock.Home; }
        }

        public Home(IHome original_home) : base(original_home, new Mock.Home())
        {
        }

        public Home(IHome original_home, IChecker checker) : base(original_home, new Mock.Home(), checker)
        {
        }

        public override ITransaction StartTransaction()
        {
            return new Transaction(this);
        }

        #region IHome Members

        public IAccountTransaction AddIncome(GALRIRIX.BLL.ITransaction t)
        {
            return BufferHome.AddIncome(t);
        }

        public IAccountTransaction AddOutcome(GALRIRIX.BLL.ITransaction t)
        {
            return BufferHome.AddOutcome(t);
        }

        public IMassaObject AddMassaObject(GALRIRIX.BLL.ITransaction t)
        {
            return BufferHome.AddMassaObject(t);
        }

        public IMassaCash AddMassaCash(GALRIRIX.BLL.ITransaction t)
        {
            return BufferHome.AddMassaCash(t);
        }

        public IMassaNDS AddMassaNDS(GALRIRIX.BLL.ITransaction t)
        {
            return BufferHome.AddMassaNDS(t);
        }

        public IMassaDeptorsDebt AddMassaDeptorsDebt(GALRIRIX.BLL.ITransaction t)
        {
            return BufferHome.AddMassaDeptorsDebt(t);
        }

        #endregion
    }
}
