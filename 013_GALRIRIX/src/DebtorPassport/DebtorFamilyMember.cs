/*
 * Carries one family member of a debtor as a JSON-mapped record: identity, address, passport,
 * certificates, marriage contracts, earlier personal data and flags about the relationship.
 * DebtorId links the member to its debtor, while ContactId is nullable and may be absent. Nested
 * objects and collections are created along with the instance, so code can add to them right away,
 * but every setter accepts null and replaces the reference.
 */
using System;
using System.Collections.Generic;

using Newtonsoft.Json;

namespace DebtorPassport
{
	internal class DebtorFamilyMember
	{
		/// <summary>
		/// Id and DebtorId are non-nullable Guids: when the JSON lacks them, they stay Guid.Empty
		/// rather than null.
		/// </summary>
		[JsonProperty("id")]
		public Guid Id
		{
			get
			{
				return id;
			}
			set
			{
				id = value;
			}
		}

		[JsonProperty("debtorId")]
		public Guid DebtorId
		{
			get
			{
				return debtorId;
			}
			set
			{
				debtorId = value;
			}
		}

		[JsonProperty("contactId")]
		public Guid? ContactId
		{
			get
			{
				return contactId;
			}
			set
			{
				contactId = value;
			}
		}

		[JsonProperty("lastname")]
		public string Lastname
		{
			get
			{
				return lastname;
			}
			set
			{
				lastname = value;
			}
		}

		[JsonProperty("firstname")]
		public string Firstname
		{
			get
			{
				return firstname;
			}
			set
			{
				firstname = value;
			}
		}

		[JsonProperty("middlename")]
		public string Middlename
		{
			get
			{
				return middlename;
			}
			set
			{
				middlename = value;
			}
		}

		[JsonProperty("sex")]
		public bool Sex
		{
			get
			{
				return sex;
			}
			set
			{
				sex = value;
			}
		}

		[JsonProperty("inn")]
		public string INN
		{
			get
			{
				return inn;
			}
			set
			{
				inn = value;
			}
		}

		[JsonProperty("snils")]
		public string SNILS
		{
			get
			{
				return snils;
			}
			set
			{
				snils = value;
			}
		}

		[JsonProperty("postIndex")]
		public string PostIndex
		{
			get
			{
				return postIndex;
			}
			set
			{
				postIndex = value;
			}
		}

		[JsonProperty("region")]
		public string Region
		{
			get
			{
				return region;
			}
			set
			{
				region = value;
			}
		}

		[JsonProperty("regionId")]
		public int? RegionId
		{
			get
			{
				return regionId;
			}
			set
			{
				regionId = value;
			}
		}

		[JsonProperty("city")]
		public string City
		{
			get
			{
				return city;
			}
			set
			{
				city = value;
			}
		}

		/// <summary>
		/// The JSON key is "aaddress" and the backing field is address; stored data matches the
		/// key, so changing the key string breaks reading of existing JSON.
		/// </summary>
		[JsonProperty("aaddress")]
		public string AAddress
		{
			get
			{
				return address;
			}
			set
			{
				address = value;
			}
		}

		/// <summary>
		/// Typed as DebtorAddress.PassportData, a different class from Addresses3.PassportData.
		/// </summary>
		[JsonProperty("passport")]
		public DebtorAddress.PassportData Passport
		{
			get
			{
				return passport;
			}
			set
			{
				passport = value;
			}
		}

		/// <summary>
		/// Keyed by certificate kind, so a member holds at most one certificate per kind; Add with
		/// an existing kind throws, while the indexer overwrites the entry.
		/// </summary>
		[JsonProperty("certificates")]
		public Dictionary<DebtorFinance.CertificateKind, Addresses.Certificate> Certificates
		{
			get
			{
				return certificates;
			}
			set
			{
				certificates = value;
			}
		}

		/// <summary>
		/// These lists keep insertion or JSON-array order and allow duplicates; nothing here sorts
		/// or deduplicates them.
		/// </summary>
		[JsonProperty("marriageContracts")]
		public IList<Addresses2.Document> MarriageContracts
		{
			get
			{
				return marriageContracts;
			}
			set
			{
				marriageContracts = value;
			}
		}

		[JsonProperty("previousData")]
		public IList<Dependents.Person> PreviousData
		{
			get
			{
				return previousData;
			}
			set
			{
				previousData = value;
			}
		}

		[JsonProperty("relationship")]
		public Addresses2.RelationshipType Relationship
		{
			get
			{
				return relationship;
			}
			set
			{
				relationship = value;
			}
		}

		[JsonProperty("isDependent")]
		public bool IsDependent
		{
			get
			{
				return isDependent;
			}
			set
			{
				isDependent = value;
			}
		}

		[JsonProperty("isHeir")]
		public bool IsHeir
		{
			get
			{
				return isHeir;
			}
			set
			{
				isHeir = value;
			}
		}

		/// <summary>
		/// LivingWageType and ReachAgeNotify are nullable, so "not set" stays distinct from every
		/// enum value, including the enum's zero member.
		/// </summary>
		[JsonProperty("livingWageType")]
		public Addresses2.LivingWageCode? LivingWageType
		{
			get
			{
				return livingWageType;
			}
			set
			{
				livingWageType = value;
			}
		}

		[JsonProperty("noPayReason")]
		public string NoPayReason
		{
			get
			{
				return noPayReason;
			}
			set
			{
				noPayReason = value;
			}
		}

		[JsonProperty("reachAgeNotify")]
		public Debtor.AgeNotifyCode? ReachAgeNotify
		{
			get
			{
				return reachAgeNotify;
			}
			set
			{
				reachAgeNotify = value;
			}
		}

		[JsonProperty("requestFoundation")]
		public FoundationInfo RequestFoundation
		{
			get
			{
				return requestFoundation;
			}
			set
			{
				requestFoundation = value;
			}
		}

		private Guid id;

		private Guid debtorId;

		private Guid? contactId;

		private string lastname;

		private string firstname;

		private string middlename;

		private bool sex;

		private string inn;

		private string snils;

		private string postIndex;

		private string region;

		private int? regionId;

		private string city;

		private string address;

		/// <summary>
		/// Eager initialization means a newly constructed member never has a null passport, null
		/// collections or a null RequestFoundation; a JSON null for one of these keys can still set
		/// it to null through its setter.
		/// </summary>
		private DebtorAddress.PassportData passport = new DebtorAddress.PassportData();

		private Dictionary<DebtorFinance.CertificateKind, Addresses.Certificate> certificates = new Dictionary<DebtorFinance.CertificateKind, Addresses.Certificate>();

		private IList<Addresses2.Document> marriageContracts = new List<Addresses2.Document>();

		private IList<Dependents.Person> previousData = new List<Dependents.Person>();

		private Addresses2.RelationshipType relationship;

		private bool isDependent;

		private bool isHeir;

		private Addresses2.LivingWageCode? livingWageType;

		private string noPayReason;

		private Debtor.AgeNotifyCode? reachAgeNotify;

		private FoundationInfo requestFoundation = new FoundationInfo();
	}
}
