using System;
using System.Collections.Generic;
using System.Data;

namespace GALRIRIX.GARTARO.Search
{
    /// <summary>
    /// Data rows changed or deleted: the type is a group string of SearchResultGroupConverter
    /// ("contact", "procedure"...).
    /// </summary>
    public class UpdateEventArgs : EventArgs
    {
        public UpdateEventArgs(string type, List<DataRow> data)
        {
            Type = type;
            Data = data;
        }

        public string Type { get; private set; }

        public List<DataRow> Data { get; private set; }
    }

    public class DeleteEventArgs : EventArgs
    {
        public DeleteEventArgs(string type, List<Guid> ids)
        {
            Type = type;
            Ids = ids;
        }

        public string Type { get; private set; }

        public List<Guid> Ids { get; private set; }
    }

    /// <summary>
    /// The one place that tells the object index of changed and deleted data; LuceneChangeListener
    /// listens to it.
    /// </summary>
    public class LuceneObserver
    {
        private static readonly LuceneObserver instance = new LuceneObserver();

        public static LuceneObserver Instance
        {
            get { return instance; }
        }

        public event EventHandler<UpdateEventArgs> DataUpdateEvent;
        public event EventHandler<DeleteEventArgs> DataDeleteEvent;

        public void DataUpdated(SearchResultGroup group, List<DataRow> data)
        {
            if (DataUpdateEvent != null)
                DataUpdateEvent(this, new UpdateEventArgs(SearchResultGroupConverter.EnumToString(group), data));
        }

        public void DataDeleted(SearchResultGroup group, List<Guid> ids)
        {
            if (DataDeleteEvent != null)
                DataDeleteEvent(this, new DeleteEventArgs(SearchResultGroupConverter.EnumToString(group), ids));
        }
    }
}
