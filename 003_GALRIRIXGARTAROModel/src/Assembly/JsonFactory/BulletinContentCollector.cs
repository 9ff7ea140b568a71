/*
 * Implements IContentCollector as a stub: the constructor does nothing with assemblyID, and
 * GetContent returns an empty string for every instance.
 */
using GALRIRIX.GARTARO.Model.Assembly.Interfaces;

namespace GALRIRIX.GARTARO.Model.Assembly.JsonFactory
{
    public class BulletinContentCollector: GALRIRIX.GARTARO.Model.Assembly.Interfaces.IContentCollector
    {
        public BulletinContentCollector(string assemblyID)
        {
            
        }
        #region IContentCollector Members

        public object GetContent()
        {
            return string.Empty;
        }

        #endregion
    }
}
