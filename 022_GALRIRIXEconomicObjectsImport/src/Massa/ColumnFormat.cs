/*
 * A column format whose parsers are resolved by id from the PredefinedMassa set that matches the
 * static TypeMassa.
 */
using System;
using System.Collections;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
    [Serializable]
    public class ColumnFormat : ColumnFormatBase
    {
		public ColumnFormat() { }

        /// <summary>
        /// Public and static, so changing it redirects the parser lookup of every column. The
        /// default, IMassaObject, selects PredefinedObject.
        /// </summary>
        public static Type TypeMassa = typeof (IMassaObject);

		public ColumnFormat( string name, ArrayList parsers, bool mandatory ) : base( name, parsers, mandatory ) { }
		public override ICellParser FindParserById( char id ) 
        {
            PredefinedMassa predefined = PredefinedMassa.GetPredefined(TypeMassa);
            return predefined.FindParserById(id);
        }
	}
}
