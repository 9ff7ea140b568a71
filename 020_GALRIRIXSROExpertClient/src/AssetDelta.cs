using System;

namespace GALRIRIX.SROExpert.Client
{
	/// <summary>
	/// Изменения в составе имущества
	/// </summary>
	[Serializable]
	public class AssetDelta
	{
		/// <summary>Вид изменений в составе имущества</summary>
		public DeltaType type = DeltaType.Retirement;
		/// <summary>Договор, по которому производятся изменения</summary>
		public Contract contract;
		/// <summary>Наименование изменения в составе имущества</summary>
		public string name = string.Empty;
		/// <summary>Описание изменений в составе имущества</summary>
		public string desc = string.Empty;
		
		/// <summary>
		/// Вид изменения
		/// </summary>
		public enum DeltaType
		{
			/// <summary>Поступление</summary>
			Acquisition,
			/// <summary>Выбытие</summary>
			Retirement
		};

		/// <summary>
		/// Конструктор по умолчанию
		/// </summary>
		public AssetDelta() 
		{
			// The default constructor builds a contract with an Organization contractor so that
			// the Dg* report properties can be read without null checks. The other constructor
			// stores the given contract as it is, so it must not be null and must have a
			// contractor.
			contract		 = new Contract();
			contract.contractor = new Organization();
		}
		/// <summary>
		/// Простейший конструктор
		/// </summary>
		public AssetDelta(DeltaType type, Contract contract, string name, string desc)
		{
			this.type			= type;
			this.contract		= contract;
			this.name			= name;
			this.desc			= desc;
		}

		/// <summary>
		/// Тип изменения в составе имущества
		/// </summary>
		public string DgType
		{
			get
			{
				// Any type other than Retirement is shown as an acquisition, so a new enum value
				// would also be labelled that way.
				if( type == DeltaType.Retirement )
					return "Выбытие";
				else
					return "Приобретение";
			}
		}

		/// <summary>
		/// Дата совершения сделки
		/// </summary>
		public DateTime DgDate
		{
			get
			{
				return contract.date;
			}
		}

		/// <summary>
		/// Предмет сделки
		/// </summary>
		public string DgSubject
		{
			get
			{
				return contract.subject;
			}
		}
		/// <summary>
		/// Сумма сделки
		/// </summary>
		public decimal DgAmount
		{
			get
			{
				return contract.amount;
			}
		}
		/// <summary>
		/// Контрагент
		/// </summary>
		public string DgCounterAgent
		{
			get
			{
				// Reads through contract.contractor, so it throws if either of them is null.
				return contract.contractor.Fullname;
			}
		}

		/// <summary>
		/// Проверить даты контракта, привести к пустой дате, если не задано ни одной даты
		/// </summary>
		public void NormalizeNullDates() { contract.NormalizeNullDates(); }
	}
}
