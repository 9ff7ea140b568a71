/*
 * Platform versions; r1C77 aliases Platform77, both 4; none is -1.
 */
using System;

namespace GALRIRIX.Interop.Application1C
{
	public enum Version
	{
		none	= -1,
		Platform77	= 4,
		r1C77	= Platform77,
		r1С80	= 5,
		r1С81 = 6

	}
}
