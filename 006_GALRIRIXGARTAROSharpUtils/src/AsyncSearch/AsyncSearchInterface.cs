using System;
using System.Collections.Generic;

namespace GALRIRIX.GARTARO.SharpUtils.AsyncSearch
{
    /// <summary>
    /// Task life-cycle states shared by search dispatchers.
    /// </summary>
    public enum State
    {
        Start,//Task has inited call any methods for start task processing
        Wait, //Task search processed and wait any signal
        Started, //Task is about to start
        GotResult,//Task get searcher result
        NextPortion,//Dispatcher initialize call to search for next portion
        OnPortion, //Dispatcher receive new data portion
        Done//All task done
    }

    public interface ISearcher : IDisposable
    {
        System.Collections.IEnumerable Find(Object Conditions);
        IEnumerable<Object> Search(Object objSearch);
        bool EnableSearch { get; set; }
    }

    public interface IRequest
    {
        Object Conditions { set; }
    }

    public interface IRevisionedRequest : IRequest
    {
        int Revision { get; }
        /// <summary>
        /// Copies this request into the argument only when this one is newer, returning whether it
        /// did.
        /// </summary>
        bool TryToCopyToIfNewer(IRevisionedRequest copyTask);
    }

    public interface IDispatcher
    {
        /// <summary>
        /// Callback fired for each portion of results found.
        /// </summary>
        Action<int,Object> OnFindPortion { set; }
    }

    public interface ICustomPaused
    {
        /// <summary>
        /// Pause length used by the dispatcher between steps.
        /// </summary>
        int pause { get; set; }
    }

    public interface IRevisionedRequestDispatcher : IRevisionedRequest, IDispatcher
    {
    }

    public interface ISearcherDispatcher : IRevisionedRequestDispatcher
    {
        ISearcher Searcher { get; set; }
    }

    public interface IState
    {
        State State { get; set; }
    }

    public interface IRevisionedDispatcher : IDispatcher
    {
        IRevisionedRequest RequestToListenTo { set; }
    }
}
