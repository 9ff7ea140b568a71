/*
 * Extends the replica worker with success and error counters that only code in the same assembly
 * can set.
 */
using System.Timers;

namespace GALRIRIX.SyncData
{
    public class BackgroundWorkerSync : BackgroundWorkerCreateReplica
    {
        public int CountSuccess { get; internal set; }

        public int CountError { get; internal set; }

        public BackgroundWorkerSync()
        {
        }

    }
}
