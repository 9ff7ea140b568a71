/*
 * Flags a progress handler writes back to the running process.
 */
using System;

namespace GALRIRIX.Common
{
	public class ProgressStopPauseEventArgs:EventArgs 
	{
		public bool m_Pause;
		public bool m_Stop;
	}
}
