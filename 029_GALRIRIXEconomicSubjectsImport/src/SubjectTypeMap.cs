/*
 * Holds a static, shared name-to-index lookup for subject types.
 */
using System.Collections.Generic;

namespace GALRIRIX.Economic.Subjects.Import {
	class SubjectTypeMap {
		internal static Dictionary<string, int> type_indexes;
	}
}
