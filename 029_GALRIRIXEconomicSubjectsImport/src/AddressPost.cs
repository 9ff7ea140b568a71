/*
 * Represents the postal address column as an address-type cell parser: fixed labels, the 'R' id
 * and a shared static instance, whose parsing only records the column name in a shared
 * address-type list.
 */
using System;
using System.Linq;
using GALRIRIX.Economic.Subjects;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.Import
{
	public class AddressPost: ICellParser, ITypeAddress
	{
		public string typeAddress { get { return "Почтовый"; } }

		public char Id { get { return 'R'; } }

		public const string nameAddr = "Почтовый адрес";

		public string Name { get { return nameAddr; } set { } }

		public string Type { get { return "Address"; } }

		/// <summary>
		/// Ignores the cell text and the item; the Contains check keeps the name from being listed
		/// twice across rows.
		/// </summary>
		public void ParseToItem(string txt, IEconomicItem em)
		{
			if (!ParsersForColumnForm.typeAddress.Contains(nameAddr))
			{
				ParsersForColumnForm.typeAddress.Add(nameAddr);
			}
		}

		public static AddressPost Instance = new AddressPost();
	}
}
