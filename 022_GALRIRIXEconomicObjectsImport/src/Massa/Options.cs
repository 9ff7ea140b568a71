/*
 * Massa import options; both the copy constructor and Load only forward to OptionsBase.Load.
 */
using System;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
	[Serializable]
	public class Options : OptionsBase
	{
		public Options() { }
		public Options( Options o ) { Load( o ); }
		public void Load( Options o )
		{
			base.Load( o );
		}
	}
}
