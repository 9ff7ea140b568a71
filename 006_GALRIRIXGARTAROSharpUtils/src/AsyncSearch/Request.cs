/*
 * Keeps search conditions together with a revision counter. Every Conditions assignment increments
 * the counter, even when the value is equal to the old one. TryToCopyToIfNewer lets a worker pull
 * both values only when its own copy differs.
 */
namespace GALRIRIX.GARTARO.SharpUtils.AsyncSearch
{
    public class Request : IRevisionedRequest
    {
        public int m_Revision  = 0;
        public object m_Conditions = null;
        #region IRevisionedRequest Members
        /// <summary>
        /// Возвращает текущую ревизию
        /// </summary>
        public int Revision { get { lock (this) { return m_Revision; } } }
        public virtual object Conditions
        {
            get { lock (this) { return m_Conditions; } }
            set
            {
                lock (this) 
                {
                    m_Conditions = value;
                    m_Revision++; 
                }
            }
        }

        /// <summary>
        /// "Newer" means any differing revision. Example: a source at 3 and a target at 2 copies
        /// both fields and returns true, and a repeat call returns false. The argument is cast to
        /// Request, so other IRevisionedRequest types throw.
        /// </summary>
        public bool TryToCopyToIfNewer(IRevisionedRequest arequest)
        {
            Request request = (Request)arequest;
            lock (this)
            {
                if (m_Revision == request.Revision) return false;
                lock (request)
                {
                    request.m_Revision = m_Revision;
                    request.m_Conditions = m_Conditions;
                }
                return true;
            }
        }

        #endregion
    }
}
