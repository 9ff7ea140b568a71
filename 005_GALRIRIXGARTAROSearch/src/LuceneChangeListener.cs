/*
 * Routes index changes to background workers: it builds an update worker and a delete worker on
 * the same index path and subscribes to the LuceneObserver singleton's update and delete events,
 * so each event starts the matching worker with the event's type and data.
 */
using System;
using GALRIRIX.GARTARO.Data;

namespace GALRIRIX.GARTARO.Search {
    public class LuceneChangeListener {
        private readonly LuceneObjectWorker _watcher = null;
        private readonly LuceneDeleteWorker _delWatcher = null;
        public LuceneChangeListener(string path) {
            _watcher = new LuceneObjectWorker(path);
            _delWatcher = new LuceneDeleteWorker(path);
            LuceneObserver.Instance.DataUpdateEvent += OnDataChanged;
            LuceneObserver.Instance.DataDeleteEvent += OnDataChanged;
        }

        /// <summary>
        /// Reports and stops only the update worker; the delete worker is not consulted.
        /// </summary>
        public bool IsBusy {
            get { return _watcher.IsBusy; }
        }

        public void CancelAsync() {
            _watcher.Stop();
        }

        private void OnDataChanged(object sender, DeleteEventArgs e) {
             _delWatcher.Run(new LuceneDeleteWorker.ObjectDeleteParams(e.Type, e.Ids));
        }

        private void OnDataChanged(object sender, UpdateEventArgs e) {
           _watcher.Run(new LuceneObjectWorker.WorkArgument(e.Type, e.Data));
        }
    }
}
