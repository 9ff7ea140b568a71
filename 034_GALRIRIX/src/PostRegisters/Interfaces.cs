using System;
using System.Collections;
using System.Collections.Generic;

namespace GALRIRIX.PostRegisters
{
	#region Базовые интерфейсы
	/// <summary>
	/// Общий интерфейс для почтового отправления, которое можно отметить как отправленное
	/// </summary>
	public interface ISendable
	{
		/// <summary>
		/// Utils.SafeCopySentStatusToItems checks this on the first item before copying the
		/// register's status.
		/// </summary>
		bool CanBeSent { get; }

		bool IsSent { get; set; }

		DateTime DateSent { get; set; }
	}

	/// <summary>
	/// Элемент реестра почтовой корреспонденции
	/// </summary>
	public interface IPostRegisterItem  : ISendable
	{
		string Number { get; } // Номер внутренней группы 

		/// <summary>
		/// Must be non-null, because its Name, AddressLine and ZipCode are written for every
		/// register item.
		/// </summary>
		IObjectOfPostalCommunication To { get; }
		/// <summary>
		/// Удаляет текущую нумерацию (NumberInternalGroup), что позволяет затем перенумеровать
		/// </summary>
		void Delete();
	}

	/// <summary>
	/// Элемент реестра почтовой корреспонденции с примечанием
	/// </summary>
	public interface IPostRegisterItemWithNote : IPostRegisterItem, ISendable
	{
		/// <summary>
		/// Written as the "Note" field and must not be null.
		/// </summary>
		string Note { get; }
	}	

	/// <summary>
	/// Общий интерфейс для елемента реестра входящей пересылки
	/// </summary>
	public interface IInBoundRegisterItem
	{
        /// <summary>
        /// Регистрационный номер документа во входящих документах(предприятия почтовой
        /// связи)
        /// </summary>
        string NumberInbound { get; set; }

        /// <summary>
        /// Наименование документа(предприятия почтовой связи)
        /// </summary>
        string NameDocument { get; set; }

        /// <summary>
        /// Исполнитель(предприятия почтовой связи)
        /// </summary>
        string Performer { get; set; }

        /// <summary>
        /// Номер исполненного документа(предприятия почтовой связи)
        /// </summary>
        string NumberExecuted { get; set; }

        /// <summary>
        /// Местонахождение документа(предприятия почтовой связи)
        /// </summary>
        string Location { get; set; }

        /// <summary>
        /// Количество страниц(предприятия почтовой связи)
        /// </summary>
        string Pages { get; set; }

        /// <summary>
        /// Тираж(предприятия почтовой связи)
        /// </summary>
        string Copies { get; set; }

        /// <summary>
        /// Резолюция(предприятия почтовой связи)
        /// </summary>
        string Resolution { get; set; }

        /// <summary>
        /// Дата передачи исполнителю(предприятия почтовой связи)
        /// </summary>
        string DateTransferToPerformer { get; set; }

        /// <summary>
        /// Дата получения от исполнителя(предприятия почтовой связи)
        /// </summary>
        string DateReceiveFromPerformer { get; set; }

        /// <summary>
        /// Дата сдачи в архив(предприятия почтовой связи)
        /// </summary>
        string DateInArchive { get; set; }

        /// <summary>
        /// Вид документа("Входящих предприятия почтовой связи", "Исходящих предприятия 
        /// почтовой связи", "Организационно-распорядительных предприятия почтовой связи")
        /// </summary>
        string TypeDocument { get; set; }
	}

	/// <summary>
	/// Общий интерфейс для элемента почтового регистра, содержащего данные взноса
	/// </summary>
	public interface IPostOutcomingExtraFields
	{
		/// <summary>
		/// Weight and all amounts here are written through FormatCurrency.
		/// </summary>
		double Weight { get; }
		double FeeForShipping { get; }
		string PostalNumber { get; }
		string SpecialNote { get; }
		/// <summary>
		/// Must not be null when written, since InsertDatas calls Replace on it.
		/// </summary>
		string DocNumbers { get; } // Номера направляемых документов 
        /// <summary>
        /// Объявленная ценность
        /// </summary>
        double AmountOfInsuredValue { get; }
        /// <summary>
        /// Сумма сбора
        /// </summary>
        double CODAmount { get; }
	}

	/// <summary>
	/// Дополнительные сведения реестра: заголовок и данные отправителя
	/// </summary>
	public interface IPostRegisterExtraInfo
	{
		string Title { get; set; }
		string SenderInfo { get; set; }
		string SenderNaturalPersonName { get; set; }
	}

	/// <summary>
	/// Общий интерфейс для почтового регистра
	/// </summary>
	public interface IPostRegister : ISendable
	{
		/// <summary>
		/// Номер внешней нумерации
		/// </summary>
		string Number { get; set; } // Номер внешней нумерации

		/// <summary>
		/// Отвечает за доступность кнопки для редактирования номера внешней нумерации в гриде 
		/// </summary>
		bool CanChangeNumber { get; }
		/// <summary>
		/// Отвечает за запись DateCreated
		/// </summary>
		bool CanStoreCreated { get; }
		/// <summary>
		/// Отвечает за доступность кнопки для редактирования даты создания реестра в гриде(дата передачи реестра)
		/// </summary>
		bool CanChangeCreated { get; }

		/// <summary>
		/// Дата создания реестра
		/// </summary>
		DateTime DateCreated { get; set; }
		
		/// <summary>
		/// Отправитель
		/// </summary>
		IObjectOfPostalCommunication From { get; }
		
		/// <summary>
		/// Элементы реестра
		/// </summary>
		IList Items { get; }
		/// <summary>
		/// Можно удалять элементы реестра
		/// </summary>
		bool CanDeleteItems { get; }
		
		bool CanBePrinted { get; }		
		bool IsPrinted { get; set; }
		/// <summary>
		/// Дата печати
		/// </summary>
		DateTime DatePrinted { get; set; }
		
		/// <summary>
		///Индекс реестра и адрес предприятия почтовой связи
		/// </summary>
		string NamePostOffice { get; set; }
		
		/// <summary>
		/// These sums are always written. The InWords texts are written only when they are
		/// non-null.
		/// </summary>
		double SumFeeForShipping { get; }
		double SumAmountOfInsuredValue { get; }
		double SumCODAmount { get; }
		string SumFeeForShippingInWords { get; }
		string SumAmountOfInsuredValueInWords { get; }
		string SumCODAmountInWords { get; }
	}

	/// <summary>
	/// Общий интерфейс для объекта, участвующего в почтовых сообщениях - 
	/// от реестра почтовой корреспонденции предприятия исполнительной власти или органа
	/// управления до элемента реестра почтовой корреспонденции
	/// </summary>
	public interface IObjectOfPostalCommunication
	{
		/// <summary>
		/// These values are written without a null check, so they must not be null.
		/// </summary>
		string Name { get; } // название или фамилюя или имя или ...
		string AddressLine { get; } // адрес для доставки одной строкой
		string ZipCode { get; }
	}

	/// <summary>
	/// Опись вложения почтового отправления
	/// </summary>
	public interface IInventory
	{
		string NameContainer { get; set; }
		/// <summary>
		/// Each entry is used as a string sender name, and each one produces its own data object.
		/// </summary>
		IList SenderList { get; }
		string ToName { get; set; }
		string ToAddress { get; set; }
		/// <summary>
		/// Elements are IInventoryItem. An empty list is printed as a single default row.
		/// </summary>
		IList Items { get; }
		string NamePostOffice { get; set; }
	}

	/// <summary>
	/// Элемент описи вложения
	/// </summary>
	public interface IInventoryItem
	{
		string Number { get; set; }
		string Subject { get; set; }
		int Count { get; set; }
		/// <summary>
		/// Summed across items into the inventory's declared total.
		/// </summary>
		float DeclaredValue { get; set; }
		void Delete();
	}

	public interface ICustomPostRegister
	{
		string Name { get; set; }
		string FileName { get; set; }
		string Note { get; set;}
	}

	public interface IFormsManager
	{
		void LoadData(string directoryPath);

        // Регистр, исходящих документов
		int InventoryForm { get; set; }
		bool InventoryIsStandard { get; set; } 
		int InventoryIndexCustomForm { get; set; }

        // Регистр, исходящей простой и заказной корреспонденции
		int RegistryForm { get; set; }
		bool RegistryIsStandard { get; set; }  
		int RegistryIndexCustomForm { get; set; }

        // Регистр, входящих документов
        int IncomingRegistryForm { get; set; }
        bool IncomingRegistryIsStandard { get; set; }
        int IncomingRegistryIndexCustomForm { get; set; } 

		IList GetListOfAvailableRegisterVariantToShow(IList custom_registers);
		IList GetListOfAvailableInventoryVariantToShow(IList custom_registers); 
        IList GetListOfAvailableIncomingRegisterVariantToShow(IList custom_register);

        void PrintInventory(IInventory[] inventories, 
           IList custom_inventories, bool SaveXML);
        void PrintRegistry(IPostRegister register, 
           IList custom_registries, bool SaveXML);
        void PrintIncomingRegistry(IPostRegister register, 
           IList custom_registries, bool SaveXML);
	}
	#endregion Базовые интерфейсы
}
