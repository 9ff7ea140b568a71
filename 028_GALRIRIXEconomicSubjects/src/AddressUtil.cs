/*
 * Static helpers for IAddress values with four string fields: copying, comparing, XML and CSV
 * output, XML input and display text. The CopyFromTo overloads form a chain in which each copies
 * its own field, casts down to the next overload, and ends in three plain address copies.
 * WriteToXml and ReadFromXml share the child element names, while the caller picks the wrapping
 * tag. The text builders join the non-empty parts with ", " in differing orders.
 */
using System;
using System.Xml;
using System.Text;
using System.IO;

using GALRIRIX.Common;
using GALRIRIX.Common.USettings;

namespace GALRIRIX.Economic.Subjects
{
	public class AddressUtil
	{
		public static void CopyFromTo(IAddress from, IAddress to)
		{
			to.AddressLine	= from.AddressLine;
			to.City			= from.City;
			to.Province		= from.Province;
			to.ZipCode		= from.ZipCode;
		}
		
		/// <summary>
		/// Uses string ==, so the test is ordinal and case-sensitive, and null does not equal an
		/// empty string.
		/// </summary>
		public static bool AreEqual(IAddress a1, IAddress a2)
		{
			return 
				(a1.AddressLine	== a2.AddressLine	&& 
				 a1.City		== a2.City			&& 
				 a1.Province	== a2.Province		&& 
				 a1.ZipCode		== a2.ZipCode		);
		}
		
		/// <summary>
		/// The casts pick the less derived overload at compile time, so the chain runs notify type,
		/// then default type, then the three addresses.
		/// </summary>
		public static void CopyFromTo(IFullDefNotifyAddressed from, IFullDefNotifyAddressed to)
		{
			to.AddressTypeForNotify = from.AddressTypeForNotify;	
			AddressUtil.CopyFromTo((IFullDefAddressed)from, (IFullDefAddressed)to);
		}

		public static void CopyFromTo(IFullDefAddressed from, IFullDefAddressed to)
		{
			to.DefaultAddressType = from.DefaultAddressType;						
			AddressUtil.CopyFromTo((IFullAddressed)from, (IFullAddressed)to);
		}

		public static void CopyFromTo(IFullAddressed from, IFullAddressed to)
		{
			AddressUtil.CopyFromTo(from.LegalAddress, to.LegalAddress);
			AddressUtil.CopyFromTo(from.Address, to.Address);
			AddressUtil.CopyFromTo(from.RealAddress, to.RealAddress);
		}

		/// <summary>
		/// Reads forward until the end element named tag or the end of input, so call it right
		/// after that tag's start element has been read. Elements with other names are passed over,
		/// but their children are still scanned. A field is set only when the node right after its
		/// start element is text.
		/// </summary>
		public static void ReadFromXml(XmlReader reader, IAddress adr, string tag)
		{
			while (reader.Read())
			{
				if (reader.NodeType == XmlNodeType.Element)
				{
					if ("ZipCode" == reader.Name)
					{
						if (reader.Read() && (reader.NodeType == XmlNodeType.Text))
						{
							adr.ZipCode = reader.Value;
						}
					}
					else if ("Province" == reader.Name)
					{
						if (reader.Read() && (reader.NodeType == XmlNodeType.Text))
						{
							adr.Province = reader.Value;
						}
					}
					else if ("City" == reader.Name)
					{
						if (reader.Read() && (reader.NodeType == XmlNodeType.Text))
						{
							adr.City = reader.Value;
						}
					}
					else if ("AddressLine" == reader.Name)
					{
						if (reader.Read() && (reader.NodeType == XmlNodeType.Text))
						{
							adr.AddressLine = reader.Value;
						}
					}
				}
				else
				if(reader.NodeType == XmlNodeType.EndElement &&
					tag == reader.Name
				)
					return;
			}
		}

		/// <summary>
		/// A null address, or one whose four fields are all null or empty, writes nothing at all.
		/// Otherwise only the non-empty fields are written, always in the order ZipCode, Province,
		/// City, AddressLine.
		/// </summary>
		public static void WriteToXml(XmlWriter writer, IAddress adr, string tag)
		{
			if (adr != null)
			{
				bool isZipCode	= adr.ZipCode	!= null && adr.ZipCode	!= "";
				bool isProvince	= adr.Province	!= null && adr.Province	!= "";
				bool isCity		= adr.City		!= null && adr.City		!= "";
				bool isAddress	= adr.AddressLine	!= null && adr.AddressLine	!= "";
				if (isZipCode || isProvince || isCity || isAddress)
				{
					writer.WriteStartElement(tag);
					if (isZipCode)
						writer.WriteElementString("ZipCode", adr.ZipCode);
					if (isProvince)
						writer.WriteElementString("Province", adr.Province);
					if (isCity)
						writer.WriteElementString("City", adr.City);
					if (isAddress)
						writer.WriteElementString("AddressLine", adr.AddressLine);
					writer.WriteEndElement();
				}
			}
		}

		/// <summary>
		/// Always emits two columns ending in a separator, empty ones for a null address, so the
		/// row layout stays fixed. The second column joins province, city and line and trims commas
		/// and spaces at the ends: Province "P" with empty city and line gives "P, , " and then
		/// "P".
		/// </summary>
		public static void WriteToCsv(TextWriter writer, IAddress a, string csv_splitter)
		{
			if (a == null)
			{
				writer.Write(csv_splitter);
				writer.Write(csv_splitter);
				return;
			}
			writer.Write(a.ZipCode);
			writer.Write(csv_splitter);
			writer.Write(
				string.Format("{0}, {1}, {2}", a.Province, a.City, a.AddressLine).Trim(',', ' '));			
			writer.Write(csv_splitter);
		}
		
		/// <summary>
		/// Appends city then address line, putting ", " before each only when the builder already
		/// holds text; only empty strings are skipped.
		/// </summary>
		private static void Build_Rest(IAddress address, StringBuilder res)
		{
			string city = address.City;
			if (city != "")
			{
				if (res.Length > 0)
					res.Append(", ");
				res.Append(city);
			}
			string addressLine = address.AddressLine;
			if (addressLine != "")
			{
				if (res.Length > 0)
					res.Append(", ");
				res.Append(addressLine);
			}
		}

		private static void Build_RestRevert(IAddress address, StringBuilder res)
		{
			string addressLine = address.AddressLine;
			if (addressLine != "")
			{
				if (res.Length > 0)
					res.Append(", ");
				res.Append(addressLine);
			}
			string city = address.City;
			if (city != "")
			{
				if (res.Length > 0)
					res.Append(", ");
				res.Append(city);
			}
		}

		/// <summary>
		/// Order is province, city, address line; with an empty province, city "C" and line "L"
		/// give "C, L".
		/// </summary>
		public static string AddressText(IAddress address)
		{
			StringBuilder res = new StringBuilder();
			string province = address.Province;
			if (province != "")
				res.Append(province);
			Build_Rest(address, res);
			return res.ToString();
		}

		/// <summary>
		/// Zip code comes first: "Z", "P", "C", "L" become "Z, P, C, L".
		/// </summary>
		public static string AddressTextWithZipCode(IAddress address)
		{
			StringBuilder res = new StringBuilder();
			string zipCode = address.ZipCode;
			if (zipCode != "")
				res.Append(zipCode);
			string province = address.Province;
			if (province != "")
			{
				if (res.Length > 0)
					res.Append(", ");
				res.Append(province);
			}
			Build_Rest(address, res);
			return res.ToString();
		}


		/// <summary>
		/// Uses Build_Rest, not the reverted helper, so the order is city, address line, province,
		/// zip code.
		/// </summary>
		public static string AddressTextWithZipCodeRevert(IAddress address)
		{
			StringBuilder res = new StringBuilder();
			Build_Rest(address, res);
			string province = address.Province;
			if (province != "")
			{
				if (res.Length > 0)
					res.Append(", ");
				res.Append(province);
			}
			string zipCode = address.ZipCode;
			if (zipCode != "")
			{
				if (res.Length > 0)
					res.Append(", ");
				res.Append(zipCode);
			}
			return res.ToString();
		}

		/// <summary>
		/// Order is address line, city, province, with no zip code.
		/// </summary>
		public static string AddressTextRevert(IAddress address)
		{
			StringBuilder res = new StringBuilder();
			Build_RestRevert(address, res);
			string province = address.Province;
			if (province != "")
			{
				if (res.Length > 0)
					res.Append(", ");
				res.Append(province);
			}
			return res.ToString();
		}
	}
}
