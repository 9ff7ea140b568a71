/*
 * Holds one contact address as three strings (type, address and postal index) behind
 * IAddressContact, storing whatever is assigned without checks.
 */
using System;

namespace GALRIRIX.PrintEnvelope
{
	/// <summary>
	/// Summary description for AddressContact.
	/// </summary>
	public class AddressContact : IAddressContact
	{
		/* Members */
		string address;
		string index;
		string type;

		/* Propetries */
		public string Address
		{
			get { return address; }
			set { address = value; }
		}
		public string Index
		{
			get { return index; }
			set { index = value; }
		}
		public string Type
		{
			get { return type;}
			set { type = value; }
		}

    
		/* Constructor */
		public AddressContact ()
		{

		}

		/// <summary>
		/// Arguments come in the order type, address, index, which is not the order of the
		/// properties; Data.AddAddressFrom and AddAddressTo call it in this order.
		/// </summary>
		public AddressContact (string type, string address, string index)
		{
			this.Address = address;
			this.Index = index;
			this.Type = type;
		}

	}
}
