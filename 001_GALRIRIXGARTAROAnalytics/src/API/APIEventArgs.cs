using System;

namespace GALRIRIX.GARTARO.Analytics.API
{
    /// <summary>
    /// Аргументы для передачи информации об ошибке, возникшей в API.
    /// </summary>
    public class APIEventArgs : EventArgs
    {
        /// <summary>
        /// Ошибка, которая возникла в API
        /// </summary>
        public Exception Exception { get; private set; }

        /// <summary>
        /// Конструктор - инициализация объекта с ошибкой.
        /// </summary>
         public APIEventArgs(Exception e)
         {
             // Holds the original error that was caught inside the API.
             this.Exception = e;
         }     
    }  
}
