/*
 * Returns the layout metrics for an envelope size. A custom blank takes the current blank's entry
 * from CustomBlank.Manager, and every other size indexes PrintEnvelopeManager.EnvelopesMetrics by
 * its enum value.
 */
using log4net;
namespace GALRIRIX.PrintEnvelope
{
	/// <summary>
	/// Фабрика метрик конвертов и бланков
	/// </summary>
	public class Factory
	{
		public static EnvelopeMetrics Metrics( EnvelopeSize size )
		{
            log.DebugFormat("Metrics({0})", size);
			if ( size == EnvelopeSize.CustomBlank )
			{
				CustomBlank.Manager manager = CustomBlank.Manager.Instance;
				int iBlank = manager.CurrentIndex;
                log.DebugFormat("CustomBlank.Manager.Instance.Metrics.Length={0}", manager.Metrics.Length);
                log.DebugFormat("iBlank={0}", iBlank);
				return manager.Metrics[ iBlank ];
			}

			int sizei = (int)size;
			// A value outside the table, such as a negative value, returns null instead of
			// throwing.
			if ( 0 > sizei || sizei >= PrintEnvelopeManager.EnvelopesMetrics.Length)
				return null;

			return PrintEnvelopeManager.EnvelopesMetrics[ sizei ];
		}
        protected static ILog log = log4net.LogManager.GetLogger(typeof(Factory));
    }
}
