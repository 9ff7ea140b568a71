/*
 * Declares the delegate type for events about filter lists, passing the sender and a
 * FilterListEventArgs payload.
 */
using System.Windows.Forms;

using GALRIRIX.Common.DataMap;
using GALRIRIX.Common;
using GALRIRIX.Filters.DBReportService;
using GALRIRIX.Filters;
using GALRIRIX.UserRight.Common;
using GALRIRIX.Filters.Common;
using log4net;

namespace GALRIRIX.Filters.Interface
{
    #region Delegates defined for filter
    public delegate void FilterListEventHandler(object sender, FilterListEventArgs e);
    #endregion
}
