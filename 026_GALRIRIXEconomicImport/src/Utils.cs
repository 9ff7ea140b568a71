/*
 * Holds a shared log4net logger and a helper that makes read-only table views.
 */
using System.Data;

using System.IO.IsolatedStorage;

using log4net;


namespace GALRIRIX.Economic.Import
{
    public class Utils
    {
        public static readonly ILog Log = LogManager.GetLogger(typeof(Utils));

        /// <summary>
        /// The view forbids adding, editing and deleting rows through it; the table itself can
        /// still be changed.
        /// </summary>
        public static DataView CreateDataView(DataTable table)
        {
            DataView view = new DataView(table);
            view.AllowNew = false;
            view.AllowEdit = false;
            view.AllowDelete = false;
            return view;
        }
    }
}
