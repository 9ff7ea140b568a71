/*
 * Exposes a get-only, untyped list that holds custom fields.
 */
using System.Collections;
using GALRIRIX.BLL;

namespace GALRIRIX.Economic.Import
{
	public interface ICustomFields
	{
		IList CustomFields { get; }
	}
}
