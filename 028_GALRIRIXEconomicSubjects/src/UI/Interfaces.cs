using System;
using System.Windows.Forms;

namespace GALRIRIX.Economic.Subjects.UI
{
	/// <summary>
	/// Тип адреса контрагента.
	/// </summary>
	public enum AddressType
	{
		Legal,
		Post,
		Real
	}

	/// <summary>
	/// Контрол, который загружает и сохраняет адреса контрагента.
	/// </summary>
	public interface IAddressesControl
	{
		void DataLoad(IFullAddressed addressed);
		void DataSave(IFullAddressed addressed);
	}

	/// <summary>
	/// Контрол, у которого можно выровнять левый край полей ввода.
	/// </summary>
	public interface IEditLeftLayoutable
	{
		int EditLeft { get; set; }
	}

	/// <summary>
	/// Выбор типа контрагента (физическое или юридическое лицо).
	/// </summary>
	public interface ITypeControl
	{
		System.Type CurrentType { get; set; }
		EventHandler ChangeEvent { get; set; }
		bool ReadOnly { set; }
		void DataLoad(ISubject em);
	}

	/// <summary>
	/// Поля наименования юридического лица.
	/// </summary>
	public interface ILegalNameControls
	{
		bool ReadOnly { set; }
		bool isToVisible { get; set; }
		void DataLoad(ILegalPerson lp);
		void DataLoad(ISubject em);
		void DataSave(ILegalPerson lp);
	}
}
