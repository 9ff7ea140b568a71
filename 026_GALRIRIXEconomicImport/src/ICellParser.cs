/*
 * Declares a parser that writes a text value into an economic item.
 */
using System;
using GALRIRIX.BLL;

namespace GALRIRIX.Economic.Import
{
	public interface ICellParser
	{
		string Name { get; set; }
		string Type { get; }
		char Id    { get; }
		void ParseToItem(string txt, IEconomicItem em);
	}
}
