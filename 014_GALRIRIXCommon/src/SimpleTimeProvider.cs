/*
 * Supplies the current local time from DateTime.Now as an ITimeProvider.
 */
using System;

namespace GALRIRIX.Common
{
	public class SimpleTimeProvider : ITimeProvider
	{
        public DateTime Now
        {
            get
            {
                return DateTime.Now;
            }
        }
	}
}
