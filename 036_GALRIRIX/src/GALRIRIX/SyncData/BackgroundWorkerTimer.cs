/*
 * Runs a BackgroundWorker alongside a one-second timer that tracks elapsed time and estimates the
 * time left from the last reported progress. When a run starts, the worker stamps StartTime and
 * starts the timer. On each tick it updates TimePassed and TimeLeft and raises EventTimerTick.
 * When the run completes, or the worker is disposed, the timer is stopped. Work code can poll
 * SuspendCancellationPending to pause while Suspend is set. It can report progress scaled into a
 * sub-range with the four-argument ReportProgress.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Timers;
using System.Threading;


namespace GALRIRIX.SyncData
{
    public class BackgroundWorkerTimer : BackgroundWorker
    {
        /// <summary>
        /// Created per run in the DoWork handler and stopped on completion or disposal.
        /// </summary>
        System.Timers.Timer m_Timer;

        public delegate void DelegateTimerTick();

        DelegateTimerTick EventOnTimerTick;

        /// <summary>
        /// Both accessors swap the handler in a compare-exchange retry loop. This keeps concurrent
        /// subscriptions from losing each other's handlers.
        /// </summary>
        public event DelegateTimerTick EventTimerTick
        {
            add
            {
                DelegateTimerTick oldHandler;
                DelegateTimerTick currentHandler = EventOnTimerTick;
                do
                {
                    oldHandler = currentHandler;
                    DelegateTimerTick newHandler = (DelegateTimerTick)Delegate.Combine(oldHandler, value);
                    // If another thread replaced the delegate after it was read, the exchange
                    // fails. The loop then retries with the newer value.
                    currentHandler = Interlocked.CompareExchange<DelegateTimerTick>(
                                        ref EventOnTimerTick, newHandler, oldHandler);
                } while (currentHandler != oldHandler);
            }
            remove
            {
                DelegateTimerTick oldHandler;
                DelegateTimerTick currentHandler = EventOnTimerTick;
                do
                {
                    oldHandler = currentHandler;
                    DelegateTimerTick newHandler = (DelegateTimerTick)Delegate.Remove(oldHandler, value);
                    currentHandler = Interlocked.CompareExchange<DelegateTimerTick>(
                                        ref EventOnTimerTick, newHandler, oldHandler);
                } while (currentHandler != oldHandler);
            }
        }



        public DateTime StartTime { get; protected set; }

        public TimeSpan TimePassed { get; protected set; }

        public TimeSpan TimeLeft { get; protected set; }

        public int Progress { get; protected set; }

        public bool Suspend { get; set; }


        public BackgroundWorkerTimer()
        {
            // These are attached in the constructor, so each start stamps StartTime and starts the
            // timer before any DoWork handlers attached later run.
            DoWork += new DoWorkEventHandler(BackgroundWorkerTimer_DoWork);
            RunWorkerCompleted += new RunWorkerCompletedEventHandler(BackgroundWorkerTimer_RunWorkerCompleted);
            ProgressChanged += new ProgressChangedEventHandler(BackgroundWorkerTimer_ProgressChanged);
        }

        /// <summary>
        /// Check for suspension
        /// </summary>
        public bool SuspendCancellationPending
        {
            get
            {
                // Blocks the calling thread, checking every 200 ms, for as long as Suspend stays
                // true. It then returns the ordinary cancellation flag.
                while (Suspend)
                {
                    Thread.Sleep(200);
                }

                return CancellationPending;
            }
        }

        private void BackgroundWorkerTimer_DoWork(object sender, DoWorkEventArgs e)
        {
            StartTime = DateTime.Now;

            // Stops any timer left over from an earlier run before a new one replaces it.
            Dispose(m_Timer);

            // Elapsed fires about every second on a thread-pool thread, not on the worker thread.
            m_Timer = new System.Timers.Timer(1000);
            m_Timer.Elapsed += new ElapsedEventHandler(OnTimedEvent);
            m_Timer.Start();
        }

        void BackgroundWorkerTimer_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            Dispose(m_Timer);
        }

        void BackgroundWorkerTimer_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            // Caches the last reported percentage, which the tick handler uses for its time-left
            // estimate.
            Progress = e.ProgressPercentage;
        }

        void OnTimedEvent(object sender, ElapsedEventArgs e)
        {
            TimePassed = DateTime.Now - StartTime;

            // Progress 25 after 30 s gives 30 × (100/25 − 1) = 90 s left. Progress 100 gives 0,
            // and progress 0 gives no estimate, so the result is 0.
            double sec = (Progress > 0) ? TimePassed.TotalSeconds * (100.0 / Progress - 1.0) : 0;
            TimeLeft = new TimeSpan(0, 0, (int)sec);

            OnEventTimerTick();
        }

        /// <summary>
        /// Trigger event if that have attached
        /// </summary>
        void OnEventTimerTick()
        {
            // Listeners stop receiving ticks once cancellation has been requested.
            if (EventOnTimerTick != null && !CancellationPending)
            {
                EventOnTimerTick();
            }
        }

        /// <summary>
        /// Trigger event ReportProgress
        /// </summary>
        /// <param name="count">Count of iterations</param>
        /// <param name="current">Current iteration</param>
        /// <param name="min">low limit gow progress bar</param>
        /// <param name="max">low limit gow progress bar</param>
        public void ReportProgress(int count, int current, int min, int max)
        {
            // Maps step current of count into the band min..max. For example, count 10, current 5,
            // min 20 and max 60 give 50 %, then 20 + 50 × 40 / 100 = 40.
            double percent = (double)current / count * 100;

            double range = max - min;

            percent = min + percent * range / 100;

            ReportProgress((int)percent);
        }

        protected override void Dispose(bool disposing)
        {
            Dispose(m_Timer);

            base.Dispose(disposing);
        }

        /// <summary>
        /// Resets TimeLeft to zero whether or not a timer exists, then stops and disposes the given
        /// timer.
        /// </summary>
        void Dispose(System.Timers.Timer timer)
        {
            TimeLeft = new TimeSpan();

            if (timer != null)
            {
                timer.Stop();
                timer.Dispose();
                timer = null;
            }
        }

    }
}
