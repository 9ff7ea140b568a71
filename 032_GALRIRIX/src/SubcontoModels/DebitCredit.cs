/*
 * Wraps a 1C debit or credit side. Its account is exposed through a cached Account wrapper that is
 * rebound on each read.
 */
namespace SubcontoModels
{
	using System;
	using GALRIRIX.Interop.Application1C.Interfaces;
	using GALRIRIX.Interop.Application1C;
	using GALRIRIX.Interop.Application1C.Objects;

	/// <summary>
	/// Summary description for DebitCredit8.
	/// </summary>
	internal class DebitCredit : GALRIRIX.Interop.Application1C.Objects.BaseObject , IDebitCredit
	{
		private SubcontoModels.Account m_Account;

		public DebitCredit(object parent) : base(parent)
		{
		}

		#region IDebitCredit Members

		public IAccount Account
		{
			get
			{
				if(m_Account == null) m_Account = new SubcontoModels.Account(this);
				return (IAccount)m_Account.Update(GetProperty("Account"));
			}
		}

		public ISubconto Subconto(int Index)
		{
			// Index is passed straight to 1C, and each call adds a new child Subconto wrapper.
			return (ISubconto)new SubcontoModels.Subconto(this).Update(InvokeMethod("Subconto", Index));
			
		}

		#endregion
	}
}
