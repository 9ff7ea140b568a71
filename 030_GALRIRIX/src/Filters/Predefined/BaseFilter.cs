using System.Collections;
using GALRIRIX.Filters.Interface;

namespace GALRIRIX.Filters.Predefined
{
		/// <summary>
		/// Родительский класс для сгенеренных классов запросов
		/// </summary>
		public class BaseFilter
		{
				protected NamedCustomDBFilter m_All;
				public NamedCustomDBFilter All
				{
						get { return m_All; }
				}

				/// <summary>
				/// Returns null here; callers must handle a missing collection unless a derived
				/// class overrides it.
				/// </summary>
				public virtual ICollection Filters
				{
						get { return null; }
				}
		}
}
