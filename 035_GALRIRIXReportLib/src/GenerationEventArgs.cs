/*
 * Carries a step count: the total for GenerationInit, or the number of added steps for
 * GenerationUpdate.
 */
using System;

namespace GALRIRIX.ReportLib {
	/// <summary>
	/// Summary description for GenerationEventArgs.
	/// </summary>
	public class GenerationEventArgs : EventArgs {
	//==================================
		private int _count;
		public int Count { get { return this._count; } }

		public GenerationEventArgs(int count) { _count = count; }
	}
}
