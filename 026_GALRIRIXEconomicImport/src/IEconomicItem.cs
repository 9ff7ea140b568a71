/*
 * Declares an economic item as anything that exposes a System.Type value.
 */
using System;
using GALRIRIX.BLL;

namespace GALRIRIX.Economic.Import
{
	public interface IEconomicItem
	{
		System.Type Type { get; }
	}
}
