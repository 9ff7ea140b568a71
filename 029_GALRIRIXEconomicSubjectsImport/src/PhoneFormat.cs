/*
 * Writes a cell's text as the subject's phone.
 */
using System;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.Import
{
    public class PhoneFormat : ICellParser
    {

		#region Constants

		
		public const string _name = "Телефон";
		#endregion

		#region ICellParser
		public string Name
		{
			get {return _name;}
			set {}
		}
		public string Type
		{
			get
			{
				return OutType.Subject;
			}
		}
		public char Id
		{
			get {return 'S';}
		}
		/// <summary>
		/// Unlike most parsers here, empty text is also written. An item that is not IPhoned makes
		/// the as-cast null, and the assignment throws NullReferenceException.
		/// </summary>
		public void ParseToItem(string txt, IEconomicItem em)
		{
            (em as GALRIRIX.Economic.Subjects.IPhoned).Phone=txt;
        }
		#endregion
        public static PhoneFormat Instance = new PhoneFormat();
    }

}
