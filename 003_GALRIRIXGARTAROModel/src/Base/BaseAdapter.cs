/*
 * Abstract base class whose subclasses each return their data as a DataTable through GetTable.
 */
using System.Data;

namespace GALRIRIX.GARTARO.Model.Base
{
    public abstract class BaseAdapter
    {
        public abstract DataTable GetTable();
    }
}
