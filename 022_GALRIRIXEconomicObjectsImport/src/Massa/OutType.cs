/*
 * Names of the massa out types, which match the third constructor argument of the massa parsers.
 */
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
    public class OutType : OutTypeBase
	{
		// Категории
		public const string Massa = "Massa";
		public const string MassaObject = "MassaObject";
        public const string MassaCash = "MassaCash";
        public const string MassaNDS = "MassaNDS";
        public const string MassaDeptorsDebt = "MassaDeptorsDebt";
	}
}
