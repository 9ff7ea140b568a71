/*
 * Exposes a single COM-visible log method that writes debug messages to the supplied log4net
 * logger.
 */
using System.Runtime.InteropServices;
using log4net;

namespace GALRIRIX.GARTARO.Analytics.Forms
{
	[ComVisibleAttribute(true)]
	public class ExternalFunctions
	{
		private ILog _log;
        public ExternalFunctions(ILog log)
        {
            _log = log;
        }

		public void log(object msg)
		{
			_log.Debug(msg);
		}
	}
}
