/*
 * Abstract base for the Massa kinds; it adds an integer Number and a Name to the note and delete
 * behavior of Mock.ObjectItem. Its Type reports typeof(Massa), so each concrete kind has to
 * override Type for the importers' exact type checks to match it.
 */
using System;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Massa
{
    #region IMassa Members
    public abstract class Massa: Mock.ObjectItem, IMassa
    {
        /// <summary>
        /// Number defaults to 0 and Name to null until an importer sets them.
        /// </summary>
        private int m_Number;
        #region m_Number issues
        public int Number
        {
            get { return m_Number; }
            set { m_Number = value; }
        }
        #endregion

        private string m_Name;
        #region m_Name issues
        public string Name
        {
            get { return m_Name; }
            set { m_Name = value; }
        }
        #endregion

        public override Type Type
        {
            get
            {
                return typeof(Massa);
            }
        }

        protected Massa()
        {
        }

    }
    #endregion
}
