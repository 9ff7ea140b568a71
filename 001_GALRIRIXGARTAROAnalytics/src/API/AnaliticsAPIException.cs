using System;

namespace GALRIRIX.GARTARO.Analytics.API
{

    /// <summary>
    /// Обертка для внутреннего исключения, которое возникло в процессе работы API
    /// </summary>
    public class AnaliticsAPIException : Exception
    {
        public Exception BaseException { get; private set; }

        /// <summary>
        /// The message is the request URL when thrown from the GetResponse methods. The original
        /// error is kept in BaseException rather than in InnerException.
        /// </summary>
        public AnaliticsAPIException(Exception e, string msg)
            : base(msg)
        {
            this.BaseException = e;
        }

        /// <summary>
        /// Same wrapper without a message: only BaseException carries the cause.
        /// </summary>
        public AnaliticsAPIException(Exception e)
            : base()
        {
            this.BaseException = e;
        }
    }
}
