/*
 * Adds nothing to the timed background worker beyond a parameterless constructor.
 */
using System.Timers;

namespace GALRIRIX.SyncData
{
    public class BackgroundWorkerCreateReplica : BackgroundWorkerTimer
    {
        public BackgroundWorkerCreateReplica()
        {
        }
    }
}
