/*
 * Copies a register's sent mark and date to its items after asking the user, and converts
 * inventory item lists to and from a fixed XML layout. The reader and writer share the tag names
 * held in the static fields, so text produced by InventoryItemsToXmlString can be read back by
 * InventoryItemsFromXmlString.
 */
using System;
using System.IO;
using System.Xml;
using System.Collections.Generic;
using System.Windows.Forms;
using GALRIRIX.Common;

namespace GALRIRIX.PostRegisters
{
	/// <summary>
	/// Разные полезные функции
	/// </summary>
	public class Utils
	{
		/// <summary>
		/// Only the first item's CanBeSent decides whether to ask. An empty list, or a first item
		/// that is not an IPostRegisterItem, ends without a prompt. On Yes every item gets the
		/// register's IsSent and DateSent; on No nothing changes.
		/// </summary>
		public static void SafeCopySentStatusToItems(IWin32Window owner, IPostRegister register)
		{
			System.Collections.IList items = register.Items;
			if (items.Count == 0) return;
			IPostRegisterItem first = items[0] as IPostRegisterItem;
			if (first == null) return;
			if ( first.CanBeSent ) 
			{
				bool sent = register.IsSent;
				DateTime dt = register.DateSent;
				string msg = string.Format("Отметить также письма реестра как {0}отправленные?", 
					(sent ? "" : "НЕ ") );

				if ( Alert.YesNo(owner, msg) )
				{
					foreach(IPostRegisterItem item in items)
					{
						item.IsSent = sent;
						item.DateSent = dt;
					}
				}
			}
		}

        static string Tag_InventoryItems = "InventoryItems";
        static string Tag_InventoryItem = "InventoryItem";
        static string Tag_InventoryItemNumber = "Number";
        static string Tag_InventoryItemSubject = "Subject";
        static string Tag_InventoryItemCount = "Count";
        static string Tag_InventoryItemValue = "DeclaredValue";

        public static IList<IInventoryItem> InventoryItemsFromXmlString(string xml_text)
        {
            IList<IInventoryItem> items = new List<IInventoryItem>();
            InventoryItemsFromXmlString(xml_text, items);
            return items;
        }

        /// <summary>
        /// Appends to items without clearing it. The layout must be exactly InventoryItems, then
        /// InventoryItem holding Number, Subject, Count and DeclaredValue in that order, because
        /// ReadElementString checks each name and throws XmlException on a mismatch. The loop stops
        /// at the first element that is not InventoryItem.
        /// </summary>
        public static void InventoryItemsFromXmlString(string xml_text, IList<IInventoryItem> items)
        {
            using( StringReader sr = new StringReader(xml_text) )
            using (XmlTextReader xtr = new XmlTextReader(sr))
            {
                // DTDs are refused and no resolver is set, so no external entities are fetched
                // while reading.
                xtr.DtdProcessing = DtdProcessing.Prohibit;
                xtr.XmlResolver = null;
                xtr.ReadStartElement(Tag_InventoryItems);
                while (xtr.IsStartElement(Tag_InventoryItem))
                {
                    Mock.InventoryItem item =
                        new Mock.InventoryItem();
                    xtr.ReadStartElement();
                    item.Number = xtr.ReadElementString(Tag_InventoryItemNumber);
                    item.Subject = xtr.ReadElementString(Tag_InventoryItemSubject);
                    // int.Parse and float.Parse use the current culture, matching the writer's
                    // ToString on the same machine; a malformed number throws FormatException.
                    item.Count = int.Parse( xtr.ReadElementString(Tag_InventoryItemCount) );
                    item.DeclaredValue = float.Parse (xtr.ReadElementString(Tag_InventoryItemValue));
                    xtr.ReadEndElement();
                    items.Add(item);
                }
            }
        }

        public static IList<IInventoryItem> InventoryItemsFromXmlFile(string xml_fname)
        {
            IList<IInventoryItem> items = new List<IInventoryItem>();
            InventoryItemsFromXmlFile(xml_fname, items);
            return items;
        }

        public static void InventoryItemsFromXmlFile(
            string xml_fname, IList<IInventoryItem> items)
        {
            using( StreamReader sr = new StreamReader(xml_fname) )
            {
                string xml_text = sr.ReadToEnd();
                InventoryItemsFromXmlString(xml_text, items);
            }
        }

        /// <summary>
        /// Writes the layout the reader expects, converting numbers with ToString in the current
        /// culture.
        /// </summary>
        public static string InventoryItemsToXmlString(IList<IInventoryItem> items, Formatting formatting)
        {
            using (StringWriter sw = new StringWriter() )
            using (XmlTextWriter xtw = new XmlTextWriter(sw))
            {
                xtw.Formatting = formatting;
                xtw.WriteStartElement(Tag_InventoryItems);
                foreach (IInventoryItem item in items)
                {
                    xtw.WriteStartElement(Tag_InventoryItem);
                    xtw.WriteElementString(Tag_InventoryItemNumber, item.Number);
                    xtw.WriteElementString(Tag_InventoryItemSubject, item.Subject);
                    xtw.WriteElementString(Tag_InventoryItemCount, item.Count.ToString());
                    xtw.WriteElementString(Tag_InventoryItemValue, item.DeclaredValue.ToString());
                    xtw.WriteEndElement();
                }
                xtw.WriteEndElement();
                return sw.ToString();
            }
        }

        public static string InventoryItemsToXmlString(IList<IInventoryItem> items)
        {
            // Uses Formatting.None, so the XML comes out on one line without indentation.
            return InventoryItemsToXmlString(items, Formatting.None);
        }
    }
}
