using System.Net;

namespace GALRIRIX.GARTARO.Analytics.API
{
    /// <summary>
    /// Клиент WebClient с возможность указания занятости - IsWorking.
    /// </summary>
    public class NetClient : WebClient
    {
        #region Constructors
        /// <summary>
        /// Конструктор.
        /// Инициализация клиента, с занятостью = false.
        /// </summary>
        public NetClient() : base()
        {
            // A new client starts free, so the pool can hand it out immediately.
            IsWorking = false;
        }
        #endregion

        #region Properties

        /// <summary>
        /// Plain flag without synchronisation. It is set and cleared only by the request methods
        /// around each call.
        /// </summary>
        private bool _isWorking;

        /// <summary>
        /// Занят ли клиент, true - занят, false - свободен.
        /// </summary>
        public bool IsWorking
        {
            get { return _isWorking; }
            set { this._isWorking = value; }
        }

        #endregion
    }
}
