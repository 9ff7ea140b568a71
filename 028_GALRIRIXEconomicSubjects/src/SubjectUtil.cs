/*
 * Dispatches subject operations to the legal or natural person helpers and handles the fields
 * every subject shares. The choice is made by testing em.Type against ILegalPerson, and anything
 * else is cast to INaturalPerson. Shared copying probes optional interfaces with as and acts only
 * when both sides implement one.
 */
using System;
using System.Xml;
using System.IO;

using GALRIRIX.Economic.Import;
using GALRIRIX.Common.USettings;

namespace GALRIRIX.Economic.Subjects
{
	public class SubjectUtil
	{
		public static bool isFullAddressed = true;

		/// <summary>
		/// Only the natural person's name is trimmed; a subject of neither kind fails at the cast.
		/// </summary>
		public static string NameForList(ISubject em)
		{
			if(typeof(ILegalPerson).IsAssignableFrom(em.Type))
			{
				ILegalPerson em1 = (ILegalPerson)em;
				return LegalPersonUtil.NameForList(em1);
			}

			INaturalPerson em2 = (INaturalPerson)em;
			return NaturalPersonUtil.NameForList(em2).Trim();
		}

		/// <summary>
		/// The natural branch returns the list name untrimmed.
		/// </summary>
		public static string FullName(ISubject em)
		{
			if(typeof(ILegalPerson).IsAssignableFrom(em.Type))
			{
				ILegalPerson em1 = (ILegalPerson)em;
				return LegalPersonUtil.FullName(em1);
			}
			INaturalPerson em2 = (INaturalPerson)em;
			return NaturalPersonUtil.NameForList(em2);
		}

		/// <summary>
		/// Addresses are copied through the richest interface both sides share: notify-addressed,
		/// then full-addressed, else just Address. Phone, sender flag, numbering settings and
		/// blocker are copied only when both objects implement the interface, so a mismatch leaves
		/// the target's value as it was.
		/// </summary>
		internal static void CopyFromToSubject(ISubject from, ISubject to)
		{
			IFullDefNotifyAddressed f_n_dn_from		= from as IFullDefNotifyAddressed;
			IFullDefNotifyAddressed f_n_dn_to	= to as IFullDefNotifyAddressed;
			if (f_n_dn_from != null && f_n_dn_to != null)
			{
				AddressUtil.CopyFromTo(f_n_dn_from, f_n_dn_to);
			}
			else
			{
				IFullAddressed f_n_from = from as IFullAddressed;
				IFullAddressed f_n_to	= to as IFullAddressed;
				if (f_n_from != null && f_n_to != null)
				{
					AddressUtil.CopyFromTo(f_n_from, f_n_to);
				}
				else
				{
					AddressUtil.CopyFromTo(from.Address, to.Address);
				}
			}

			to.Note = from.Note;
			to.Email = from.Email;
			
			IPhoned phoned_from = from as IPhoned;
			IPhoned phoned_to	= to   as IPhoned;
			if (phoned_from != null && phoned_to != null)
			{
				phoned_to.Phone = phoned_from.Phone;
			}

			ISenderable senderable_from = from as ISenderable;
			ISenderable senderable_to	= to   as ISenderable;
			if (senderable_from != null && senderable_to != null)
			{
				senderable_to.IsSender = senderable_from.IsSender;
			}

			IFullNumberingSettings numsetts_from = from as IFullNumberingSettings;
			IFullNumberingSettings numsetts_to	 = to   as IFullNumberingSettings;
			if (numsetts_from != null && numsetts_to != null)
			{
				NumberingSettingsUtil.CopyFromTo(numsetts_from, numsetts_to);
			}

			IBlocked blocked_from	= from as IBlocked;
			IBlocked blocked_to		= to as IBlocked;
			if (blocked_from != null && blocked_to != null)
			{
				blocked_to.Blocker = blocked_from.Blocker;
			}
		}

		/// <summary>
		/// Shared fields are copied first. Name fields follow only when both subjects are the same
		/// kind, so a natural-to-legal copy moves just the shared part.
		/// </summary>
		public static void CopyFromTo(ISubject from, ISubject to)
		{
			CopyFromToSubject(from, to);
			
			Type type_from = from.Type;
			Type type_to = to.Type;
			Type type_natural  = typeof(INaturalPerson);
			Type type_juristic = typeof(ILegalPerson);

			if (type_natural.IsAssignableFrom(type_from) && type_natural.IsAssignableFrom(type_to))
			{
				NaturalPersonUtil.CopyFromTo((INaturalPersonName)from, (INaturalPersonName)to);
				return;
			}
			else
			if (type_juristic.IsAssignableFrom(type_from) && type_juristic.IsAssignableFrom(type_to))
			{
				LegalPersonUtil.CopyFromTo((ILegalPersonName)from, (ILegalPersonName)to);
				return;
			}
		}

		/// <summary>
		/// Full-addressed subjects write LegalAddress under "Address", Address under "AddressPost"
		/// and RealAddress under "AddressFact"; other subjects write only Address, as "Address".
		/// Note and Email are always written, and Blocker only when it is non-empty.
		/// </summary>
		public static void WriteFieldsToXml(XmlWriter writer, ISubject em)
		{
			writer.WriteElementString("Note", em.Note);
			writer.WriteElementString("Email", em.Email);

			IFullAddressed full_addressed = em as IFullAddressed;
			if (full_addressed == null)
			{
				AddressUtil.WriteToXml(writer, em.Address, "Address");
			}
			else
			{
				AddressUtil.WriteToXml(writer, full_addressed.Address, "AddressPost");
				AddressUtil.WriteToXml(writer, full_addressed.LegalAddress, "Address");
				AddressUtil.WriteToXml(writer, full_addressed.RealAddress, "AddressFact");
			}

			IBlocked blocked = em as IBlocked;
			if (blocked != null && !string.IsNullOrEmpty(blocked.Blocker))
			{
				writer.WriteElementString("Blocker", blocked.Blocker);
			}
		}

		public static void WriteToXml(XmlWriter writer, ISubject em)
		{
			if(typeof(ILegalPerson).IsAssignableFrom(em.Type))
			{
				ILegalPerson em1 = (ILegalPerson)em;
				LegalPersonUtil.WriteToXml(writer, em1);
				return;
			}
			INaturalPerson em2 = (INaturalPerson)em;
			NaturalPersonUtil.WriteToXml(writer, em2);
		}

		/// <summary>
		/// The row is name, zip code, address text, email and a line break; a null subject writes
		/// nothing, not even the line break.
		/// </summary>
		public static void WriteToCsv(TextWriter writer, ISubject em, string csv_splitter)
		{
			if(em != null)
			{
				writer.Write(SubjectUtil.NameForList(em));
				writer.Write(csv_splitter);
				AddressUtil.WriteToCsv(writer, em.Address, csv_splitter);
				writer.WriteLine(em.Email);
			}
		}
	}
}
