/*
 * Holds plain data objects for postal registers: sender, mail and total records, plus
 * PostRegisterItem, a working copy of one register entry. PostRegisterItem.LoadFrom copies the
 * fields of an original item and its recipient into public fields. Only the sent flag and send
 * date can be changed, and SaveToOriginal writes just those two back. Delete removes the copy from
 * its owning PostRegister's item list and records the original in that register's deleted list, so
 * the owner sees both changes.
 */
using System;

using GALRIRIX.UDoc.Reportf;


namespace GALRIRIX.PostRegisters.Mock
{
	/// <summary>
	/// Each property of these classes carries a Property attribute with its own name, the same
	/// tagging that InventoryContainer uses for data passed to templates.
	/// </summary>
	public class From
	{
		private string m_Name;
		private string m_Address;
		private string m_ZipCode;

		[Property("Name", "", "")]
		public string Name
		{
			get{ return m_Name; }
			set{ m_Name = value; }
		}

		[Property("Address", "", "")]
		public string Address
		{
			get{ return m_Address; }
			set{ m_Address = value; }
		}

		[Property("ZipCode", "", "")]
		public string ZipCode
		{
			get{ return m_ZipCode; }
			set{ m_ZipCode = value; }
		}

		/// <summary>
		/// Arguments come in the order name, zip code, address. The shorter constructors fill the
		/// missing strings with string.Empty, so From() yields three empty strings rather than
		/// nulls.
		/// </summary>
		public From(string Name, string ZipCode, string Address)
		{
			this.Name = Name;
			this.ZipCode = ZipCode; 
			this.Address = Address;
		}
		public From(string Name)
			:this(Name, string.Empty, string.Empty)
		{
		}
		public From()
			:this(string.Empty)
		{
		}

	}

	public class Mail
	{
		private string m_Name;
		private string m_Address;

		[Property("Name", "", "")]
		public string Name
		{
			get{ return m_Name; }
			set{ m_Name = value; }
		}

		[Property("Address", "", "")]
		public string Address
		{
			get{ return m_Address; }
			set{ m_Address = value; }
		}

		public Mail(string Name, string Address)
		{
			this.Name = Name;
			this.Address = Address;
		}
		public Mail()
			:this(string.Empty, string.Empty)
		{
		}
	}

	public class Total
	{
		private int m_Count;
		private float m_DeclaredValue;


		[Property("Count", "", "")]
		public int Count
		{
			get{ return m_Count; }
			set{ m_Count = value; }
		}

		[Property("DeclaredValue", "", "")]
		public float DeclaredValue
		{
			get{ return m_DeclaredValue; }
			set{ m_DeclaredValue = value; }
		}

		public Total(int Count, float DeclaredValue)
		{
			this.Count = Count;
			this.DeclaredValue = DeclaredValue;
		}

		/// <summary>
		/// A count alone gives a declared value of 0, and Total() gives a count of 0 and a declared
		/// value of 0.
		/// </summary>
		public Total(int Count)
			:this(Count, 0)
		{
		}
		public Total()
			:this(0)
		{
		}
	}

	public class PostRegisterItem : IPostRegisterItemWithNote, IPostRegisterItem, ISendable, IObjectOfPostalCommunication, IPostOutcomingExtraFields
	{
		#region Fields
		public string m_Number;
		public string m_Note;

		public bool m_CanBeSent;
		public bool m_IsSent;
		public DateTime m_DateSent;

		public string m_Name;
		public string m_AddressLine;
		public string m_ZipCode;

		public double m_Weight;
		public double m_FeeForShipping;
		public string m_PostalNumber = string.Empty;
		public string m_SpecialNote = string.Empty;
		public double m_AmountOfInsuredValue;
		public double m_CODAmount;
		#endregion

		/// <summary>
		/// The owning register and the item this copy was loaded from. Both stay null after the
		/// one-argument constructor, and the original stays null until LoadFrom runs.
		/// </summary>
		PostRegister m_PostRegister;
		IPostRegisterItem m_OriginalObj;

#region Реализация ObjectInRegister
		public string Number
		{
			get{ return m_Number; }
		}
		public string Note
		{
			get{ return m_Note; }
		}

		#region Реализация ObjectOfPostalCorrespondence
		/// <summary>
		/// The item acts as its own recipient, so To reads back the name, address and zip code
		/// copied in LoadFrom.
		/// </summary>
		public IObjectOfPostalCommunication  To
		{
			get{ return this; }
		}

		public bool CanBeSent
		{
			get{ return m_CanBeSent; }
		}
		public bool IsSent
		{
			get{ return m_IsSent; }
			set{ m_IsSent = value; }
		}
		public DateTime DateSent
		{
			get{ return m_DateSent; }
			set{ m_DateSent = value; }
		}

		public string Name
		{
			get{ return m_Name; }
		}
		public string AddressLine
		{
			get{ return m_AddressLine; }
		}
		public string ZipCode
		{
			get{ return m_ZipCode; }
		}

		public double Weight
		{
			get{ return m_Weight; }
		}
		public double FeeForShipping
		{
			get{ return m_FeeForShipping; }
		}

		public string PostalNumber
		{
			get{ return m_PostalNumber; }
		}
		public string SpecialNote
		{
			get{ return m_SpecialNote; }
		}
		/// <summary>
		/// Always empty for this type, because LoadFrom copies no document numbers.
		/// </summary>
		public string DocNumbers
		{
			get{ return string.Empty; }
		}
		public double AmountOfInsuredValue
		{
			get{ return m_AmountOfInsuredValue; }
		}
		public double CODAmount
		{
			get{ return m_CODAmount; }
		}
		#endregion
#endregion

		#region Реализация SendableObject
		/// <summary>
		/// Does nothing when there is no owning register. Otherwise it removes this copy from the
		/// owner's items and adds the original to the owner's deleted list; that entry is null if
		/// LoadFrom never ran.
		/// </summary>
		public void Delete()
		{
			if(m_PostRegister != null)
			{
				m_PostRegister.m_Items.Remove(this);
				m_PostRegister.m_DeletedItems.Add(m_OriginalObj);
			}
		}
		#endregion

#region Конструкторы
		public PostRegisterItem(PostRegister PostRegister, IPostRegisterItem original)
		{
			this.LoadFrom(PostRegister, original);
		}
		public PostRegisterItem(PostRegister PostRegister)
		{
			this.m_PostRegister = PostRegister;
		}
#endregion
		/// <summary>
		/// The original must implement IPostOutcomingExtraFields and have a non-null To, because
		/// both are dereferenced without checks. An original without the note interface simply
		/// gives an empty note. Calling LoadFrom again points the copy at a new owner and original.
		/// </summary>
		public void LoadFrom(PostRegister PostRegister, IPostRegisterItem original)
		{
			this.m_PostRegister = PostRegister;
			m_OriginalObj = original;
			m_Number = m_OriginalObj.Number;
			IPostRegisterItemWithNote note = original as IPostRegisterItemWithNote;

			m_Note = (note != null)? note.Note : "";
			m_CanBeSent = m_OriginalObj.CanBeSent;
			m_IsSent = m_OriginalObj.IsSent;
			m_DateSent = m_OriginalObj.DateSent;

			IObjectOfPostalCommunication to = m_OriginalObj.To;
			m_Name = to.Name;
			m_AddressLine = to.AddressLine;
			m_ZipCode = to.ZipCode;

			IPostOutcomingExtraFields inter = m_OriginalObj as IPostOutcomingExtraFields;
			m_Weight = inter.Weight;
			m_FeeForShipping = inter.FeeForShipping;
			m_PostalNumber = inter.PostalNumber;
			m_SpecialNote = inter.SpecialNote;
			m_AmountOfInsuredValue = inter.AmountOfInsuredValue;
			m_CODAmount = inter.CODAmount;
		}

		/// <summary>
		/// Only IsSent and DateSent flow back; every other field is a read-only copy.
		/// </summary>
		public void SaveToOriginal()
		{
			m_OriginalObj.IsSent = m_IsSent;
			m_OriginalObj.DateSent = m_DateSent;
		}

		/// <summary>
		/// Compares the same two fields that SaveToOriginal writes. For example, it returns true
		/// once IsSent has gone from false to true on the copy.
		/// </summary>
		public bool IsNotEqualToOriginal()
		{
			return m_OriginalObj.IsSent != m_IsSent || 
				m_OriginalObj.DateSent != m_DateSent;
		}
	}
}
