/*
 * Exception that passes a message and an inner exception straight to System.Exception and adds
 * nothing else.
 */
using System;

namespace GALRIRIX.GARTARO.DBUpdate
{
    public class DBUpdateException : System.Exception
    {
        public DBUpdateException(String message, Exception ex) : base(message, ex)
        {
        }
    }
}
