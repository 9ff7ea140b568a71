/*
 * Provides editable in-memory copies of post registers and inventories. LoadFrom copies a source
 * object and wraps each of its items in a PostRegisterItem or InventoryItem that is given its
 * owner. Edits then happen on the copy. For registers, IsNotEqual reports whether anything differs
 * from the source, and SaveTo writes changes and pending deletions back. Property attributes
 * expose values under template names. Derived values such as Total, Includes, From and the Sum*
 * fees are recomputed from the current fields on every read.
 */
using System;
using System.Collections;
using GALRIRIX.Common;
using GALRIRIX.UDoc.Reportf;

namespace GALRIRIX.PostRegisters.Mock
{
	/// <summary>
	/// The register is its own sender: From returns this, so Name, AddressLine and ZipCode are the
	/// sender's details.
	/// </summary>
	public class PostRegister : IPostRegister, ISendable, IObjectOfPostalCommunication, IPostRegisterExtraInfo
	{
		public string m_Number;
		public bool m_CanChangeNumber;
		public bool m_CanStoreCreated;
		public bool m_CanChangeCreated;
		public DateTime m_DateCreated;
		public bool m_CanDeleteItems;
		public bool m_CanBePrinted;
		public bool m_IsPrinted;
		public DateTime m_DatePrinted;
		public bool m_CanBeSent;
		public bool m_IsSent;
		public DateTime m_DateSent;
		public string m_Name;
		public string m_AddressLine;
		public string m_ZipCode;
		public string m_NamePostOffice = "";
		string _SumFeeForShippingInWords;
		string _SumAmountOfInsuredValueInWords;
		string _SumCODAmountInWords;
		string _Title;
		string _SenderInfo;
		string _SenderNaturalPersonName;


		#region IPostRegister Members

		// The register's own names for its templates (ReportRtfTemplates.DataFile's keys): RegisterNumber,
		// DatePrinted, From, Mail (its letters) and NamePostOffice.
		[Property("RegisterNumber", "", "")]
		public string Number {get { return m_Number; } set { m_Number = value; } }
		
		/// <summary>
		/// The Can* flags have no setters; they are filled by LoadFrom or through the public
		/// fields.
		/// </summary>
		public bool CanChangeNumber {get { return m_CanChangeNumber; }}
		
		public bool CanStoreCreated {get { return m_CanStoreCreated; }}
		
		public bool CanChangeCreated {get { return m_CanChangeCreated; }}
		
		public DateTime DateCreated {get { return m_DateCreated; } set { m_DateCreated = value; }}
		
		public bool CanDeleteItems {get { return m_CanDeleteItems; }}
		
		public bool CanBePrinted {get { return m_CanBePrinted; }}
		
		public bool IsPrinted {get { return m_IsPrinted; } set { m_IsPrinted = value; }}
		
		[Property("DatePrinted", "", "")]
		public DateTime DatePrinted {get { return m_DatePrinted; } set { m_DatePrinted = value; }}
		
		public bool CanBeSent {get { return m_CanBeSent; }}
		
		public bool IsSent {get { return m_IsSent; } set { m_IsSent = value; }}
		
		public DateTime DateSent {get { return m_DateSent; } set { m_DateSent = value; }}

        public string Name { get { return m_Name; } }

        public string AddressLine { get { return m_AddressLine; } }

        public string ZipCode { get { return m_ZipCode; } }

		public string SumFeeForShippingInWords {get { return _SumFeeForShippingInWords; } set { _SumFeeForShippingInWords = value; }}
		public string SumAmountOfInsuredValueInWords {get { return _SumAmountOfInsuredValueInWords; } set { _SumAmountOfInsuredValueInWords = value; }}
		public string SumCODAmountInWords { get { return _SumCODAmountInWords; } set { _SumCODAmountInWords = value; } }
		/// <summary>
		/// Each sum walks m_Items, and every item must implement IPostOutcomingExtraFields or the
		/// foreach cast throws; with no items the sum is 0.
		/// </summary>
		public double SumFeeForShipping 
		{
			get 
			{
				double rc = 0;
				foreach (IPostOutcomingExtraFields item in m_Items)
					rc += item.FeeForShipping;
				return rc;
			}
		}
		public double SumCODAmount
		{
			get 
			{
				double rc = 0;
				foreach (IPostOutcomingExtraFields item in m_Items)
					rc += item.CODAmount;
				return rc;
			}
		}
		public double SumAmountOfInsuredValue
		{
			get 
			{
				double rc = 0;
				foreach (IPostOutcomingExtraFields item in m_Items)
					rc += item.AmountOfInsuredValue;
				return rc;
			}
		}


        /// <summary>
        /// m_DeletedItems holds items whose Delete is called by SaveTo.
        /// </summary>
        public ArrayList m_Items = new ArrayList();
        public ArrayList m_DeletedItems = new ArrayList();

        [Property("From", "", "")]
        public IObjectOfPostalCommunication From { get { return this; } }

        [Property("Mail", "", "")]
        public IList Items { get { return m_Items; } }

        [Property("NamePostOffice", "", "")]
        public string NamePostOffice { get { return m_NamePostOffice; } set { m_NamePostOffice = value; } }

		#endregion

		#region IPostRegisterExtraInfo Members


		public string Title { get { return _Title; } set { _Title = value; } }
		public string SenderInfo { get { return _SenderInfo; } set { _SenderInfo = value; } }
		public string SenderNaturalPersonName { get { return _SenderNaturalPersonName; } set { _SenderNaturalPersonName = value; } }

		#endregion
		public PostRegister() { }

		public PostRegister(IPostRegister original)
		{
			LoadFrom(original);
		}

		/// <summary>
		/// Items are appended without clearing m_Items, so this expects a fresh instance; loading
		/// twice would duplicate the items.
		/// </summary>
		public void LoadFrom(IPostRegister original)
		{
			m_Number = original.Number;
			
			m_CanChangeNumber = original.CanChangeNumber;
			
			m_CanStoreCreated = original.CanStoreCreated;
			
			m_CanChangeCreated = original.CanChangeCreated;
			
			m_DateCreated = original.DateCreated;
			
			m_CanDeleteItems = original.CanDeleteItems;
			
			m_CanBePrinted = original.CanBePrinted;
			
			m_IsPrinted = original.IsPrinted;
			
			m_DatePrinted = original.DatePrinted;
			
			m_CanBeSent = original.CanBeSent;
			
			m_IsSent = original.IsSent;
			
			m_DateSent = original.DateSent;


			// From is read once and its three fields are copied, so the copy keeps the sender
			// values as they were at load time.
			IObjectOfPostalCommunication from = original.From;
			m_Name = from.Name;
			m_AddressLine = from.AddressLine;
			m_ZipCode = from.ZipCode;

			m_NamePostOffice = original.NamePostOffice;


			IList items = original.Items;
			// Each source entry must implement IPostRegisterItem and is wrapped with this register
			// as its owner.
			foreach (IPostRegisterItem item in items)
			{
				m_Items.Add(new PostRegisterItem(this, item));
			}

			// Extra info is optional: originals that don't implement IPostRegisterExtraInfo leave
			// Title, SenderInfo and SenderNaturalPersonName at null.
			IPostRegisterExtraInfo info_container = original as IPostRegisterExtraInfo;
			if (info_container != null)
			{
				Title = info_container.Title;
				SenderInfo = info_container.SenderInfo;
				SenderNaturalPersonName = info_container.SenderNaturalPersonName;
			}
			
		}

		/// <summary>
		/// Writes back only the number, the created, printed and sent dates and the printed and
		/// sent flags; the Can* flags, sender and post-office name are not written. Pending
		/// deletions run before the items are saved.
		/// </summary>
		public void SaveTo(IPostRegister original)
		{
			original.Number = m_Number;
			original.DateCreated = m_DateCreated;
			original.IsPrinted = m_IsPrinted;
			original.DatePrinted = m_DatePrinted;
			original.IsSent = m_IsSent;
			original.DateSent = m_DateSent;
			
			foreach (IPostRegisterItem Item in m_DeletedItems)
			{
				Item.Delete();
			}
			foreach (PostRegisterItem Item in m_Items)
			{
				Item.SaveToOriginal();
			}
			IPostRegisterExtraInfo info_container = original as IPostRegisterExtraInfo;
			if (info_container != null)
			{
				info_container.Title = Title;
				info_container.SenderInfo = SenderInfo;
				info_container.SenderNaturalPersonName = SenderNaturalPersonName;
			}

		}

		/// <summary>
		/// A pending deletion counts as a change. Extra-info fields are compared only when the
		/// source implements IPostRegisterExtraInfo. Items are compared last, and the loop stops at
		/// the first one that differs from its original.
		/// </summary>
		public bool IsNotEqual(IPostRegister original)
		{
			IPostRegisterExtraInfo info_container = original as IPostRegisterExtraInfo;
			if (original.Number != m_Number ||
				original.DateCreated != m_DateCreated ||
				original.IsPrinted != m_IsPrinted ||
				original.DatePrinted != m_DatePrinted ||
				original.IsSent != m_IsSent ||
				original.DateSent != m_DateSent ||
				(info_container != null && info_container.Title != this.Title) ||
				(info_container != null && info_container.SenderInfo != this.SenderInfo) ||
				(info_container != null && info_container.SenderNaturalPersonName != this.SenderNaturalPersonName) ||
				m_DeletedItems.Count > 0)
			{
				return true;
			}

			foreach (PostRegisterItem Item in m_Items)
			{
				if (Item.IsNotEqualToOriginal()) return true;
			}
			return false;
		}

	}

	/// <summary>
	/// Count and DeclaredValue start at -1, which EnclosureElement renders as blank; Number and
	/// Subject start as empty strings.
	/// </summary>
	public class InventoryItem : IInventoryItem
	{
		private Inventory m_Inventory;
		private IInventoryItem m_CurrentOriginal;
		[Property("N", "", "")]
		public string Number {get { return m_Number; } set { m_Number = value; } }
		[Property("Name", "", "")]
		public string Subject {get { return m_Subject; } set { m_Subject = value; } }
		[Property("Count", "", "")]
		public int Count {get { return m_Count; } set { m_Count = value; } }
		[Property("DeclaredValue", "", "")]
		public float DeclaredValue {get { return m_DeclaredValue; } set { m_DeclaredValue = value; } }

		public string m_Number = "";
		public string m_Subject = "";
		public int m_Count = -1;
		public float m_DeclaredValue = -1;

		public InventoryItem(Inventory Inventory, IInventoryItem original)
		{
			LoadFrom(Inventory, original);
		}

		public InventoryItem(Inventory Inventory)
		{
			m_Inventory = Inventory;
		}
		public InventoryItem()
		{

		}

		public void LoadFrom(Inventory Inventory, IInventoryItem original)
		{
			m_Inventory = Inventory;
			m_CurrentOriginal = original;
			
			m_Number = original.Number;
			
			m_Subject = original.Subject;
			
			m_Count = original.Count;
			
			m_DeclaredValue = original.DeclaredValue;

		}
		
		/// <summary>
		/// Only an item that has an owning Inventory acts here. It leaves the owner's m_Items, and
		/// the original it was loaded from is queued in the owner's m_DeletedItems.
		/// </summary>
		public void Delete()
		{
			if (m_Inventory != null)
			{
				m_Inventory.m_Items.Remove(this);
				m_Inventory.m_DeletedItems.Add(m_CurrentOriginal);
			}
		}
	}


	public class Inventory : IInventory
	{
		public string m_NameContainer;
		[Property("MailType", "", "")]
		public string NameContainer { get { return m_NameContainer; } set { m_NameContainer = value; } }
		public ArrayList m_SenderList = new ArrayList();
		public string m_ToName = "";
		public string m_ToAddress = "";
		public ArrayList m_Items = new ArrayList();
		public ArrayList m_DeletedItems = new ArrayList();
		public string m_NamePostOffice = "";

		public Inventory()
		{
		}

		public Inventory(IInventory original)
		{
			LoadFrom(original);
		}

		/// <summary>
		/// Items and senders are appended rather than replaced, so this expects an empty instance;
		/// NamePostOffice is not copied.
		/// </summary>
		public void LoadFrom(IInventory original)
		{
			m_NameContainer = original.NameContainer;
			m_ToName = original.ToName;
			m_ToAddress = original.ToAddress;

			IList items = original.Items;
			foreach (IInventoryItem item in items)
			{
				m_Items.Add(new InventoryItem(this, item));
			}

			foreach (string SenderName in original.SenderList)
			{
				m_SenderList.Add(SenderName);
			}
		}

		[Property("From", "", "")]
		public From From
		{
			get
			{
				// Only the first sender feeds From; with an empty sender list it is null.
				if (SenderList.Count > 0) return new From(SenderList[0].ToString());
				return null;
			}
		}

		[Property("Includes", "", "")]
		public System.Collections.Generic.IList<IInventoryItem> Includes
		{
			get
			{
				// A new list is built on every read, so adding to it does not change m_Items.
				System.Collections.Generic.IList<IInventoryItem> tmp = new System.Collections.Generic.List<IInventoryItem>();
				foreach (IInventoryItem i in m_Items)
				{
					tmp.Add(i);
				}
				return tmp;
			}
		}

		[Property("Mail", "", "")]
		public Mail Mail
		{
			get { return new Mail(ToName, ToAddress); }
		}

		[Property("Total", "", "")]
		public Total Total
		{
			// Recomputed from Includes on each read. For example, counts 2 and 3 with values 10
			// and 5.5 give Total(5, 15.5).
			get 
			{
				int tmpCount = 0;
				float tmpValue = 0;
				System.Collections.Generic.IList<IInventoryItem> tmp = Includes;
				foreach (IInventoryItem i in tmp)
				{
					tmpCount += i.Count;
					tmpValue += i.DeclaredValue;
				}
				return new Total(tmpCount, tmpValue);
			}
		}
		public IList SenderList { get { return m_SenderList; } }
		public string ToName { get { return m_ToName; } set { m_ToName = value; } }
		public string ToAddress { get { return m_ToAddress; } set { m_ToAddress = value; } }
		public IList Items { get { return m_Items; } }

		[Property("NamePostOffice", "", "")]
		public string NamePostOffice { get { return m_NamePostOffice; } set { m_NamePostOffice = value; } }
	}
}
